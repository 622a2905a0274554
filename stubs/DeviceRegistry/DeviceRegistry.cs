// STAND-IN for the registry of a Windows Mobile device: seeds Mono's registry with the keys such a
// device always holds and that HTCustom reads and writes, with typical values. Values already there
// are kept (the device keeps its settings); "/reset" writes the typical values again.
using System;
using Microsoft.Win32;

namespace Stubs
{
	/// <summary>
	/// Writes each row of Values into the platform registry through Microsoft.Win32.Registry.
	/// Without reset, a row is written only when Registry.GetValue gives null for it (missing key
	/// or value), so values already there are kept; with reset, every row is overwritten. The
	/// MSYSEXT key under HKEY_LOCAL_MACHINE is then created with no values. Main seeds with reset
	/// when any argument is exactly "/reset", then prints a line.
	/// </summary>
	public static class DeviceRegistry
	{
		const string LM = "HKEY_LOCAL_MACHINE\\", CU = "HKEY_CURRENT_USER\\";
		public const string Connections = LM + "Comm\\ConnMgr\\Providers\\{7C4B7A38-5FF7-4bc1-80F6-5DA7870BB1AA}\\Connections";

		// Key, value name, value (int: DWORD, string: string).
		static readonly object[][] Values =
		{
			new object[] { LM + "Services\\Windows Live\\HSAppPlugins", "searchURL", "http://mobile.live.com/search/results.aspx?=" },
			new object[] { LM + "System\\GWE", "cyHScr", 13 }, new object[] { LM + "System\\GWE", "cxVScr", 13 },
			new object[] { LM + "System\\GWE", "cyVScr", 20 }, new object[] { LM + "System\\GWE", "cxHScr", 20 },
			new object[] { LM + "System\\GWE\\Menu", "AniType", 6 },
			new object[] { LM + "Services\\Power", "ShowIcon", 1 },
			new object[] { LM + "Services\\WirelessMgr", "Keep", 1 },
			new object[] { LM + "Software\\Microsoft\\Shell", "ShowTitleBarClock", 1 },
			new object[] { LM + "Software\\Microsoft\\Shell", "TBOpt", 1 },
			new object[] { LM + "SYSTEM\\GDI\\GLYPHCACHE", "limit", 8192 },
			new object[] { LM + "System\\StorageManager\\FATFS", "EnableCache", 0 },
			new object[] { LM + "System\\StorageManager\\FATFS", "CacheSize", 0 },
			new object[] { LM + "System\\StorageManager\\Filters\\fsreplxfilt", "ReplStoreCacheSize", 4096 },
			new object[] { LM + "System\\StorageManager\\Profiles\\MSFlash", "MountAsROM", 0 },
			new object[] { LM + "System\\StorageManager\\Profiles\\EXT_FLASHDRV", "MountHidden", 1 },
			new object[] { LM + "System\\StorageManager\\AutoLoad\\EXT_FLASHDRV", "MountHidden", 1 },
			new object[] { LM + "Software\\OEM\\Qwerty", "Layout", 263177 },
			new object[] { LM + "SOFTWARE\\OEM\\PhoneSetting", "ShowNITZPage", 0 },
			new object[] { LM + "Security\\Phone\\Skin", "Enabled", 0 },
			new object[] { LM + "Drivers\\BuiltIn\\RIL", "EnableDTMFSupport", 0 },
			new object[] { LM + "ControlPanel\\Phone", "Flags2", 0 },
			new object[] { LM + "Software\\Microsoft\\Inbox\\Settings", "SMSNoSentMsg", 0 },
			new object[] { LM + "Software\\Microsoft\\Obex", "IsEnabled", 1 },
			new object[] { LM + "Software\\Microsoft\\Bluetooth\\A2DP\\Settings", "UseJointStereo", 1 },
			new object[] { LM + "Software\\Microsoft\\Bluetooth\\A2DP\\Settings", "Bitpool", 48 },
			new object[] { LM + "Security\\Policies\\Policies", "0000101a", 0 },
			new object[] { LM + "Software\\Microsoft\\Internet Explorer\\Navigation", "4-Way Nav", 0 },
			new object[] { Connections + "\\GPRS", "AlwaysOn", 0 },
			new object[] { Connections + "\\Internet", "AlwaysOn", 1 },
			new object[] { Connections + "\\MMS", "AlwaysOn", 0 },
			new object[] { CU + "ControlPanel\\Phone", "ShowSIM", 1 },
			new object[] { CU + "ControlPanel\\Sounds\\LoudestInCallVolume", "Script", "p" },
			new object[] { CU + "ControlPanel\\Sounds\\StandardInCallVolume", "Script", "p" },
			new object[] { CU + "ControlPanel\\Sounds\\QuietestInCallVolume", "Script", "p" },
			new object[] { CU + "Software\\Microsoft\\Bluetooth\\Settings", "LocalName", "PocketPC" },
			new object[] { CU + "Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", "Cache", "\\Windows\\Profiles\\guest\\Temporary Internet Files" },
			new object[] { CU + "Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", "Cookies", "\\Windows\\Profiles\\guest\\Cookies" },
			new object[] { CU + "Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", "History", "\\Windows\\Profiles\\guest\\History" },
		};

		public static void Seed(bool reset)
		{
			foreach (object[] v in Values)
				if (reset || Registry.GetValue((string)v[0], (string)v[1], null) == null)
					Registry.SetValue((string)v[0], (string)v[1], v[2]);
			// The flash driver's key holds no value that HTCustom reads; it only has to be there.
			Registry.LocalMachine.CreateSubKey("SOFTWARE\\Drivers\\MSYSEXT").Close();
		}

		static void Main(string[] args)
		{
			Seed(Array.IndexOf(args, "/reset") >= 0);
			Console.WriteLine("Device registry seeded.");
		}
	}
}
