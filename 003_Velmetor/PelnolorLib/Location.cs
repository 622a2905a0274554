using System;

namespace PelnolorLib
{
	/// <summary>
	/// A position fix: longitude and latitude in degrees, Radius (metres) its accuracy or, for a search
	/// result, the distance from the search centre, and the DateTime ticks of when it was taken.
	/// </summary>
	public class Location
	{
		private readonly double longitude;
		private readonly double latitude;
		private readonly double radius;
		private readonly long timeTicks;

		public Location(double longitude, double latitude, double radius)
			: this(longitude, latitude, radius, DateTime.Now.Ticks)
		{
		}

		public Location(double longitude, double latitude, double radius, long timeTicks)
		{
			this.longitude = longitude;
			this.latitude = latitude;
			this.radius = radius;
			this.timeTicks = timeTicks;
		}

		public double Longitude { get { return longitude; } }
		public double Latitude { get { return latitude; } }
		public double Radius { get { return radius; } }
		public long TimeTicks { get { return timeTicks; } }

		/// <summary>A fix inside the world's bounds with a known accuracy.</summary>
		public bool IsValid
		{
			get
			{
				return !double.IsNaN(latitude) && !double.IsNaN(longitude)
					&& latitude >= -90 && latitude <= 90 && longitude >= -180 && longitude <= 180
					&& radius >= 0;
			}
		}
	}
}
