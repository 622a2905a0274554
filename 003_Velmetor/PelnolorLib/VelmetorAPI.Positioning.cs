using System;
using System.Collections;
using System.Threading;
using NmeaParser;
using PelnolorLib.Helpers;

namespace PelnolorLib
{
	/// <summary>
	/// Positioning: the GPS thread reads the receiver's NMEA fixes; the scanning thread scans the
	/// Wi-Fi access points and the phone's cells every LocationCheckFrequency seconds. With a GPS
	/// fix the transmitters seen are located (BPlusWiFiDatabase's located file); without one the
	/// position comes from the transmitters whose locations are known.
	/// </summary>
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

		/// <summary>Each new location, after LocationUpdated (the server part sends it when visible).</summary>
		partial void OnNewLocation(Location loc);

		/// <summary>A GPS fix older than this is lost (ms).</summary>
		private const int GPSFixTimeout = 5000;
		/// <summary>How long a scan of one source takes on the device (ms).</summary>
		private const int ScanTime = 500;

		private readonly object scanLock = new object();
		/// <summary>Set to end the current scanning threads (new ones per Start).</summary>
		private ManualResetEvent stopScan = new ManualResetEvent(true);
		private Thread scanThread, gpsThread;
		private IntPtr wifi, radio;
		private readonly ArrayList available = new ArrayList();
		private ActiveType currentActive = ActiveType.None;
		private Location lastLocation = new Location(double.NaN, double.NaN, -1);
		private Location gpsFix;
		private int gpsFixTicks;
		private bool gpsAvailable;
		private double heading;
		private Hashtable cellTowersFromScan = new Hashtable();
		private Hashtable accessPointsFromScan = new Hashtable();
		private readonly Hashtable located = new Hashtable();
		private int wifiApsLocatedThisSession;
		private int cellsLocatedThisSession;
		private string status, tracker;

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

		/// <summary>The source being read right now: a scan's, else the GPS while it has a fix.</summary>
		public ActiveType CurrentActive
		{
			get { return currentActive != ActiveType.None ? currentActive : GPSFixed ? ActiveType.GPS : ActiveType.None; }
		}

		public int WiFiApsLocatedThisSession
		{
			get { return wifiApsLocatedThisSession; }
		}

		public int CellsLocatedThisSession
		{
			get { return cellsLocatedThisSession; }
		}

		/// <summary>The last cell scan ("mcc-mnc-lac-cid" to signal in dBm).</summary>
		public Hashtable CellTowersFromScan
		{
			get { return cellTowersFromScan; }
		}

		/// <summary>The last Wi-Fi scan (access point MAC to signal in dBm).</summary>
		public Hashtable AccessPointsFromScan
		{
			get { return accessPointsFromScan; }
		}

		private bool GPSConfigured
		{
			get { return settings.GPSPort != "" && settings.GPSPort != "NO GPS"; }
		}

		private bool GPSFixed
		{
			get { return gpsFix != null && Environment.TickCount - gpsFixTicks < GPSFixTimeout; }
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
				if (settings.ManageWiFiPowerForStartStop)
					Native.SetWiFiPower(true);
				wifi = Native.OpenWiFi();
				radio = Native.OpenRadio();
				if (radio != IntPtr.Zero && settings.AttemptMemoryRead)
				{
					// The detailed read may crash on some phones: the flag tells the next start.
					settings.AttemptingMemoryRead = true;
					settings.Save();
					Native.ScanCells(radio, true);
					settings.AttemptingMemoryRead = false;
					settings.Save();
				}
				lock (available)
				{
					available.Clear();
					if (GPSConfigured)
						available.Add(ActiveType.GPS);
					if (wifi != IntPtr.Zero)
						available.Add(ActiveType.WiFi);
					// Power saving: the adapter is on only while it scans.
					if (wifi != IntPtr.Zero && settings.WiFiPowerSaving)
						available.Add(ActiveType.WiFiScanning);
					if (radio != IntPtr.Zero)
						available.Add(ActiveType.GSM);
				}
				ManualResetEvent stop = new ManualResetEvent(false);
				stopScan = stop;
				gpsFix = null;
				if (GPSConfigured)
				{
					gpsThread = new Thread(delegate() { ReadGPS(stop, settings.GPSPort); });
					gpsThread.IsBackground = true;
					gpsThread.Start();
				}
				scanThread = new Thread(delegate() { ScanLoop(stop); });
				scanThread.IsBackground = true;
				scanThread.Start();
			}
			SetStatus("Started");
			return true;
		}

		/// <summary>
		/// Stops scanning; no location events follow. Waits a moment for the threads, which end by
		/// themselves should they be waiting for the UI thread.
		/// </summary>
		public void Stop()
		{
			lock (scanLock)
			{
				if (!Started)
					return;
				stopScan.Set();
				foreach (Thread t in new Thread[] { scanThread, gpsThread })
					if (t != null && t != Thread.CurrentThread)
						t.Join(1000);
				scanThread = gpsThread = null;
				currentActive = ActiveType.None;
				gpsFix = null;
				lock (available)
					available.Clear();
				if (wifi != IntPtr.Zero)
					Native.CloseWiFi(wifi);
				if (radio != IntPtr.Zero)
					Native.CloseRadio(radio);
				wifi = radio = IntPtr.Zero;
				if (settings.ManageWiFiPowerForStartStop)
					Native.SetWiFiPower(false);
			}
			if (gpsAvailable)
			{
				gpsAvailable = false;
				if (GPSStatusChanged != null)
					GPSStatusChanged(false);
			}
			SetStatus("Stopped");
		}

		/// <summary>
		/// Reads the GPS receiver on the port ("COMn:", or "Bluetooth": the Bluetooth device's
		/// serial port registered on a free COM port) until stopped.
		/// </summary>
		private void ReadGPS(ManualResetEvent stop, string portName)
		{
			IntPtr bluetooth = IntPtr.Zero;
			if (portName == "Bluetooth")
			{
				portName = FreePortName();
				bluetooth = Native.RegisterBluetoothPort(portName[3] - '0', settings.BluetoothDeviceAddress);
			}
			int baud;
			if (!int.TryParse(settings.BaudRate, out baud))
				baud = 4800;
			IntPtr port = Native.OpenPort(portName, baud);
			IntPtr vport = IntPtr.Zero, output = IntPtr.Zero;
			if (port != IntPtr.Zero && settings.VirtualPort != "")
			{
				// The sentences go on to the output port, for other programs.
				if (!settings.UsePhysicalOutputPort && settings.LoadVPortAsDevice)
					vport = Native.RegisterVirtualPort(settings.VirtualPort[3] - '0');
				output = Native.OpenPort(settings.VirtualPort, baud);
			}
			if (port == IntPtr.Zero)
			{
				lock (available)
					available.Remove(ActiveType.GPS);
				SetStatus("No GPS on " + (bluetooth != IntPtr.Zero ? settings.BluetoothDeviceName : portName));
			}
			else
			{
				SetStatus("Searching for GPS");
				NmeaReader nmea = new NmeaReader();
				byte[] buffer = new byte[256];
				while (!stop.WaitOne(0, false))
				{
					int n = Native.ReadPort(port, buffer);
					if (n < 0)
						break;
					if (output != IntPtr.Zero && n > 0)
						Native.WritePort(output, buffer, n);
					if (nmea.Add(buffer, n) && nmea.Valid && !stop.WaitOne(0, false))
						GPSFix(nmea, stop);
					if (gpsAvailable && !GPSFixed && !stop.WaitOne(0, false))
					{
						gpsAvailable = false;
						SetStatus("GPS fix lost");
						if (GPSStatusChanged != null)
							GPSStatusChanged(false);
					}
				}
				Native.ClosePort(port);
			}
			if (output != IntPtr.Zero)
				Native.ClosePort(output);
			foreach (IntPtr h in new IntPtr[] { vport, bluetooth })
				if (h != IntPtr.Zero)
					Native.DeregisterPort(h);
		}

		/// <summary>The highest COM port the device does not use (for the Bluetooth GPS).</summary>
		private string FreePortName()
		{
			ArrayList used = new ArrayList();
			foreach (ComPortDetails p in PortHelper.ListPorts())
				used.Add(p.Name);
			int i = 9;
			while (i > 0 && (used.Contains("COM" + i + ":") || settings.VirtualPort == "COM" + i + ":"))
				i--;
			return "COM" + i + ":";
		}

		/// <summary>A GPS fix: the heading is the course when moving, else the bearing from the last fix.</summary>
		private void GPSFix(NmeaReader nmea, ManualResetEvent stop)
		{
			Location fix = new Location(nmea.Longitude, nmea.Latitude, nmea.Hdop > 0 ? nmea.Hdop * 5 : 10);
			double newHeading = heading;
			if (!double.IsNaN(nmea.Course) && nmea.Speed > 1)
				newHeading = nmea.Course;
			else if (gpsFix != null && (gpsFix.Latitude != fix.Latitude || gpsFix.Longitude != fix.Longitude))
				newHeading = Bearing(gpsFix, fix);
			gpsFix = fix;
			gpsFixTicks = Environment.TickCount;
			if (!gpsAvailable)
			{
				gpsAvailable = true;
				SetStatus("GPS fix");
				if (GPSStatusChanged != null)
					GPSStatusChanged(true);
			}
			if (!stop.WaitOne(0, false))
				NewLocation(fix, newHeading, "GPS");
		}

		private static double Bearing(Location from, Location to)
		{
			double lat1 = from.Latitude * Math.PI / 180, lat2 = to.Latitude * Math.PI / 180;
			double dLon = (to.Longitude - from.Longitude) * Math.PI / 180;
			double b = Math.Atan2(Math.Sin(dLon) * Math.Cos(lat2),
				Math.Cos(lat1) * Math.Sin(lat2) - Math.Sin(lat1) * Math.Cos(lat2) * Math.Cos(dLon));
			return (b * 180 / Math.PI + 360) % 360;
		}

		private void ScanLoop(ManualResetEvent stop)
		{
			do
			{
				Scan(stop);
			}
			while (!stop.WaitOne(Math.Max(1, settings.LocationCheckFrequency) * 1000, false));
		}

		/// <summary>One scan of the Wi-Fi access points and cells, then locating or positioning.</summary>
		private void Scan(ManualResetEvent stop)
		{
			ArrayList sources = AvailableOnDevice;
			if (sources.Contains(ActiveType.WiFi))
			{
				currentActive = ActiveType.WiFi;
				bool powerSaving = sources.Contains(ActiveType.WiFiScanning);
				if (powerSaving)
					Native.SetWiFiPower(true);
				Hashtable aps = Native.ScanAccessPoints(wifi);
				if (powerSaving)
					Native.SetWiFiPower(false);
				if (aps != null)
					accessPointsFromScan = aps;
				if (stop.WaitOne(ScanTime, false))
					return;
			}
			if (sources.Contains(ActiveType.GSM))
			{
				currentActive = ActiveType.GSM;
				Hashtable cells = Native.ScanCells(radio, settings.AttemptMemoryRead);
				if (cells != null)
					cellTowersFromScan = cells;
				if (stop.WaitOne(ScanTime, false))
					return;
			}
			Location fix = GPSFixed ? gpsFix : null;
			if (fix != null)
			{
				foreach (DictionaryEntry ap in accessPointsFromScan)
					if (Locate("AP", (string)ap.Key, fix, fix.Radius + Math.Pow(10, (-40 - (int)ap.Value) / 25.0)))
						wifiApsLocatedThisSession++;
				foreach (DictionaryEntry cell in cellTowersFromScan)
					if (Locate("CELL", (string)cell.Key, fix, fix.Radius + 1000))
						cellsLocatedThisSession++;
			}
			else if (sources.Contains(ActiveType.WiFi) || sources.Contains(ActiveType.GSM))
			{
				currentActive = ActiveType.Database;
				Location position = BPlusWiFiDatabase.Locate(accessPointsFromScan, cellTowersFromScan);
				if (!stop.WaitOne(ScanTime, false))
				{
					if (position != null)
					{
						SetStatus("Located by WiFi and cells");
						NewLocation(position, heading, "WiFi/cells");
					}
					else
						SetStatus("Waiting for location");
				}
			}
			currentActive = ActiveType.None;
		}

		/// <summary>Records a transmitter seen at the fix once per session; true when new.</summary>
		private bool Locate(string kind, string id, Location fix, double radius)
		{
			lock (located)
			{
				if (located.Contains(kind + id))
					return false;
				located[kind + id] = fix;
			}
			BPlusWiFiDatabase.AddLocated(kind, id, fix.Latitude, fix.Longitude, radius);
			return true;
		}

		/// <summary>Records a position and raises LocationUpdated (on the calling thread).</summary>
		private void NewLocation(Location location, double newHeading, string source)
		{
			lastLocation = location;
			heading = newHeading;
			LocationUpdated handler = LocationUpdated;
			if (handler != null)
				handler(location);
			string text = "Status: " + (settings.LocationTrackingEnabled ? "Enabled" : "Disabled") + " (" + source + ")";
			if (text != tracker && TrackerNotification != null)
				TrackerNotification(text);
			tracker = text;
			OnNewLocation(location);
		}

		/// <summary>Shows a status message when it changes.</summary>
		private void SetStatus(string message)
		{
			if (message == status)
				return;
			status = message;
			GeneralStatusChanged handler = GeneralStatusChanged;
			if (handler != null)
				handler(message, null, null);
		}
	}
}
