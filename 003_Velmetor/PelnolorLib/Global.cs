using System;
using Microsoft.Win32;

namespace PelnolorLib
{
	/// <summary>
	/// Device-wide switches the engine works with: the device's own Wi-Fi auto-off, kept in the
	/// device registry (HTC phones under Software\HTC\WiFi, Pocket PCs under Comm\WiFi).
	/// </summary>
	public class Global
	{
		private const string HTCKey = "Software\\HTC\\WiFi";
		private const string PPCKey = "Comm\\WiFi";

		private static bool Get(string keyName, bool def)
		{
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(keyName))
				return Convert.ToInt32(key.GetValue("AutoOff", def ? 1 : 0)) != 0;
		}

		private static void Set(string keyName, bool value)
		{
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(keyName))
				key.SetValue("AutoOff", value ? 1 : 0);
		}

		/// <summary>The HTC phone's own Wi-Fi auto-off.</summary>
		public static bool HTCSmartphoneWiFiAutoOffEnabled
		{
			get { return Get(HTCKey, true); }
			set { Set(HTCKey, value); }
		}

		/// <summary>Pocket PCs let the Wi-Fi auto-off be switched.</summary>
		public static bool SupportsPPCWiFiAutoOff
		{
			get { return VelmetorAPI.Platform == Platform.PocketPC; }
		}

		/// <summary>The Pocket PC's own Wi-Fi auto-off.</summary>
		public static bool PPCWiFiAutoOff
		{
			get { return Get(PPCKey, true); }
			set { Set(PPCKey, value); }
		}
	}
}
