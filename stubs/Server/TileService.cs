// STAND-IN for the map tile service that Velmetor's map (PelnolorLib.Mapping.MapTiles) fetches its
// 256-pixel web-mercator tiles from: GET http://{r|a|h}{digit}.tiles.mapvendor.example/tiles/{style}{quadkey}.png
// Each tile is drawn from its request: road = light ground with a labelled lat/lon grid drawn as
// roads, satellite = dark green terrain, hybrid = terrain with the roads and labels; the tile's zoom,
// x/y and style are written in its corner. Every request is logged to $STUB_LOG_DIR/tiles.log.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;

namespace Stubs.Server
{
    /// <summary>
    /// Handle takes a request only when its host ends in the tile domain, its path starts with
    /// /tiles/ and its file name is a style letter followed by a quadkey. Each quadkey digit adds
    /// one bit to the tile's x (its low bit) and one to y (its high bit), so "r21" gives z 2, x 1,
    /// y 2. A bad digit or style gets a 400. The log line is appended under a shared lock. Draw
    /// then paints the tile, using Lon, Lat and LatY to convert between pixels and degrees in a
    /// web-mercator world 256·2^z pixels wide, and returns the tile as PNG bytes.
    /// </summary>
    public class TileService : IService
    {
        private static readonly object logLock = new object();

        public bool Handle(HttpListenerContext c)
        {
            Uri url = c.Request.Url;
            string file = Path.GetFileNameWithoutExtension(url.AbsolutePath);
            if (!url.Host.EndsWith(".tiles.mapvendor.example") || !url.AbsolutePath.StartsWith("/tiles/") || file.Length < 2)
                return false;
            char style = file[0];
            string quadkey = file.Substring(1);
            int x = 0, y = 0, z = quadkey.Length;
            foreach (char d in quadkey)
            {
                if (d < '0' || d > '3' || "rah".IndexOf(style) < 0) { StubServer.Reply(c, 400, "text/plain", "bad tile " + file); return true; }
                x = x * 2 + ((d - '0') & 1);
                y = y * 2 + ((d - '0') >> 1);
            }
            string log = Path.Combine(Environment.GetEnvironmentVariable("STUB_LOG_DIR") ?? "/tmp/stubs-log", "tiles.log");
            lock (logLock)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(log));
                File.AppendAllText(log, style + " " + z + " " + x + " " + y + "\n");
            }
            StubServer.Reply(c, 200, "image/png", Draw(style, z, x, y));
            return true;
        }

        private static double Lon(double px, double size) { return px / size * 360 - 180; }
        private static double Lat(double py, double size) { return 90 - 360 * Math.Atan(Math.Exp((py / size - 0.5) * 2 * Math.PI)) / Math.PI; }
        private static double LatY(double lat, double size)
        {
            double s = Math.Sin(lat * Math.PI / 180);
            return (0.5 - Math.Log((1 + s) / (1 - s)) / (4 * Math.PI)) * size;
        }

        private static byte[] Draw(char style, int z, int x, int y)
        {
            double size = 256.0 * (1 << z), ox = x * 256.0, oy = y * 256.0;
            using (var bmp = new Bitmap(256, 256))
            using (var g = Graphics.FromImage(bmp))
            using (var font = new Font(FontFamily.GenericSansSerif, 8))
            {
                bool road = style == 'r', labels = style != 'a';
                if (road)
                    g.Clear(Color.FromArgb(242, 239, 228));
                else
                {
                    // Terrain: patches whose colour follows their place on the globe, so they line up across tiles.
                    g.Clear(Color.FromArgb(28, 52, 30));
                    for (int i = 0; i < 256; i += 16)
                        for (int j = 0; j < 256; j += 16)
                        {
                            uint k = (uint)((x * 16 + i / 16) * 374761393 + (y * 16 + j / 16) * 668265263);
                            k = (k ^ (k >> 13)) * 1274126177;
                            int h = (int)((k ^ (k >> 16)) & 63);
                            using (var b = new SolidBrush(Color.FromArgb(24 + h / 2, 48 + h, 22 + h / 3))) g.FillRectangle(b, i, j, 16, 16);
                        }
                }
                // Grid of "roads" every step degrees: a 1-2-5 step giving about three lines per tile.
                double span = 360.0 / (1 << z) / 3, step = Math.Pow(10, Math.Floor(Math.Log10(span)));
                step = span > 5 * step ? 10 * step : span > 2 * step ? 5 * step : span > step ? 2 * step : step;
                Color line = road ? Color.White : Color.FromArgb(220, 240, 200, 60);
                Brush text = road ? Brushes.DimGray : Brushes.White;
                if (labels)
                    using (var casing = new Pen(Color.FromArgb(190, 180, 160), 5))
                    using (var pen = new Pen(line, 3))
                    {
                        double lon0 = Lon(ox, size), lon1 = Lon(ox + 256, size), latTop = Lat(oy, size), latBottom = Lat(oy + 256, size);
                        for (double lon = Math.Ceiling(lon0 / step) * step; lon < lon1; lon += step)
                        {
                            float px = (float)((lon + 180) / 360 * size - ox);
                            if (road) g.DrawLine(casing, px, 0, px, 256);
                            g.DrawLine(pen, px, 0, px, 256);
                            g.DrawString(lon.ToString("0.####") + "°", font, text, px + 2, 120);
                        }
                        for (double lat = Math.Ceiling(latBottom / step) * step; lat < latTop; lat += step)
                        {
                            float py = (float)(LatY(lat, size) - oy);
                            if (road) g.DrawLine(casing, 0, py, 256, py);
                            g.DrawLine(pen, 0, py, 256, py);
                            g.DrawString(lat.ToString("0.####") + "°", font, text, 120, py + 2);
                        }
                    }
                using (var edge = new Pen(road ? Color.Silver : Color.FromArgb(80, 110, 80)) { DashPattern = new float[] { 4, 4 } })
                    g.DrawRectangle(edge, 0, 0, 255, 255);
                g.DrawString((road ? "road" : style == 'a' ? "satellite" : "hybrid") + " z" + z + " x" + x + " y" + y, font, road ? Brushes.Gray : Brushes.LightGreen, 3, 3);
                using (var ms = new MemoryStream())
                {
                    bmp.Save(ms, ImageFormat.Png);
                    return ms.ToArray();
                }
            }
        }
    }
}
