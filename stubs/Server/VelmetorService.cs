// STAND-IN for Velmetor's server (PelnolorLib.VelmetorAPI.Server.cs, DebugReporter). Keeps its state in
// files under data/velmetor/: accounts (accounts.txt: user, password, e-mail, phone), users' last positions
// and visibility (positions.txt: user, visible, lat, lon, radius, time ticks), the access-point location
// database (aplocations.txt: AP|CELL, id, lat, lon, radius) and the debug reports (debug/*.txt). Each call
// is a POST to http://www.velmetor.example/service/NAME with its fields in the query string and any lines
// in the body; every call is also written to $STUB_LOG_DIR/velmetor.log (default /tmp/stubs-log). The SMS
// Tracker's texts, which the real server would send to the phone network, go to $STUB_LOG_DIR/sms.log.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;

namespace Stubs.Server
{
    /// <summary>
    /// Handle takes requests to the service host under /service/ and logs each call. Under one
    /// static lock it reads the tab-separated files it needs into dictionaries through Table,
    /// changes them and writes each back whole with Save, so requests to this class cannot
    /// interleave their read-modify-write. Account creation and checking, access-point upload and
    /// download, and debug reports need no sign-in. Position, hide, sms and buddies need the stored
    /// password to match, and otherwise get a 403. Because Rows drops blank lines and lines
    /// starting with #, a file that is saved loses them. When a key is repeated, the later row
    /// wins.
    /// </summary>
    public class VelmetorService : IService
    {
        public const string Host = "www.velmetor.example", Root = "/service/";
        static readonly object Sync = new object();
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        static string Dir { get { return Path.Combine(StubServer.DataDirectory, "velmetor"); } }
        static string FileOf(string name) { return Path.Combine(Dir, name); }

        public bool Handle(HttpListenerContext c)
        {
            string path = c.Request.Url.AbsolutePath;
            if (c.Request.Url.Host != Host || !path.StartsWith(Root))
                return false;
            var q = c.Request.QueryString;
            string service = path.Substring(Root.Length), user = q["user"] ?? "", body = StubServer.ReadBody(c.Request);
            string logDir = Environment.GetEnvironmentVariable("STUB_LOG_DIR") ?? "/tmp/stubs-log";
            lock (Sync)
            {
                Directory.CreateDirectory(logDir);
                File.AppendAllText(Path.Combine(logDir, "velmetor.log"), service + " " + user + Environment.NewLine);
                Directory.CreateDirectory(Dir);
                var accounts = Table("accounts.txt");
                bool signedIn = accounts.ContainsKey(user) && accounts[user][1] == (q["password"] ?? "");
                switch (service)
                {
                    case "account/create":
                        if (user.Trim() == "" || (q["password"] ?? "") == "")
                            return Refuse(c, 400, "A user name and a password are needed");
                        if (accounts.ContainsKey(user))
                            return Refuse(c, 409, "The user name " + user + " is taken");
                        accounts[user] = new[] { user, q["password"], q["email"] ?? "", q["phone"] ?? "" };
                        Save("accounts.txt", accounts);
                        return Ok(c, "Account " + user + " created");
                    case "account/check":
                        return signedIn ? Ok(c, "Signed in as " + user) : Refuse(c, 403, "Wrong user name or password");
                    case "aps/upload":
                        var db = Table("aplocations.txt", 2);
                        foreach (var f in Rows(body).Where(f => f.Length >= 5))
                            db[f[0] + "\t" + f[1]] = f.Take(5).ToArray();
                        Save("aplocations.txt", db);
                        return Ok(c, Rows(body).Count() + " received");
                    case "aps/download":
                        return Ok(c, File.Exists(FileOf("aplocations.txt")) ? File.ReadAllText(FileOf("aplocations.txt")) : "");
                    case "debug":
                        Directory.CreateDirectory(FileOf("debug"));
                        File.WriteAllText(FileOf("debug/report-" + DateTime.Now.Ticks + ".txt"),
                            "user\t" + user + "\ntrue\t" + q["lat"] + "\t" + q["lon"] + "\t" + q["radius"] + "\n" + body);
                        return Ok(c, "Report received");
                }
                if (!signedIn)
                    return Refuse(c, 403, "Wrong user name or password");
                var positions = Table("positions.txt");
                switch (service)
                {
                    case "position":
                        positions[user] = new[] { user, "1", q["lat"], q["lon"], q["radius"], q["time"] };
                        Save("positions.txt", positions);
                        return Ok(c, "Position kept");
                    case "hide":
                        if (positions.ContainsKey(user))
                            positions[user][1] = "0";
                        Save("positions.txt", positions);
                        return Ok(c, "Hidden");
                    case "sms":
                        File.AppendAllText(Path.Combine(logDir, "sms.log"), q["to"] + "\t" + user + " is at " + q["lat"] + "," + q["lon"]
                            + " (within " + Math.Round(Num(q["radius"])) + " m) at " + new DateTime(long.Parse(q["time"])).ToString("HH:mm") + Environment.NewLine);
                        return Ok(c, "Text sent to " + q["to"]);
                    case "buddies":
                        double top = Num(q["top"]), left = Num(q["left"]), bottom = Num(q["bottom"]), right = Num(q["right"]);
                        var inside = positions.Values.Where(p => p[0] != user && p[1] == "1" && accounts.ContainsKey(p[0])
                            && Num(p[2]) <= top && Num(p[2]) >= bottom && Num(p[3]) >= left && Num(p[3]) <= right);
                        return Ok(c, string.Concat(inside.Select(p => string.Join("\t", p[0], p[2], p[3], p[4], p[5],
                            accounts[p[0]][3], accounts[p[0]][2]) + "\n")));
                }
                return Refuse(c, 404, "No service " + service);
            }
        }

        static double Num(string s) { return double.Parse(s, Inv); }

        static IEnumerable<string[]> Rows(string text)
        {
            return text.Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l.Trim() != "" && !l.StartsWith("#")).Select(l => l.Split('\t'));
        }

        /// <summary>The rows of a data file, keyed by their first (keyFields) fields.</summary>
        static Dictionary<string, string[]> Table(string name, int keyFields = 1)
        {
            string file = FileOf(name);
            var table = new Dictionary<string, string[]>();
            if (File.Exists(file))
                foreach (var f in Rows(File.ReadAllText(file)))
                    table[string.Join("\t", f.Take(keyFields))] = f;
            return table;
        }

        static void Save(string name, Dictionary<string, string[]> table)
        {
            File.WriteAllLines(FileOf(name), table.Values.Select(f => string.Join("\t", f)));
        }

        static bool Ok(HttpListenerContext c, string text)
        {
            StubServer.Reply(c, 200, "text/plain", text);
            return true;
        }

        static bool Refuse(HttpListenerContext c, int status, string reason)
        {
            StubServer.Reply(c, status, "text/plain", reason);
            return true;
        }
    }
}
