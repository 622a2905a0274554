using System;
using System.Collections;
using System.Globalization;
using System.Text;
using System.Threading;

namespace PelnolorLib
{
	/// <summary>
	/// Uploads a location debug report (a scan and the true position) in the background. Each
	/// Start ends in exactly one of Completed or Failed, raised on the UI thread (nothing cancels a
	/// report). Reusable: SetDebugInfo and Start again for the next report.
	/// </summary>
	public class DebugReporter
	{
		public event EventHandler Completed;
		/// <summary>Never raised: nothing cancels a report.</summary>
		public event EventHandler Cancelled { add { } remove { } }
		public event ThreadExceptionEventHandler Failed;

		private readonly VelmetorAPI api;
		private Hashtable scan;
		private Location trueLocation;

		public DebugReporter(VelmetorAPI api)
		{
			this.api = api;
		}

		/// <summary>The merged cell and access-point scan and where the user really is.</summary>
		public void SetDebugInfo(Hashtable scan, Location trueLocation)
		{
			this.scan = scan;
			this.trueLocation = trueLocation;
		}

		public void Start()
		{
			Thread thread = new Thread(new ThreadStart(Run));
			thread.IsBackground = true;
			thread.Start();
		}

		private void Run()
		{
			try
			{
				Upload(scan, trueLocation);
				api.OnUIThread(Completed, false, this, EventArgs.Empty);
			}
			catch (Exception e)
			{
				api.OnUIThread(Failed, false, this, new ThreadExceptionEventArgs(e));
			}
		}

		/// <summary>
		/// Sends the report to the server: the true position (lat, lon, radius) as fields and one
		/// line per scanned transmitter (id, signal).
		/// </summary>
		private void Upload(Hashtable scan, Location trueLocation)
		{
			StringBuilder lines = new StringBuilder();
			if (scan != null)
				foreach (DictionaryEntry e in scan)
					lines.Append(string.Format(CultureInfo.InvariantCulture, "{0}\t{1}\n", e.Key, e.Value));
			api.Post("debug", lines.ToString(), false,
				"lat", VelmetorAPI.F(trueLocation.Latitude), "lon", VelmetorAPI.F(trueLocation.Longitude),
				"radius", VelmetorAPI.F(trueLocation.Radius));
		}
	}
}
