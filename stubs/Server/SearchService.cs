// STAND-IN for the web services behind Velmetor's local search (PelnolorLib.WindowsLive.LiveSearcher)
// and directions (PelnolorLib.Directions.GeoCoderRequest, RouteSearcher). Answers from the places listed
// in data/places.txt: keyword search near a point sorted by distance, geocoding by name or address, and
// an L-shaped route (north/south, then east/west) between two points.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml.Linq;

namespace Stubs.Server
{
    /// <summary>
    /// Routes a request by host and path to search, geocoding or routing, and replies with XML; any
    /// other host or path returns false with no reply. Each call rereads places.txt as lines
    /// "name|keywords|phone|address|postal|lat|lon", skipping blank and # lines. Matches needs
    /// every query word in the text, and a word of more than three letters ending in s also matches
    /// without the s. Distances use the haversine formula on a sphere of radius 6371 km.
    /// </summary>
    public class SearchService : IService
    {
        public const string SearchHost = "local.mapvendor.example", DirectionsHost = "directions.mapvendor.example";
        const double MetresPerMile = 1609.344, MilesPerHour = 25;
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        class Place { public string Name, Keywords, Phone, Address, Postal; public double Lat, Lon; }

        public bool Handle(HttpListenerContext c)
        {
            string host = c.Request.Url.Host, path = c.Request.Url.AbsolutePath;
            var q = c.Request.QueryString;
            XElement answer;
            if (host == SearchHost && path == "/search.ashx")
                answer = Search(q["q"] ?? "", Num(q["lat"]), Num(q["lon"]), Num(q["radius"]), (int)Num(q["count"] ?? "20"));
            else if (host == DirectionsHost && path == "/geocode.ashx")
                answer = GeoCode(q["q"] ?? "", (int)Num(q["max"] ?? "10"));
            else if (host == DirectionsHost && path == "/route.ashx")
                answer = Route(Point(q["from"]), Point(q["to"]), q["fromTitle"] ?? "start", q["toTitle"] ?? "destination");
            else
                return false;
            StubServer.Reply(c, 200, "text/xml", answer.ToString());
            return true;
        }

        static double Num(string s) { return double.Parse(s, Inv); }
        static double[] Point(string s) { return s.Split(',').Select(Num).ToArray(); }
        static string F(double d) { return d.ToString("0.######", Inv); }

        static List<Place> Places()
        {
            return File.ReadAllLines(Path.Combine(StubServer.DataDirectory, "places.txt"))
                .Where(l => l.Trim().Length > 0 && !l.StartsWith("#")).Select(l => l.Split('|'))
                .Select(f => new Place { Name = f[0], Keywords = f[1], Phone = f[2], Address = f[3], Postal = f[4], Lat = Num(f[5]), Lon = Num(f[6]) })
                .ToList();
        }

        /// <summary>True when every word of the query occurs in the text.</summary>
        static bool Matches(string query, string text)
        {
            var words = query.ToLowerInvariant().Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
            // A plural finds the singular too ("restaurants" finds "restaurant").
            return words.Length > 0 && words.All(w => text.ToLowerInvariant().Contains(w.Length > 3 && w.EndsWith("s") ? w.Substring(0, w.Length - 1) : w));
        }

        /// <summary>Great-circle distance in metres.</summary>
        public static double Metres(double lat1, double lon1, double lat2, double lon2)
        {
            double r = Math.PI / 180, dLat = (lat2 - lat1) * r, dLon = (lon2 - lon1) * r;
            double a = Math.Pow(Math.Sin(dLat / 2), 2) + Math.Cos(lat1 * r) * Math.Cos(lat2 * r) * Math.Pow(Math.Sin(dLon / 2), 2);
            return 6371000 * 2 * Math.Asin(Math.Sqrt(a));
        }

        /// <summary>Places whose name or keywords hold the query, within radius miles, nearest first.</summary>
        static XElement Search(string query, double lat, double lon, double radius, int count)
        {
            var hits = Places().Where(p => Matches(query, p.Name + " " + p.Keywords))
                .Select(p => new { p, d = Metres(lat, lon, p.Lat, p.Lon) })
                .Where(h => h.d <= radius * MetresPerMile).OrderBy(h => h.d).Take(count);
            return new XElement("results", hits.Select(h => new XElement("result",
                new XAttribute("title", h.p.Name), new XAttribute("phone", h.p.Phone),
                new XAttribute("address", h.p.Address), new XAttribute("postalCode", h.p.Postal),
                new XAttribute("lat", F(h.p.Lat)), new XAttribute("lon", F(h.p.Lon)),
                new XAttribute("distance", h.d.ToString("0.#", Inv)))));
        }

        /// <summary>Places whose name, address or postal code hold the query.</summary>
        static XElement GeoCode(string query, int max)
        {
            return new XElement("locations", Places()
                .Where(p => Matches(query, p.Name + ", " + p.Address + " " + p.Postal)).Take(max)
                .Select(p => new XElement("location", new XAttribute("title", p.Name + ", " + p.Address),
                    new XAttribute("lat", F(p.Lat)), new XAttribute("lon", F(p.Lon)))));
        }

        /// <summary>Goes north or south to the destination's latitude, then east or west to it.</summary>
        static XElement Route(double[] from, double[] to, string fromTitle, string toTitle)
        {
            var steps = new List<XElement>();
            double leg1 = Metres(from[0], from[1], to[0], from[1]), leg2 = Metres(to[0], from[1], to[0], to[1]);
            string h1 = to[0] >= from[0] ? "North" : "South", h2 = to[1] >= from[1] ? "East" : "West";
            if (leg1 >= 10)
                steps.Add(Step("Depart " + fromTitle + " heading " + h1, from[0], from[1], leg1, h1));
            if (leg2 >= 10)
            {
                // North then East, or South then West, is a right turn; the other two pairings
                // turn left.
                bool right = (h1 == "North") == (h2 == "East");
                steps.Add(Step((steps.Count == 0 ? "Depart " + fromTitle : "Turn " + (right ? "right" : "left")) + " heading " + h2,
                    to[0], from[1], leg2, h2));
            }
            if (steps.Count == 0)
                steps.Add(Step("Depart " + fromTitle, from[0], from[1], 0, ""));
            steps.Add(Step("Arrive at " + toTitle, to[0], to[1], 0, leg2 >= 10 ? h2 : h1));
            // Time assumes 25 mph: a 5-mile route gives 5 / 25 × 3600 = 720 seconds.
            double miles = (leg1 + leg2) / MetresPerMile;
            return new XElement("route", new XAttribute("distance", miles.ToString("0.##", Inv)),
                new XAttribute("time", ((int)(miles / MilesPerHour * 3600)).ToString(Inv)), steps);
        }

        static XElement Step(string instruction, double lat, double lon, double metres, string towards)
        {
            return new XElement("step", new XAttribute("lat", F(lat)), new XAttribute("lon", F(lon)),
                new XAttribute("distance", (metres / MetresPerMile).ToString("0.##", Inv)), new XAttribute("towards", towards), instruction);
        }
    }
}
