using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

namespace PelnolorLib.Mapping
{
	/// <summary>
	/// The tile files on disk: one file per tile, named by style and quadkey. Holds at most
	/// MaxCachedFiles files; the oldest go first, except the top tiles (zoom up to TopZoom) when
	/// SaveTopTiles is set.
	/// </summary>
	public class TileCache
	{
		public const int TopZoom = 5;
		private string cachePath;
		private int count = -1;

		public TileCache(int maxCachedFiles, string cachePath, bool saveTopTiles)
		{
			MaxCachedFiles = maxCachedFiles;
			SaveTopTiles = saveTopTiles;
			CachePath = cachePath;
		}

		public int MaxCachedFiles { get; set; }
		public bool SaveTopTiles { get; set; }

		/// <summary>The cache folder; empty means the "temp" folder beside the program.</summary>
		public string CachePath
		{
			get { return cachePath; }
			set
			{
				lock (this)
				{
					cachePath = string.IsNullOrEmpty(value) ? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "temp") : value;
					count = -1;
				}
			}
		}

		private string file(string name) { return Path.Combine(cachePath, name + ".png"); }

		internal byte[] Load(string name)
		{
			lock (this)
			{
				try { return File.Exists(file(name)) ? File.ReadAllBytes(file(name)) : null; }
				catch (IOException) { return null; }
			}
		}

		internal void Save(string name, byte[] data)
		{
			lock (this)
			{
				try
				{
					Directory.CreateDirectory(cachePath);
					if (count < 0) count = Directory.GetFiles(cachePath, "*.png").Length;
					File.WriteAllBytes(file(name), data);
					if (++count > MaxCachedFiles) trim();
				}
				catch (Exception) { }	// no room: the tile is just not kept
			}
		}

		/// <summary>Deletes the oldest files down to nine tenths of the limit.</summary>
		private void trim()
		{
			List<FileInfo> files = new List<FileInfo>();
			foreach (string f in Directory.GetFiles(cachePath, "*.png"))
				if (!SaveTopTiles || Path.GetFileNameWithoutExtension(f).Length - 1 > TopZoom)
					files.Add(new FileInfo(f));
			files.Sort((a, b) => a.LastWriteTimeUtc.CompareTo(b.LastWriteTimeUtc));
			int excess = count - MaxCachedFiles * 9 / 10;
			for (int i = 0; i < files.Count && excess > 0; i++, excess--, count--)
				files[i].Delete();
		}
	}

	/// <summary>
	/// Map tiles: web-mercator 256-pixel tiles named by quadkey, fetched from the tile service on a
	/// worker thread, kept on disk by the TileCache and in memory for painting.
	/// </summary>
	public class MapTiles
	{
		/// <summary>{0} style letter (r, a, h), {1} server digit, {2} quadkey.</summary>
		public static string TileUrl = "http://{0}{1}.tiles.mapvendor.example/tiles/{0}{2}.png?g=1";
		public TileCache tileCache;
		/// <summary>Called on the worker thread when a tile has arrived.</summary>
		internal event Action TileArrived;

		private readonly Dictionary<string, Image> memory = new Dictionary<string, Image>();
		private readonly Dictionary<string, DateTime> failed = new Dictionary<string, DateTime>();
		private readonly List<string> wanted = new List<string>();
		private Thread worker;
		private string inFlight;

		public MapTiles(TileCache cache) { tileCache = cache; }

		internal static string Name(MapStyle style, int zoom, int x, int y)
		{
			StringBuilder sb = new StringBuilder("rah".Substring((int)style, 1));
			for (int i = zoom; i > 0; i--)
				sb.Append((char)('0' + ((x >> (i - 1)) & 1) + 2 * ((y >> (i - 1)) & 1)));
			return sb.ToString();
		}

		/// <summary>The tile from memory or disk, or null (then it is fetched by Request).</summary>
		internal Image Get(string name)
		{
			Image img;
			lock (memory)
				if (memory.TryGetValue(name, out img)) return img;
			byte[] data = tileCache.Load(name);
			return data == null ? null : keep(name, decode(data));
		}

		private static Image decode(byte[] data)
		{
			try { return new Bitmap(new MemoryStream(data)); }
			catch (Exception) { return null; }
		}

		private Image keep(string name, Image img)
		{
			if (img == null) return null;
			lock (memory)
			{
				if (memory.Count > 128) memory.Clear();
				memory[name] = img;
			}
			return img;
		}

		/// <summary>Replaces the fetch queue with the tiles the last paint was missing.</summary>
		internal void Request(List<string> names)
		{
			lock (wanted)
			{
				wanted.Clear();
				foreach (string n in names)
				{
					DateTime until;
					if (n != inFlight && (!failed.TryGetValue(n, out until) || until < DateTime.Now)) wanted.Add(n);
				}
				if (wanted.Count == 0) return;
				if (worker == null)
				{
					worker = new Thread(fetchLoop) { IsBackground = true, Name = "MapTiles" };
					worker.Start();
				}
				Monitor.Pulse(wanted);
			}
		}

		private void fetchLoop()
		{
			while (true)
			{
				string name;
				lock (wanted)
				{
					while (wanted.Count == 0) Monitor.Wait(wanted);
					inFlight = name = wanted[0];
					wanted.RemoveAt(0);
				}
				byte[] data = fetch(name);
				Image img = data == null ? null : decode(data);
				if (img != null)
				{
					tileCache.Save(name, data);
					keep(name, img);
					lock (wanted) inFlight = null;
					Action arrived = TileArrived;
					if (arrived != null) arrived();
				}
				else
					lock (wanted) { failed[name] = DateTime.Now.AddSeconds(15); inFlight = null; }
			}
		}

		private static byte[] fetch(string name)
		{
			try
			{
				string url = string.Format(TileUrl, name[0], name[name.Length - 1] & 3, name.Substring(1));
				HttpWebRequest req = (HttpWebRequest)WebRequest.Create(url);
				req.Timeout = 10000;
				using (WebResponse resp = req.GetResponse())
				using (Stream s = resp.GetResponseStream())
				{
					MemoryStream ms = new MemoryStream();
					s.CopyTo(ms);
					return ms.ToArray();
				}
			}
			catch (Exception) { return null; }
		}
	}
}
