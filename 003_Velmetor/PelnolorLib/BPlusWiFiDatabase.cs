using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Reflection;

namespace PelnolorLib
{
	/// <summary>
	/// The local access-point location database, files beside the program with one line per
	/// located transmitter: "AP\tbssid\tlat\tlon\tradius" or "CELL\tmcc-mnc-lac-cid\tlat\tlon\tradius"
	/// (invariant culture, radius in metres). The sync fills the location file from the server and
	/// uploads (then empties) the located file, which positioning appends to.
	/// </summary>
	public class BPlusWiFiDatabase
	{
		public const string FileName = "aplocations.db";
		public const string LocatedFileName = "aplocated.db";

		/// <summary>Path of the access-point location file that a sync fills.</summary>
		public static string GetAccessPointLocationFileName()
		{
			return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), FileName);
		}

		/// <summary>Path of the file of transmitters located this session and waiting to be uploaded.</summary>
		public static string GetLocatedFileName()
		{
			return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), LocatedFileName);
		}

		/// <summary>Adds a located transmitter ("AP" or "CELL") to the located file.</summary>
		internal static void AddLocated(string kind, string id, double latitude, double longitude, double radius)
		{
			lock (typeof(BPlusWiFiDatabase))
				File.AppendAllText(GetLocatedFileName(), string.Format(CultureInfo.InvariantCulture,
					"{0}\t{1}\t{2:F6}\t{3:F6}\t{4:F0}\n", kind, id, latitude, longitude, radius));
		}

		/// <summary>
		/// The position from the access points and cells of a scan whose locations are known (the
		/// location file and the located file): their centroid weighted by 1/radius. Null when
		/// none is known.
		/// </summary>
		internal static Location Locate(Hashtable accessPoints, Hashtable cells)
		{
			double weights = 0, lat = 0, lon = 0;
			int count = 0;
			lock (typeof(BPlusWiFiDatabase))
			{
				foreach (string file in new string[] { GetAccessPointLocationFileName(), GetLocatedFileName() })
				{
					if (!File.Exists(file))
						continue;
					foreach (string line in File.ReadAllLines(file))
					{
						string[] f = line.Split('\t');
						double la, lo, r;
						if (f.Length < 5 || !double.TryParse(f[2], NumberStyles.Float, CultureInfo.InvariantCulture, out la)
							|| !double.TryParse(f[3], NumberStyles.Float, CultureInfo.InvariantCulture, out lo)
							|| !double.TryParse(f[4], NumberStyles.Float, CultureInfo.InvariantCulture, out r))
							continue;
						Hashtable scan = f[0] == "AP" ? accessPoints : f[0] == "CELL" ? cells : null;
						if (scan == null || !scan.Contains(f[0] == "AP" ? f[1].ToUpper() : f[1]))
							continue;
						double w = 1 / Math.Max(r, 1);
						weights += w;
						lat += la * w;
						lon += lo * w;
						count++;
					}
				}
			}
			return count == 0 ? null : new Location(lon / weights, lat / weights, count / weights);
		}
	}
}
