using System;
using System.Threading;
using System.Windows.Forms;
using PelnolorLib.Helpers;

namespace PelnolorLib
{
	/// <summary>
	/// The engine: positioning from GPS, Wi-Fi and cells (VelmetorAPI.Positioning.cs), the server
	/// services (VelmetorAPI.Server.cs) and the plug-in (VelmetorAPI.Plugin.cs). Created once, on
	/// the UI thread; events that the UI needs on its own thread are raised there.
	/// </summary>
	public partial class VelmetorAPI
	{
		public static readonly ProgramVersion THIS_VERSION = new ProgramVersion(2, 0, 0);

		private static bool platformKnown;
		private static Platform platform;

		private readonly VelmetorAPISettings settings;

		public VelmetorAPI(VelmetorAPISettings settings, Mode mode)
		{
			this.settings = settings;
			debugReporter = new DebugReporter(this);
			OnCreated();
		}

		/// <summary>Hook for the other parts of the class, run at the end of the constructor.</summary>
		partial void OnCreated();

		/// <summary>The device the program runs on, as the device reports it.</summary>
		public static Platform Platform
		{
			get
			{
				if (!platformKnown)
				{
					platform = Native.GetPlatformType() == "SmartPhone" ? Platform.SmartPhone : Platform.PocketPC;
					platformKnown = true;
				}
				return platform;
			}
		}

		public VelmetorAPISettings Settings
		{
			get { return settings; }
		}

		public ProgramVersion ProgramVersion
		{
			get { return THIS_VERSION; }
		}

		public string AboutVelmetor
		{
			get
			{
				return "Velmetor\r\nVersion " + THIS_VERSION + "\r\n\r\n© 2010 Velmetor, Inc.\r\n\r\n"
					+ "Device: " + Native.GetPlatformType() + (settings.GPSPort == "" ? "" : ", GPS: " + settings.GPSPort) + "\r\n"
					+ (settings.User == "" ? "No account set up" : "Account: " + settings.User);
			}
		}

		/// <summary>Stops positioning and any sync. Returns false to keep the program running.</summary>
		public bool Close()
		{
			Stop();
			CancelSync();
			Native.PreventDeviceSleep = false;
			return true;
		}

		/// <summary>
		/// Runs the handler on the UI thread (the thread of the program's first open form): inline
		/// when already there or when no form is open; otherwise waits for it (wait) or queues it.
		/// </summary>
		internal void OnUIThread(Delegate handler, bool wait, params object[] args)
		{
			if (handler == null)
				return;
			Form ui = Application.OpenForms.Count > 0 ? Application.OpenForms[0] : null;
			if (ui == null || !ui.InvokeRequired)
				handler.DynamicInvoke(args);
			else if (wait)
				ui.Invoke(handler, args);
			else
				ui.BeginInvoke(handler, args);
		}
	}
}
