// STAND-IN for 32feet.NET's Bluetooth radio and devices (the device's Bluetooth): the devices in
// range are the lines "address name" of $STUB_DEVICE_DIR/bluetooth.txt (default
// /tmp/stubs-device; address as 12 hex digits, colons allowed); a device has a radio when that file
// exists. Changes of the radio's mode are recorded in $STUB_LOG_DIR/bluetooth.log.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using InTheHand.Net;
using InTheHand.Net.Sockets;

namespace InTheHand.Net
{
	public class BluetoothAddress
	{
		private readonly long address;

		public BluetoothAddress(long address)
		{
			this.address = address;
		}

		public static BluetoothAddress Parse(string s)
		{
			return new BluetoothAddress(long.Parse(s.Replace(":", ""), NumberStyles.HexNumber));
		}

		public long ToInt64()
		{
			return address;
		}

		public override string ToString()
		{
			return address.ToString("X12");
		}
	}
}

namespace InTheHand.Net.Sockets
{
	public class BluetoothDeviceInfo
	{
		public BluetoothDeviceInfo(BluetoothAddress address, string name)
		{
			DeviceAddress = address;
			DeviceName = name;
		}

		public BluetoothAddress DeviceAddress { get; private set; }
		public string DeviceName { get; private set; }

		public override string ToString()
		{
			return DeviceName + " (" + DeviceAddress + ")";
		}
	}
}

namespace InTheHand.Net.Bluetooth
{
	public enum RadioMode
	{
		PowerOff,
		Connectable
	}

	public class BluetoothRadio
	{
		private static readonly BluetoothRadio primary = new BluetoothRadio();
		private RadioMode mode = RadioMode.PowerOff;

		internal static string DeviceFile
		{
			get
			{
				string dir = Environment.GetEnvironmentVariable("STUB_DEVICE_DIR");
				if (string.IsNullOrEmpty(dir))
					dir = "/tmp/stubs-device";
				return Path.Combine(dir, "bluetooth.txt");
			}
		}

		/// <summary>The devices the radio sees, from the device file.</summary>
		internal static BluetoothDeviceInfo[] Devices()
		{
			List<BluetoothDeviceInfo> devices = new List<BluetoothDeviceInfo>();
			if (File.Exists(DeviceFile))
				foreach (string line in File.ReadAllLines(DeviceFile))
				{
					string[] parts = line.Trim().Split(new char[] { ' ', '\t' }, 2);
					if (parts[0].Length > 0)
						devices.Add(new BluetoothDeviceInfo(BluetoothAddress.Parse(parts[0]), parts.Length > 1 ? parts[1].Trim() : ""));
				}
			return devices.ToArray();
		}

		public static bool IsSupported
		{
			get { return File.Exists(DeviceFile); }
		}

		public static BluetoothRadio PrimaryRadio
		{
			get { return IsSupported ? primary : null; }
		}

		public RadioMode Mode
		{
			get { return mode; }
			set
			{
				mode = value;
				string dir = Environment.GetEnvironmentVariable("STUB_LOG_DIR");
				if (string.IsNullOrEmpty(dir))
					dir = "/tmp/stubs-log";
				Directory.CreateDirectory(dir);
				File.AppendAllText(Path.Combine(dir, "bluetooth.log"), "mode " + value + "\n");
			}
		}
	}
}
