using System;
using System.Collections;
using System.Xml;
using PelnolorLib.WindowsLive;

namespace PelnolorLib.Directions
{
	/// <summary>
	/// Forward geocoder: Initialize with a place name or address, Start, and on Completed (raised on the
	/// UI thread that called Start) Locations holds up to maxResults matches, possibly none.
	/// </summary>
	public class GeoCoderRequest : WebWorker
	{
		public const string ServiceUrl = "http://directions.mapvendor.example/geocode.ashx";
		private string query;
		private int maxResults;
		private GeoLocation[] locations = new GeoLocation[0];

		private GeoCoderRequest() : base(null)
		{
		}

		public static GeoCoderRequest FromVelmetorAPI(VelmetorAPI api)
		{
			return new GeoCoderRequest();
		}

		/// <summary>(near, query, maxResults, reverse): callers pass null and false, a forward look-up.</summary>
		public void Initialize(object near, string query, int maxResults, bool reverse)
		{
			this.query = query;
			this.maxResults = maxResults;
		}

		public GeoLocation[] Locations
		{
			get { return locations; }
		}

		protected override string Url()
		{
			return String.Format(Invariant, "{0}?q={1}&max={2}", ServiceUrl, Uri.EscapeDataString(query), maxResults);
		}

		protected override void Read(XmlDocument answer)
		{
			ArrayList list = new ArrayList();
			foreach (XmlElement e in answer.SelectNodes("/locations/location"))
				list.Add(new GeoLocation(e.GetAttribute("title"), double.Parse(e.GetAttribute("lat"), Invariant),
					double.Parse(e.GetAttribute("lon"), Invariant)));
			locations = (GeoLocation[])list.ToArray(typeof(GeoLocation));
		}
	}
}
