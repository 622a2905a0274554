/*
 * Starts a VelmetorAPI on devices read from files in DeviceDir: NMEA text for a serial or
 * Bluetooth GPS, plus wifi.txt, cells.txt and bluetooth.txt. Each test collects fixes through
 * LocationUpdated and checks coredll.log for the native calls the API made. SetUp loads the saved
 * settings and TearDown stops the API and saves them back, so a test's settings changes do not
 * reach the next test. The Wi-Fi database files are deleted around each test, so located counts
 * start at zero.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using PelnolorLib;
using PelnolorLib.Helpers;

namespace Velmetor.Tests
{
	/// <summary>Positioning with the device stand-ins (GPS on a serial or Bluetooth port, Wi-Fi, cells), GPS and power settings.</summary>
	[TestFixture]
	public class PositioningTests
	{
		/// <summary>
		/// The Bluetooth device listed in bluetooth.txt; its NMEA file is named after the same
		/// digits.
		/// </summary>
		const string BtAddress = "000DB5314F22";
		VelmetorAPI api;
		VelmetorAPISettings before;
		/// <summary>
		/// Filled by the LocationUpdated handler under a lock, because the handler may run on
		/// another thread.
		/// </summary>
		readonly List<Location> fixes = new List<Location>();

		/// <summary>
		/// Calls an event handler with a null sender and empty arguments.
		/// </summary>
		static void Call(object o, string name) { Ui.Call(o, name, null, EventArgs.Empty); }
		static string Device(string name) { return Path.Combine(ServerFixture.DeviceDir, name); }
		/// <summary>
		/// The log of native calls; it is empty if none were logged yet.
		/// </summary>
		static string Log() { string f = Path.Combine(ServerFixture.LogDir, "coredll.log"); return File.Exists(f) ? File.ReadAllText(f) : ""; }

		/// <summary>A receiver walking north-east from 55.8612,-4.2502 at 2.5 knots, course 36.</summary>
		static string Nmea()
		{
			string text = "";
			foreach (int i in new[] { 0, 1, 2 })
			{
				// Three fixes one second apart. Latitude 5551.6720 is 55 degrees plus 51.672/60,
				// which gives 55.8612. Longitude 00415.012 W is 4 plus 15.012/60, which gives
				// 4.2502. Each step adds 0.0054 minutes north and takes 0.0072 minutes off the
				// west longitude, so the receiver moves east.
				string at = string.Format(CultureInfo.InvariantCulture, "12000{0}.00,5551.{1:0000},N,004{2:00.0000},W", i, 6720 + 54 * i, 15.012 - 0.0072 * i);
				// GGA carries fix quality 1, 8 satellites and HDOP 1.2. RMC gets the status A
				// inserted after the time, then 2.5 knots and course 36. The checksum is the XOR
				// of every character between $ and *, written as two hex digits, as NMEA 0183
				// requires.
				foreach (string s in new[] { "GPGGA," + at + ",1,08,1.2,35.0,M,50.0,M,,", "GPRMC," + at.Replace(",5551", ",A,5551") + ",2.5,36.0,151226,," })
					text += "$" + s + "*" + s.Aggregate(0, (c, ch) => c ^ ch).ToString("X2") + "\n";
			}
			return text;
		}

		[SetUp]
		public void Device()
		{
			File.WriteAllText(Device("COM4.nmea"), Nmea());
			// COM1 exists as a port but sends nothing.
			File.WriteAllText(Device("COM1.nmea"), "");
			File.Delete(BPlusWiFiDatabase.GetLocatedFileName());
			File.Delete(BPlusWiFiDatabase.GetAccessPointLocationFileName());
			fixes.Clear();
			before = new VelmetorAPISettings();
			// The saved settings as they were; TearDown saves them back.
			before.Load();
		}

		[TearDown]
		public void StopApi()
		{
			// Null when the test never called Start.
			if (api != null)
				api.Stop();
			before.Save();
			File.Delete(BPlusWiFiDatabase.GetLocatedFileName());
		}

		VelmetorAPI Start(string port)
		{
			VelmetorAPISettings settings = new VelmetorAPISettings();
			settings.GPSPort = port;
			// A check frequency of 1 keeps fixes coming quickly enough for the waits below.
			settings.LocationCheckFrequency = 1;
			api = new VelmetorAPI(settings, Mode.NormalPhone);
			api.LocationUpdated += delegate(Location l) { lock (fixes) fixes.Add(l); };
			Assert.IsTrue(api.Start());
			return api;
		}

		[Test]
		public void GPSFixReachesLocationUpdatedAndLastLocation()
		{
			bool gps = false;
			Start("COM4:").GPSStatusChanged += delegate(bool available) { gps = available; };
			Ui.Until(() => fixes.Count >= 2 && gps);
			Assert.AreEqual(55.8612, fixes[0].Latitude, 1e-4);
			Assert.AreEqual(-4.2502, fixes[0].Longitude, 1e-4);
			// The assertion expects a radius of 6 for the HDOP of 1.2.
			Assert.AreEqual(6, fixes[0].Radius, 1e-9, "HDOP 1.2");
			// LastLocation is the same object the last event carried, not a copy.
			Assert.AreSame(fixes.Last(), api.LastLocation);
			Assert.AreEqual(36, api.Heading, 1e-9, "RMC course");
			Assert.AreEqual(ActiveType.GPS, api.CurrentActive);
			CollectionAssert.AreEqual(new[] { ActiveType.GPS }, api.AvailableOnDevice);
		}

		[Test]
		public void StopStopsTheEvents()
		{
			Start("COM4:");
			Ui.Until(() => fixes.Count > 0);
			api.Stop();
			int count = fixes.Count;
			// Waits a little over a second; the count must not change once Stop has returned.
			Thread.Sleep(1200);
			Assert.AreEqual(count, fixes.Count);
			Assert.IsFalse(api.Started);
			Assert.AreEqual(ActiveType.None, api.CurrentActive);
			StringAssert.Contains("CloseHandle COM4:", Log());
		}

		[Test]
		public void APsAndCellsAreLocatedWithAFixAndPositionWithoutOne()
		{
			// Each Wi-Fi line holds an address, a name and a signal. The lower-case first address
			// is looked up in upper case below, so addresses are stored in upper case. A cell
			// line's first four fields, joined by dashes, form its key, and the last field is its
			// signal.
			File.WriteAllText(Device("wifi.txt"), "00:1a:2b:3c:4d:01 Cafe -55\n00:1A:2B:3C:4D:02 Hall -67\n");
			File.WriteAllText(Device("cells.txt"), "234 10 1234 56001 -71\n234 10 1234 56002 -85\n");
			Start("COM4:");
			Ui.Until(() => api.WiFiApsLocatedThisSession == 2 && api.CellsLocatedThisSession == 2);
			Assert.AreEqual(-55, api.AccessPointsFromScan["00:1A:2B:3C:4D:01"]);
			Assert.AreEqual(-71, api.CellTowersFromScan["234-10-1234-56001"]);
			api.Stop();
			string[] located = File.ReadAllLines(BPlusWiFiDatabase.GetLocatedFileName());
			// Four lines: the two APs and the two cells, located with the GPS fix.
			Assert.AreEqual(4, located.Length);
			StringAssert.StartsWith("AP\t00:1A:2B:3C:4D:0", located[0]);
			// All cells in range come from the detailed read (AttemptMemoryRead).
			StringAssert.Contains("RIL_DevSpecific neighbour cells = 2 cells", Log());

			// Without a GPS, a new session places the device among what it sees: one known AP.
			File.WriteAllText(Device("wifi.txt"), "00:1A:2B:3C:4D:02 Hall -67\n");
			File.WriteAllText(Device("cells.txt"), "310 1 1 1 -80\n");
			fixes.Clear();
			// With no GPS, the position comes from the AP Hall, located in the first session; the
			// cell seen now was never located. Nothing new is located, because there is no fix to
			// place it with.
			Start("NO GPS");
			Ui.Until(() => fixes.Count > 0);
			Assert.AreEqual(55.8612, fixes[0].Latitude, 3e-4);
			Assert.AreEqual(-4.2502, fixes[0].Longitude, 3e-4);
			Assert.AreEqual(0, api.WiFiApsLocatedThisSession + api.CellsLocatedThisSession);
			CollectionAssert.AreEquivalent(new[] { ActiveType.WiFi, ActiveType.GSM }, api.AvailableOnDevice);
		}

		[Test]
		public void PortFormSavesPortBaudAndBluetoothDeviceUsedAtTheNextStart()
		{
			File.WriteAllText(Device("bluetooth.txt"), BtAddress + " BT-GPS\n");
			File.WriteAllText(Device(BtAddress + ".nmea"), Nmea());
			Start("NO GPS");
			SP.PortForm form = new SP.PortForm(api);
			form.Show();
			ComboBox port = (ComboBox)Ui.Field(form, "gpsPortComboBox"), baud = (ComboBox)Ui.Field(form, "baudComboBox");
			// The two fixed entries come first, then a port for each device file present: COM1 and
			// COM4, so index 3 is COM4.
			CollectionAssert.AreEqual(new[] { "NO GPS", "Bluetooth", "COM1:", "COM4:" }, port.Items.Cast<ComPortDetails>().Select(p => p.Name));
			port.SelectedIndex = 3;
			baud.SelectedItem = "9600";
			// Done saves the port and baud and restarts the API, so the wait for fixes shows the
			// restart worked.
			Call(form, "menuItem1_Click");
			Ui.Until(() => fixes.Count > 0);
			StringAssert.Contains("SetCommState COM4: 9600 baud", Log());

			// Bluetooth: the picker (answered here) chooses the device, Done restarts with it.
			form = new SP.PortForm(api);
			form.Show();
			port = (ComboBox)Ui.Field(form, "gpsPortComboBox");
			port.SelectedIndex = 1;
			// btChooseLabel_Click shows the picker modally and blocks. This timer keeps polling
			// until the picker is open, then selects its first device and closes it with OK.
			System.Windows.Forms.Timer picker = new System.Windows.Forms.Timer { Interval = 100 };
			picker.Tick += delegate
			{
				Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == "Select Bluetooth Device");
				if (dialog == null)
					return;
				((ListBox)dialog.Controls[0]).SelectedIndex = 0;
				dialog.DialogResult = DialogResult.OK;
			};
			picker.Start();
			Call(form, "btChooseLabel_Click");
			picker.Dispose();
			Call(form, "menuItem1_Click");

			VelmetorAPISettings saved = new VelmetorAPISettings();
			saved.Load();
			Assert.AreEqual("Bluetooth", saved.GPSPort);
			Assert.AreEqual("9600", saved.BaudRate);
			// The address is stored as a number with the same hex digits.
			Assert.AreEqual(0x000DB5314F22L, saved.BluetoothDeviceAddress);
			Assert.AreEqual("BT-GPS", saved.BluetoothDeviceName);
			fixes.Clear();
			Ui.Until(() => fixes.Count > 0);
			// The chosen device is registered as serial port COM9, and its fixes arrive after the
			// restart.
			StringAssert.Contains("RegisterDevice COM9: btd.dll device " + BtAddress, Log());
		}

		[Test]
		public void EachPowerModeRoundTripsThroughDashFormPowerMode()
		{
			VelmetorAPISettings settings = new VelmetorAPISettings();
			DashForm dash = Ui.Dash(new VelmetorAPI(settings, Mode.NormalPhone));
			// Each mode goes through the options form and back: the form gets the dash's current
			// mode, the radio button named after the mode in lower case is checked, and OK's
			// result is copied back to the dash.
			foreach (PPC.PowerMode mode in new[] { PPC.PowerMode.High, PPC.PowerMode.Low, PPC.PowerMode.Medium, PPC.PowerMode.Off })
			{
				PPC.OptionsForm options = new PPC.OptionsForm(dash.VelmetorAPI, null, dash);
				options.PowerMode = dash.PowerMode;
				options.Show();
				((RadioButton)Ui.Field(options, mode.ToString().ToLower() + "RadioButton")).Checked = true;
				Call(options, "okMenuItem_Click");
				dash.PowerMode = options.PowerMode;
				options.Dispose();

				// Reloads what OK saved, to compare the Wi-Fi power setting with the global flag.
				settings.Load();	// what was saved
				Assert.AreEqual(mode, dash.PowerMode);
				Assert.AreEqual(settings.WiFiPowerSaving, Global.PPCWiFiAutoOff);
			}
			// The phone's Power form: keeping the device awake takes effect at once.
			SP.PowerForm power = new SP.PowerForm(dash.VelmetorAPI);
			((CheckBox)Ui.Field(power, "preventSuspendCheckBox")).Checked = true;
			Call(power, "doneMenuItem_Click");
			settings.Load();
			Assert.IsTrue(settings.PreventDeviceSuspend);
			Assert.IsTrue(Native.PreventDeviceSleep);
			// Reset, because the flag is static and would stay set for later tests.
			Native.PreventDeviceSleep = false;
		}
	}
}
