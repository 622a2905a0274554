// STAND-IN for the download server that holds Velmetor's installer (003_Velmetor/src/UpdateSearchWorker.cs:
// a HEAD request for http://www.updates.example/downloads/<installer>.cab with If-Modified-Since). Serves
// the file of that name it holds in data/updates/ to HEAD and GET with Last-Modified (the file's time) and
// Content-Length, and answers 304 when the file is not newer than If-Modified-Since; 404 when it holds none.
using System;
using System.Globalization;
using System.IO;
using System.Net;

namespace Stubs.Server
{
    public class UpdateFileService : IService
    {
        const string Host = "www.updates.example", Folder = "/downloads/";

        public bool Handle(HttpListenerContext c)
        {
            Uri url = c.Request.Url;
            if (url.Host != Host || !url.AbsolutePath.StartsWith(Folder))
                return false;
            string name = Path.GetFileName(url.AbsolutePath);
            string file = Path.Combine(StubServer.DataDirectory, "updates", name);
            if (name == "" || !File.Exists(file))
            {
                StubServer.Reply(c, 404, "text/plain", "no file " + name);
                return true;
            }
            // HTTP dates have whole seconds.
            DateTime modified = File.GetLastWriteTimeUtc(file);
            modified = modified.AddTicks(-(modified.Ticks % TimeSpan.TicksPerSecond));
            string since = c.Request.Headers["If-Modified-Since"];
            DateTime sinceTime;
            c.Response.Headers["Last-Modified"] = modified.ToString("r", CultureInfo.InvariantCulture);
            if (since != null && DateTime.TryParse(since, CultureInfo.InvariantCulture,
                DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal, out sinceTime) && modified <= sinceTime)
            {
                StubServer.Log("updates: " + name + " of " + modified.ToString("r") + " not newer than " + since);
                StubServer.Reply(c, 304, "application/octet-stream", new byte[0]);
                return true;
            }
            StubServer.Reply(c, 200, "application/octet-stream", File.ReadAllBytes(file));
            return true;
        }
    }
}
