using System;
using System.Runtime.InteropServices;
using System.Text;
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

		[DllImport("coredll.dll", EntryPoint = "RegisterWindowMessage", CharSet = CharSet.Unicode)]
		private static extern int RegisterWindowMessageW(string name);

		[DllImport("coredll.dll", EntryPoint = "CeGetCurrentTrust")]
		private static extern int CeGetCurrentTrustNative();

		[DllImport("coredll.dll")]
		private static extern void SystemIdleTimerReset();

		/// <summary>The device's platform name ("PocketPC", "SmartPhone").</summary>
		public static string GetPlatformType()
		{
			byte[] buf = new byte[256];
			if (SystemParametersInfo(SPI_GETPLATFORMTYPE, (uint)buf.Length, buf, 0) == 0)
				return "";
			// The text may come back as 8-, 16- or 32-bit characters.
			int width = buf[1] != 0 ? 1 : (buf[2] != 0 || buf[3] != 0 ? 2 : 4);
			StringBuilder sb = new StringBuilder();
			for (int i = 0; i + width <= buf.Length && buf[i] != 0; i += width)
				sb.Append((char)buf[i]);
			return sb.ToString();
		}

		/// <summary>The system-wide id of a named window message: the same name gives the same id in every process.</summary>
		public static int RegisterWindowMessage(string name)
		{
			return RegisterWindowMessageW(name);
		}

		/// <summary>The trust level the program runs with (2 = fully trusted).</summary>
		public static int CeGetCurrentTrust()
		{
			return CeGetCurrentTrustNative();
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
