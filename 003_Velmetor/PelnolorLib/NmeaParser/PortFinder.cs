using System;
using PelnolorLib.Helpers;

namespace NmeaParser
{
	/// <summary>Finds the serial port a GPS receiver talks NMEA on.</summary>
	public class PortFinder
	{
		public delegate void TryingPortEventHandler(string portName, int attempt);

		/// <summary>Raised (on the searching thread) before each port is tried.</summary>
		public event TryingPortEventHandler OnTryingPort;

		/// <summary>The highest port number tried.</summary>
		public const int MaxPort = 10;
		private const int ListenTime = 2000;

		/// <summary>
		/// Tries COM1: .. COM10: (Bluetooth port digits first) and returns the number of the
		/// first that sends NMEA sentences, or -1. Blocks while it listens.
		/// </summary>
		public int GetPort(string bluetoothPorts)
		{
			System.Collections.ArrayList order = new System.Collections.ArrayList();
			foreach (char c in bluetoothPorts)
			{
				if (char.IsDigit(c))
					order.Add(c == '0' ? 10 : c - '0');
			}
			for (int n = 1; n <= MaxPort; n++)
			{
				if (!order.Contains(n))
					order.Add(n);
			}
			for (int i = 0; i < order.Count; i++)
			{
				int port = (int)order[i];
				if (OnTryingPort != null)
					OnTryingPort("COM" + port + ":", i + 1);
				if (SpeaksNmea("COM" + port + ":"))
					return port;
			}
			return -1;
		}

		/// <summary>Listens on the port (through the device's serial port) for a valid NMEA sentence.</summary>
		private static bool SpeaksNmea(string portName)
		{
			IntPtr port = Native.OpenPort(portName, 4800);
			if (port == IntPtr.Zero)
				return false;
			try
			{
				NmeaReader reader = new NmeaReader();
				byte[] buffer = new byte[256];
				DateTime end = DateTime.Now.AddMilliseconds(ListenTime);
				while (DateTime.Now < end)
				{
					int n = Native.ReadPort(port, buffer);
					if (n < 0)
						return false;
					if (reader.Add(buffer, n))
						return true;
				}
				return false;
			}
			finally
			{
				Native.ClosePort(port);
			}
		}
	}
}
