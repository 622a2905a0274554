using System;
using Microsoft.Win32;

namespace PelnolorLib.Helpers
{
	/// <summary>
	/// The Windows Mobile GPS Intermediate Driver's configuration, read from the device registry:
	/// the port it offers to programs and the receiver it reads.
	/// </summary>
	public class GPSIntermediateDriver
	{
		private const string RootKey = "System\\CurrentControlSet\\GPS Intermediate Driver";

		private static object Read(string subKey, string name)
		{
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(RootKey + "\\" + subKey))
				return key == null ? null : key.GetValue(name);
		}

		private static string CurrentDriver
		{
			get { return (string)Read("Drivers", "CurrentDriver") ?? ""; }
		}

		/// <summary>A receiver is set up and an application port is offered.</summary>
		public static bool LooksInUse
		{
			get { return ApplicationPort != "" && CurrentDriver != ""; }
		}

		/// <summary>The port programs read ("COMn:"), or "".</summary>
		public static string ApplicationPort
		{
			get { return (string)Read("Multiplexer", "DriverInterface") ?? ""; }
		}

		/// <summary>The receiver's baud rate (4800 when none is set).</summary>
		public static int Baud
		{
			get
			{
				object v = CurrentDriver == "" ? null : Read("Drivers\\" + CurrentDriver, "BaudRate");
				return v == null ? 4800 : Convert.ToInt32(v);
			}
		}
	}
}
