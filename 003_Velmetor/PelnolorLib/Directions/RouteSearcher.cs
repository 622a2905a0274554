/*
 * Builds a route query from two GeoLocations and turns the XML answer into a Route. Url and Read
 * are overrides that WebWorker calls, so SetRoute must come before Start.
 */
using System;
using System.Xml;
using PelnolorLib.WindowsLive;

namespace PelnolorLib.Directions
{
	/// <summary>
	/// Route finder: SetRoute(from, to), Start, and on Completed (raised on the UI thread that called
	/// Start) Route holds the directions from the start to the destination.
	/// </summary>
	public class RouteSearcher : WebWorker
	{
		public const string ServiceUrl = "http://directions.mapvendor.example/route.ashx";
		private GeoLocation from, to;
		private Route route;

		private RouteSearcher() : base(null)
		{
		}

		public static RouteSearcher FromVelmetorAPI(VelmetorAPI api)
		{
			return new RouteSearcher();
		}

		public void SetRoute(GeoLocation from, GeoLocation to)
		{
			this.from = from;
			this.to = to;
		}

		public Route Route
		{
			get { return route; }
		}

		protected override string Url()
		{
			// Invariant formatting keeps '.' as the decimal separator in the coordinates, and the
			// titles are escaped.
			return String.Format(Invariant, "{0}?from={1},{2}&to={3},{4}&fromTitle={5}&toTitle={6}", ServiceUrl,
				from.Latitude, from.Longitude, to.Latitude, to.Longitude, Uri.EscapeDataString(from.Title), Uri.EscapeDataString(to.Title));
		}

		protected override void Read(XmlDocument answer)
		{
			XmlElement root = answer.DocumentElement;
			Route r = new Route();
			// For distance="2.96" this gives "2.96 mile".
			r.TotalDistance = root.GetAttribute("distance") + " mile";
			r.TotalTime = int.Parse(root.GetAttribute("time"), Invariant);
			foreach (XmlElement e in root.SelectNodes("step"))
			{
				Direction d = new Direction();
				d.Instruction = e.InnerText;
				d.Distance = double.Parse(e.GetAttribute("distance"), Invariant);
				d.Towards = e.GetAttribute("towards");
				// Location takes longitude first, then latitude; the step carries radius 0.
				d.Location = new Location(double.Parse(e.GetAttribute("lon"), Invariant), double.Parse(e.GetAttribute("lat"), Invariant), 0);
				r.Directions.Add(d);
			}
			// Assigned only after every step has parsed, so a bad answer leaves the previous route
			// in place.
			route = r;
		}
	}
}
