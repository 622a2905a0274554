using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace PelnolorLib.Helpers
{
	/// <summary>
	/// Calls into the device: coredll (through the dllmap in PelnolorLib.dll.config) and the
	/// shell's tap-and-hold recognition.
	/// </summary>
	public class Native
	{
		public const uint SHRG_RETURNCMD = 0x00000001;
		public const int GN_CONTEXTMENU = 1000;
		public const uint SPI_GETPLATFORMTYPE = 257;
		/// <summary>How long the stylus must stay down for a tap-and-hold, in milliseconds.</summary>
		private const int HoldTime = 500;
		/// <summary>The idle timer is reset this often while the device must not sleep.</summary>
		private const int IdleResetInterval = 10000;

		[StructLayout(LayoutKind.Sequential)]
		public struct SHRGINFO
		{
			public uint cbSize;
			public IntPtr hwndClient;
			public int x;
			public int y;
			public uint dwFlags;
		}

		[DllImport("coredll.dll", CharSet = CharSet.Unicode)]
		private static extern int SystemParametersInfo(uint uiAction, uint uiParam, byte[] pvParam, uint fWinIni);

		/// <summary>The system-wide id of a named window message: the same name gives the same id in every process.</summary>
		[DllImport("coredll.dll", CharSet = CharSet.Unicode)]
		public static extern int RegisterWindowMessage(string name);

		/// <summary>The trust level the program runs with (2 = fully trusted).</summary>
		[DllImport("coredll.dll")]
		public static extern int CeGetCurrentTrust();

		[DllImport("coredll.dll")]
		private static extern void SystemIdleTimerReset();

		/// <summary>The device's platform name ("PocketPC", "SmartPhone").</summary>
		public static string GetPlatformType()
		{
			byte[] buf = new byte[256];
			if (SystemParametersInfo(SPI_GETPLATFORMTYPE, (uint)buf.Length, buf, 0) == 0)
				return "";
			return PortHelper.Text(buf, 0, buf.Length / 2);
		}

		/// <summary>
		/// Tap-and-hold: with the stylus held down at the point for the hold time, the gesture is
		/// a context-menu request (GN_CONTEXTMENU); otherwise 0.
		/// </summary>
		public static int SHRecognizeGesture(SHRGINFO info)
		{
			int start = Environment.TickCount;
			while (Control.MouseButtons != MouseButtons.None)
			{
				if (Environment.TickCount - start >= HoldTime)
					return GN_CONTEXTMENU;
				Thread.Sleep(20);
			}
			return 0;
		}

		#region Devices
		// The location devices, asked as on the device: the GPS receiver through its serial port
		// (CreateFile "COMn:"; a Bluetooth GPS through a serial port registered with btd.dll), the
		// Wi-Fi adapter through NDISUIO ("UIO1:") and the phone through ril.dll. Under Mono the
		// device stand-ins in stubs/Devices (inside libcoredll.so) answer these calls.

		private const uint GENERIC_READ = 0x80000000, GENERIC_WRITE = 0x40000000, OPEN_EXISTING = 3;
		private const uint IOCTL_NDISUIO_QUERY_OID_VALUE = 0x00120804, OID_802_11_BSSID_LIST = 0x0D010217;
		private const int WLAN_BSSID_SIZE = 104, CELL_SIZE = 140;
		private static readonly IntPtr InvalidHandle = new IntPtr(-1);

		[DllImport("coredll.dll", CharSet = CharSet.Unicode)]
		private static extern IntPtr CreateFileW(string name, uint access, uint share, IntPtr security, uint disposition, uint flags, IntPtr template);
		[DllImport("coredll.dll")]
		private static extern bool ReadFile(IntPtr h, byte[] buffer, uint size, out uint read, IntPtr overlapped);
		[DllImport("coredll.dll")]
		private static extern bool WriteFile(IntPtr h, byte[] buffer, uint size, out uint written, IntPtr overlapped);
		[DllImport("coredll.dll")]
		private static extern bool CloseHandle(IntPtr h);
		[DllImport("coredll.dll")]
		private static extern bool SetCommState(IntPtr h, uint[] dcb);
		[DllImport("coredll.dll", CharSet = CharSet.Unicode)]
		private static extern IntPtr RegisterDevice(string prefix, uint index, string lib, byte[] info);
		[DllImport("coredll.dll")]
		private static extern bool DeregisterDevice(IntPtr h);
		[DllImport("coredll.dll", CharSet = CharSet.Unicode)]
		private static extern uint SetDevicePower(string device, uint flags, int state);
		[DllImport("coredll.dll")]
		private static extern bool DeviceIoControl(IntPtr h, uint code, byte[] inBuffer, uint inSize, byte[] outBuffer, uint outSize, out uint returned, IntPtr overlapped);

		private delegate void RilResult(uint code, int id, IntPtr data, uint size, uint param);
		[DllImport("ril.dll")]
		private static extern int RIL_Initialize(uint index, RilResult result, IntPtr notify, uint classes, uint param, out IntPtr hril);
		[DllImport("ril.dll")]
		private static extern int RIL_GetCellTowerInfo(IntPtr hril);
		[DllImport("ril.dll")]
		private static extern int RIL_DevSpecific(IntPtr hril, byte[] parameters, uint size);
		[DllImport("ril.dll")]
		private static extern int RIL_Deinitialize(IntPtr hril);

		/// <summary>Opens a serial port ("COM4:") at the baud rate; IntPtr.Zero when there is none.</summary>
		public static IntPtr OpenPort(string name, int baud)
		{
			IntPtr h = CreateFileW(name, GENERIC_READ | GENERIC_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero);
			if (h == InvalidHandle)
				return IntPtr.Zero;
			uint[] dcb = new uint[7];
			dcb[0] = 28;
			dcb[1] = (uint)baud;
			dcb[2] = 1;	// fBinary
			SetCommState(h, dcb);
			return h;
		}

		/// <summary>Reads what the port has (waits briefly); 0 bytes when it is silent.</summary>
		public static int ReadPort(IntPtr port, byte[] buffer)
		{
			uint read;
			return ReadFile(port, buffer, (uint)buffer.Length, out read, IntPtr.Zero) ? (int)read : -1;
		}

		public static void WritePort(IntPtr port, byte[] buffer, int count)
		{
			uint written;
			WriteFile(port, buffer, (uint)count, out written, IntPtr.Zero);
		}

		/// <summary>Loads the virtual serial port driver as port COM{index}: (the NMEA output for other programs).</summary>
		public static IntPtr RegisterVirtualPort(int index)
		{
			return RegisterDevice("COM", (uint)index, "VelmetorVPort.dll", null);
		}

		public static void ClosePort(IntPtr port)
		{
			CloseHandle(port);
		}

		/// <summary>Registers serial port COM{index}: for the Bluetooth device (its serial port service).</summary>
		public static IntPtr RegisterBluetoothPort(int index, long address)
		{
			byte[] portParams = new byte[56];	// PORTEMUPortParams
			BitConverter.GetBytes(address).CopyTo(portParams, 8);
			new Guid("00001101-0000-1000-8000-00805F9B34FB").ToByteArray().CopyTo(portParams, 36);
			return RegisterDevice("COM", (uint)index, "btd.dll", portParams);
		}

		public static void DeregisterPort(IntPtr h)
		{
			DeregisterDevice(h);
		}

		/// <summary>Switches the Wi-Fi adapter on (D0) or off (D4).</summary>
		public static void SetWiFiPower(bool on)
		{
			SetDevicePower("{98C5250D-C29A-4985-AE5F-AFE5367E5006}\\WLAN1", 1, on ? 0 : 4);
		}

		/// <summary>The Wi-Fi adapter (NDISUIO); IntPtr.Zero when the device has none.</summary>
		public static IntPtr OpenWiFi()
		{
			IntPtr h = CreateFileW("UIO1:", GENERIC_READ, 0, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero);
			return h == InvalidHandle ? IntPtr.Zero : h;
		}

		public static void CloseWiFi(IntPtr h)
		{
			CloseHandle(h);
		}

		/// <summary>The access points in range: MAC ("00:11:22:AA:BB:CC") to RSSI (dBm); null on failure.</summary>
		public static System.Collections.Hashtable ScanAccessPoints(IntPtr wifi)
		{
			int data = 2 * IntPtr.Size;	// NDISUIO_QUERY_OID.Data
			byte[] buf = new byte[data + 4 + 64 * WLAN_BSSID_SIZE];
			BitConverter.GetBytes(OID_802_11_BSSID_LIST).CopyTo(buf, 0);
			uint returned;
			if (!DeviceIoControl(wifi, IOCTL_NDISUIO_QUERY_OID_VALUE, buf, (uint)buf.Length, buf, (uint)buf.Length, out returned, IntPtr.Zero))
				return null;
			System.Collections.Hashtable aps = new System.Collections.Hashtable();
			int count = BitConverter.ToInt32(buf, data);
			for (int i = 0, at = data + 4; i < count && at + WLAN_BSSID_SIZE <= buf.Length; i++)
			{
				aps[BitConverter.ToString(buf, at + 4, 6).Replace('-', ':')] = BitConverter.ToInt32(buf, at + 52);
				at += BitConverter.ToInt32(buf, at);
			}
			return aps;
		}

		private static byte[] cellData;
		private static readonly AutoResetEvent cellAnswer = new AutoResetEvent(false);
		private static readonly RilResult rilResult = OnRilResult;

		private static void OnRilResult(uint code, int id, IntPtr data, uint size, uint param)
		{
			cellData = new byte[code == 1 ? size : 0];
			Marshal.Copy(data, cellData, 0, cellData.Length);
			cellAnswer.Set();
		}

		/// <summary>The phone's radio; IntPtr.Zero when the device has none.</summary>
		public static IntPtr OpenRadio()
		{
			IntPtr hril;
			return RIL_Initialize(1, rilResult, IntPtr.Zero, 0, 0, out hril) == 0 ? hril : IntPtr.Zero;
		}

		public static void CloseRadio(IntPtr hril)
		{
			RIL_Deinitialize(hril);
		}

		/// <summary>
		/// The cells in range, "mcc-mnc-lac-cid" to signal (dBm): the serving cell, or with
		/// neighbours all cells (the radio-specific detailed read). Null when the radio does not answer.
		/// </summary>
		public static System.Collections.Hashtable ScanCells(IntPtr hril, bool neighbours)
		{
			cellAnswer.Reset();
			if ((neighbours ? RIL_DevSpecific(hril, new byte[4], 4) : RIL_GetCellTowerInfo(hril)) < 0 || !cellAnswer.WaitOne(2000, false))
				return null;
			byte[] d = cellData;
			System.Collections.Hashtable cells = new System.Collections.Hashtable();
			for (int at = 0; at + CELL_SIZE <= d.Length; at += CELL_SIZE)
				cells[string.Format("{0}-{1}-{2}-{3}", BitConverter.ToUInt32(d, at + 8), BitConverter.ToUInt32(d, at + 12),
					BitConverter.ToUInt32(d, at + 16), BitConverter.ToUInt32(d, at + 20))] = BitConverter.ToInt32(d, at + 32) - 110;
			return cells;
		}
		#endregion

		private static System.Threading.Timer idleTimer;

		/// <summary>While true, the device's idle timer is reset regularly so it does not suspend.</summary>
		public static bool PreventDeviceSleep
		{
			get { return idleTimer != null; }
			set
			{
				if (value == (idleTimer != null))
					return;
				if (value)
					idleTimer = new System.Threading.Timer(delegate { SystemIdleTimerReset(); }, null, 0, IdleResetInterval);
				else
				{
					idleTimer.Dispose();
					idleTimer = null;
				}
			}
		}
	}
}
