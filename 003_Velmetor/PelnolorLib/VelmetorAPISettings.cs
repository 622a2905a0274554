/*
 * Keeps the engine settings in a table from setting name to value, filled first from the defaults
 * list of name and value pairs. Load lays the registry values over that table. Save writes the
 * whole table back to the registry. Each default's type decides how a registry value is converted
 * when it is read back, so a bool goes out as a DWORD of 0 or 1 and comes back as true for any
 * nonzero value. The typed properties read and write the table only.
 */
using System;
using System.Collections;
using Microsoft.Win32;

namespace PelnolorLib
{
	/// <summary>
	/// The engine's settings, kept in the registry under HKLM\Software\Velmetor\API. A new object
	/// holds the defaults; Load() reads what was saved, and changes persist only after Save().
	/// </summary>
	public class VelmetorAPISettings
	{
		public const string KeyName = "Software\\Velmetor\\API";

		/// <summary>
		/// Name and default alternate in this array, so every even index holds a key and the next
		/// index holds its value. A setting needs a pair here and a property below. The boxed type
		/// of the default (string, int, bool, enum or long) is the type Load converts a saved value
		/// to.
		/// </summary>
		private static readonly object[] defaults = {
			"User", "",
			"Password", "",
			"DatabaseType", DatabaseTypes.Remote,
			"LocationCheckFrequency", 15,
			"AttemptMemoryRead", true,
			"AttemptingMemoryRead", false,
			"BuddyCheckingEnabled", false,
			"GeoTagCheckingEnabled", false,
			"LocationTrackingEnabled", false,
			"GPSPort", "",
			"BaudRate", "4800",
			"BluetoothDeviceAddress", 0L,
			"BluetoothDeviceName", "",
			"VirtualPort", "",
			"UsePhysicalOutputPort", false,
			"LoadVPortAsDevice", false,
			"PreventDeviceSuspend", false,
			"WiFiPowerSaving", false,
			"ManageWiFiPowerForStartStop", false,
			"WorkOffline", false,
			"ServerUrl", "http://www.velmetor.example/service/",
			"SmsTrackerEnabled", false,
			"SmsTrackerNumber", "",
		};

		/// <summary>
		/// Holds one boxed value per name from the defaults list, of the same type as its default.
		/// The properties' casts depend on that.
		/// </summary>
		private readonly Hashtable values = new Hashtable();

		public VelmetorAPISettings()
		{
			// Steps by two through the pairs: for example i = 0 stores "" under "User", and i = 2
			// stores "" under "Password".
			for (int i = 0; i < defaults.Length; i += 2)
				values[defaults[i]] = defaults[i + 1];
		}

		/// <summary>Reads every saved value; a value never saved keeps its default.</summary>
		public void Load()
		{
			// CreateSubKey opens the key, or creates it empty, so a first run finds no values and
			// keeps every default.
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(KeyName))
			{
				for (int i = 0; i < defaults.Length; i += 2)
				{
					string name = (string)defaults[i];
					object v = key.GetValue(name);
					// A value missing from the registry leaves the default in place. It is not an
					// error.
					if (v == null)
						continue;
					object def = defaults[i + 1];
					// Bools and enums come back from their stored integer, for example a DWORD 1
					// becomes true. Every other value goes through ChangeType with the invariant
					// culture: the BaudRate text "4800" stays a string, and the Bluetooth address
					// text "123" becomes 123L.
					if (def is bool)
						values[name] = Convert.ToInt32(v) != 0;
					else if (def is Enum)
						values[name] = Enum.ToObject(def.GetType(), Convert.ToInt32(v));
					else
						values[name] = Convert.ChangeType(v, def.GetType(), System.Globalization.CultureInfo.InvariantCulture);
				}
			}
		}

		/// <summary>Persists every setting: flags and numbers as DWORDs, strings and the Bluetooth address as text.</summary>
		public void Save()
		{
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(KeyName))
			{
				// Writes every entry, whether or not it changed since Load.
				foreach (DictionaryEntry e in values)
				{
					object v = e.Value;
					// These conversions mirror Load: a bool becomes 1 or 0, an enum its int, and a
					// long invariant text, so the whole 64-bit address survives the round trip.
					if (v is bool)
						v = (bool)v ? 1 : 0;
					else if (v is Enum)
						v = Convert.ToInt32(v);
					else if (v is long)
						v = ((long)v).ToString(System.Globalization.CultureInfo.InvariantCulture);
					// A null value, such as User set to null, is stored as an empty string.
					key.SetValue((string)e.Key, v == null ? "" : v);
				}
			}
		}

		/// <summary>
		/// The casts assume the table holds the type of the default. A value of another type makes
		/// them throw InvalidCastException.
		/// </summary>
		private string S(string name) { return (string)values[name]; }
		private bool B(string name) { return (bool)values[name]; }

		public string User { get { return S("User"); } set { values["User"] = value; } }
		public string Password { get { return S("Password"); } set { values["Password"] = value; } }
		public DatabaseTypes DatabaseType { get { return (DatabaseTypes)values["DatabaseType"]; } set { values["DatabaseType"] = value; } }
		/// <summary>Seconds between location checks.</summary>
		public int LocationCheckFrequency { get { return (int)values["LocationCheckFrequency"]; } set { values["LocationCheckFrequency"] = value; } }
		public bool AttemptMemoryRead { get { return B("AttemptMemoryRead"); } set { values["AttemptMemoryRead"] = value; } }
		/// <summary>Crash sentinel: set while the detailed signal memory is being read.</summary>
		public bool AttemptingMemoryRead { get { return B("AttemptingMemoryRead"); } set { values["AttemptingMemoryRead"] = value; } }
		public bool BuddyCheckingEnabled { get { return B("BuddyCheckingEnabled"); } set { values["BuddyCheckingEnabled"] = value; } }
		public bool GeoTagCheckingEnabled { get { return B("GeoTagCheckingEnabled"); } set { values["GeoTagCheckingEnabled"] = value; } }
		/// <summary>'Appear visible': the own location is sent to the server.</summary>
		public bool LocationTrackingEnabled { get { return B("LocationTrackingEnabled"); } set { values["LocationTrackingEnabled"] = value; } }
		/// <summary>"COMn:", "Bluetooth" or "NO GPS"; "" until a GPS has been set up.</summary>
		public string GPSPort { get { return S("GPSPort"); } set { values["GPSPort"] = value; } }
		public string BaudRate { get { return S("BaudRate"); } set { values["BaudRate"] = value; } }
		public long BluetoothDeviceAddress { get { return (long)values["BluetoothDeviceAddress"]; } set { values["BluetoothDeviceAddress"] = value; } }
		public string BluetoothDeviceName { get { return S("BluetoothDeviceName"); } set { values["BluetoothDeviceName"] = value; } }
		public string VirtualPort { get { return S("VirtualPort"); } set { values["VirtualPort"] = value; } }
		public bool UsePhysicalOutputPort { get { return B("UsePhysicalOutputPort"); } set { values["UsePhysicalOutputPort"] = value; } }
		public bool LoadVPortAsDevice { get { return B("LoadVPortAsDevice"); } set { values["LoadVPortAsDevice"] = value; } }
		public bool PreventDeviceSuspend { get { return B("PreventDeviceSuspend"); } set { values["PreventDeviceSuspend"] = value; } }
		public bool WiFiPowerSaving { get { return B("WiFiPowerSaving"); } set { values["WiFiPowerSaving"] = value; } }
		public bool ManageWiFiPowerForStartStop { get { return B("ManageWiFiPowerForStartStop"); } set { values["ManageWiFiPowerForStartStop"] = value; } }
		public bool WorkOffline { get { return B("WorkOffline"); } set { values["WorkOffline"] = value; } }
		/// <summary>Base address of Velmetor's server.</summary>
		public string ServerUrl { get { return S("ServerUrl"); } set { values["ServerUrl"] = value; } }
		/// <summary>SMS Tracker: each new location is texted to SmsTrackerNumber (through the server).</summary>
		public bool SmsTrackerEnabled { get { return B("SmsTrackerEnabled"); } set { values["SmsTrackerEnabled"] = value; } }
		public string SmsTrackerNumber { get { return S("SmsTrackerNumber"); } set { values["SmsTrackerNumber"] = value; } }
	}
}
