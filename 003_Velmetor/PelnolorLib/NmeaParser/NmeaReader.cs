using System;
using System.Globalization;
using System.Text;

namespace NmeaParser
{
	/// <summary>
	/// Reads a GPS receiver's NMEA 0183 stream: bytes in, complete sentences out. GGA gives the
	/// satellites and HDOP, RMC closes each fix (status, position, speed and course).
	/// </summary>
	public class NmeaReader
	{
		private readonly StringBuilder line = new StringBuilder();

		/// <summary>The last RMC reported a valid fix.</summary>
		public bool Valid;
		public double Latitude, Longitude;
		/// <summary>Course over ground in degrees, NaN when not given.</summary>
		public double Course = double.NaN;
		/// <summary>Speed over ground in knots.</summary>
		public double Speed;
		/// <summary>Horizontal dilution of precision (from GGA); 0 when unknown.</summary>
		public double Hdop;

		/// <summary>Takes count bytes; returns true when an RMC sentence (one fix) was completed.</summary>
		public bool Add(byte[] buffer, int count)
		{
			bool fix = false;
			for (int i = 0; i < count; i++)
			{
				char c = (char)buffer[i];
				if (c == '\n')
				{
					fix |= Parse(line.ToString().Trim());
					line.Length = 0;
				}
				else if (line.Length < 200)
					line.Append(c);
			}
			return fix;
		}

		/// <summary>Takes one sentence; returns true when it was an RMC sentence.</summary>
		public bool Parse(string sentence)
		{
			if (!sentence.StartsWith("$") || sentence.Length < 7)
				return false;
			int star = sentence.IndexOf('*');
			if (star > 0)
			{
				int sum = 0;
				for (int i = 1; i < star; i++)
					sum ^= sentence[i];
				if (sentence.Substring(star + 1).Trim().ToUpper() != sum.ToString("X2"))
					return false;
				sentence = sentence.Substring(0, star);
			}
			string[] f = sentence.Split(',');
			string type = f[0].Substring(3);
			if (type == "GGA" && f.Length > 8)
				Hdop = Number(f[8], 0);
			else if (type == "RMC" && f.Length > 8)
			{
				Valid = f[2] == "A" && f[3] != "" && f[5] != "";
				if (Valid)
				{
					Latitude = Angle(f[3], f[4] == "S");
					Longitude = Angle(f[5], f[6] == "W");
				}
				Speed = Number(f[7], 0);
				Course = Number(f[8], double.NaN);
				return true;
			}
			return false;
		}

		private static double Number(string s, double none)
		{
			double v;
			return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out v) ? v : none;
		}

		/// <summary>(d)ddmm.mmmm to degrees.</summary>
		private static double Angle(string s, bool negative)
		{
			double v = Number(s, double.NaN);
			double degrees = Math.Floor(v / 100);
			degrees += (v - degrees * 100) / 60;
			return negative ? -degrees : degrees;
		}
	}
}
