using System;
using System.Collections;
using System.Threading;

namespace PelnolorLib
{
	/// <summary>Positioning: the scanning thread, the location sources and their events.</summary>
	public partial class VelmetorAPI
	{
		/// <summary>A new fix (may be raised on the scanning thread).</summary>
		public event LocationUpdated LocationUpdated;
		/// <summary>Whether the GPS gives fixes (raised on the scanning thread).</summary>
		public event GPSStatusChanged GPSStatusChanged;
		public event TrackerNotification TrackerNotification;
		/// <summary>(message, buttonCaption, buttonUrl) for the status bar.</summary>
		public event GeneralStatusChanged GeneralStatusChanged;
		/// <summary>Asks the UI to set up a GPS; raised on the UI thread, and Start waits for it.</summary>
		public event ConfigureGPS ConfigureGPS;

		private readonly object scanLock = new object();
		/// <summary>Set to end the current scanning thread (a new one per Start).</summary>
		private ManualResetEvent stopScan = new ManualResetEvent(true);
		private Thread scanThread;
		private readonly ArrayList available = new ArrayList();
		private ActiveType currentActive = ActiveType.None;
		private Location lastLocation = new Location(double.NaN, double.NaN, -1);
		private double heading;
		private Hashtable cellTowersFromScan = new Hashtable();
		private Hashtable accessPointsFromScan = new Hashtable();
		private int wifiApsLocatedThisSession;
		private int cellsLocatedThisSession;

		public bool Started
		{
			get { return scanThread != null; }
		}

		/// <summary>The last position; never null, check IsValid.</summary>
		public Location LastLocation
		{
			get { return lastLocation; }
		}

		/// <summary>Direction of travel in degrees.</summary>
		public double Heading
		{
			get { return heading; }
		}

		/// <summary>The location sources (ActiveType) in use while started.</summary>
		public ArrayList AvailableOnDevice
		{
			get { lock (available) return new ArrayList(available); }
		}

		/// <summary>The source being read right now.</summary>
		public ActiveType CurrentActive
		{
			get { return currentActive; }
		}

		public int WiFiApsLocatedThisSession
		{
			get { return wifiApsLocatedThisSession; }
		}

		public int CellsLocatedThisSession
		{
			get { return cellsLocatedThisSession; }
		}

		/// <summary>The last cell scan (cell id to signal).</summary>
		public Hashtable CellTowersFromScan
		{
			get { return cellTowersFromScan; }
		}

		/// <summary>The last Wi-Fi scan (access point MAC to signal).</summary>
		public Hashtable AccessPointsFromScan
		{
			get { return accessPointsFromScan; }
		}

		private bool GPSConfigured
		{
			get { return settings.GPSPort != "" && settings.GPSPort != "NO GPS"; }
		}

		/// <summary>
		/// Starts scanning. With no GPS set up yet, the UI is first asked to set one up. Returns
		/// true once started.
		/// </summary>
		public bool Start()
		{
			if (Started)
				return true;
			if (settings.GPSPort == "")
				OnUIThread(ConfigureGPS, true);
			lock (scanLock)
			{
				if (Started)
					return true;
				lock (available)
				{
					available.Clear();
					if (GPSConfigured)
						available.Add(ActiveType.GPS);
					available.Add(ActiveType.WiFi);
					available.Add(ActiveType.GSM);
				}
				ManualResetEvent stop = new ManualResetEvent(false);
				stopScan = stop;
				scanThread = new Thread(delegate() { ScanLoop(stop); });
				scanThread.IsBackground = true;
				scanThread.Start();
			}
			SetStatus("Started");
			return true;
		}

		/// <summary>
		/// Stops scanning. Waits a moment for the scanning thread, which ends by itself should it
		/// be waiting for the UI thread.
		/// </summary>
		public void Stop()
		{
			lock (scanLock)
			{
				if (!Started)
					return;
				stopScan.Set();
				if (scanThread != Thread.CurrentThread)
					scanThread.Join(1000);
				scanThread = null;
				currentActive = ActiveType.None;
				lock (available)
					available.Clear();
			}
			SetStatus("Stopped");
		}

		private void ScanLoop(ManualResetEvent stop)
		{
			do
			{
				Scan(stop);
			}
			while (!stop.WaitOne(Math.Max(1, settings.LocationCheckFrequency) * 1000, false));
		}

		/// <summary>One pass over the sources in use.</summary>
		private void Scan(ManualResetEvent stop)
		{
			foreach (ActiveType source in AvailableOnDevice)
			{
				currentActive = source;
				if (stop.WaitOne(500, false))
					return;
			}
			currentActive = ActiveType.None;
			if (!lastLocation.IsValid)
				SetStatus("Waiting for location");
		}

		/// <summary>Records a fix and raises LocationUpdated (on the calling thread).</summary>
		private void NewLocation(Location location, double newHeading)
		{
			lastLocation = location;
			heading = newHeading;
			LocationUpdated handler = LocationUpdated;
			if (handler != null)
				handler(location);
		}

		private void SetStatus(string message)
		{
			GeneralStatusChanged handler = GeneralStatusChanged;
			if (handler != null)
				handler(message, null, null);
		}
	}
}
