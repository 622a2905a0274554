using System;
using System.Collections;
using System.Windows.Forms;
using System.Xml;

namespace PelnolorLib.WindowsLive
{
	/// <summary>
	/// Local business search near a point (SetSearch, then Start; reusable). Results holds the hits,
	/// nearest first, once Completed is raised on the owner's UI thread.
	/// </summary>
	public class LiveSearcher : WebWorker
	{
		public const string ServiceUrl = "http://local.mapvendor.example/search.ashx";
		private string query;
		private double latitude, longitude, radius;
		private ArrayList results = new ArrayList();

		public LiveSearcher(Control owner) : base(owner)
		{
		}

		/// <summary>ArrayList of Result in display order (a new list for every search).</summary>
		public ArrayList Results
		{
			get { return results; }
		}

		/// <summary>Query text, centre in degrees and radius in miles.</summary>
		public void SetSearch(string query, double latitude, double longitude, double radius)
		{
			this.query = query;
			this.latitude = latitude;
			this.longitude = longitude;
			this.radius = radius;
		}

		protected override string Url()
		{
			return String.Format(Invariant, "{0}?q={1}&lat={2}&lon={3}&radius={4}&count=20",
				ServiceUrl, Uri.EscapeDataString(query), latitude, longitude, radius);
		}

		protected override void Read(XmlDocument answer)
		{
			ArrayList list = new ArrayList();
			foreach (XmlElement e in answer.SelectNodes("/results/result"))
				list.Add(new Result(e));
			results = list;
		}
	}
}
