namespace PelnolorLib.Directions
{
	/// <summary>A named place found by GeoCoderRequest (or the current position), a route's end.</summary>
	public class GeoLocation
	{
		private readonly string title;
		private readonly double latitude, longitude;

		public GeoLocation(string title, double latitude, double longitude)
		{
			this.title = title;
			this.latitude = latitude;
			this.longitude = longitude;
		}

		public string Title { get { return title; } }
		public double Latitude { get { return latitude; } }
		public double Longitude { get { return longitude; } }
	}
}
