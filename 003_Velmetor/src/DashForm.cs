using System;
using System.Reflection;
using System.IO;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Threading;
using System.Globalization;
using InTheHand.Net.Sockets;
using InTheHand.Net.Bluetooth;
using InTheHand.Windows.Forms;

using Microsoft.WindowsCE.Forms;

using OpenNETCF;
using OpenNETCF.Diagnostics;
using OpenNETCF.Security.Authentication;
using OpenNETCF.IO.Serial;
using OpenNETCF.Win32;
using OpenNETCF.Win32.Notify;
using OpenNETCF.WindowsCE.Forms;

using PelnolorLib;
using Velmetor.PPC;

using Timer = System.Windows.Forms.Timer;

namespace Velmetor
{
	/// <summary>
	/// Summary description for DashForm.
	/// </summary>

	public class DashForm : Form, WakeUpAble, IVelmetor
	{
		private const int AUTOSTART_WAIT_TIME = 5000;

		private MainMenu mainMenu1;
		private PictureBox wifiLED;
		private PictureBox gpsLED;
		private PictureBox gsmLED;
		private Label gsmLabel;
		private Label label4;
		private Label label3;
		private Timer ledTimer;
		private Timer syncTimer;

		private VelmetorAPI velmetorAPI;
		private PelnolorLib.Helpers.ControlInvoker controlInvoker;

		private bool reduceFunctionality = true;	//Do we reduce functionality to keep consistancy with other Velmetor releases?
		private NotifyIcon notifyIcon = new NotifyIcon();
		private bool reallyClose = false;
		private AlarmWindow alarmWindow;
		private bool premiumVersion = false;
		private bool trialVersion = false;
		private Label numAPsLabel;

		private PPC.OptionsForm optionsForm;
		private MapForm mapForm;
		private bool startVersionCheckDone = false;
		internal IntPtr HWND;
		private PictureBox syncedPictureBox;
		private PictureBox failedPictureBox;
		private Label lastLocationLabel;
		private Label trackerStatusLabel;
		private PelnolorLib.UI.GlassProgressBar glassProgressBar1;
		private PelnolorLib.Helpers.AnimationControl animationControl1;
		private SearchForm searchForm;
		private Label statusBar;
		private Panel animationPanel;

		PelnolorLib.ActiveType prevActive = PelnolorLib.ActiveType.None;

		static readonly string appname = "Velmetor";

		bool startingUp = true;
		private bool splashActivityComplete = false;
		private int SplashTime;
		private MenuItem geoTagsMenuItem;
		System.Collections.ArrayList geoTagsRecentlyDisplayed = new System.Collections.ArrayList();
		// Autostart arg is true if velmetor.exe was started by 
		// boot up startup link, and not if user tapped on the 
		// standard velmetor shortcut
		readonly bool AUTOSTART_ARG;
		private double progress;
		private Timer updateTimer;
		private UpdateSearchWorker currUpdateSearchWorker;
		private string statusText = "Stopped";
		private NewVersionUpdateForm nvuf = null;
		private Bitmap splashBitmap;
		private bool warmingUp;
		private bool firstAppear = true;
		private Label label1;
		private URLButton statusButton;
		private MenuItem toolsMenu;
		private MenuItem mapMenuItem;
		private MenuItem syncMenuItem;
		private MenuItem menuItem2;
		private MenuItem optionsSPMenuItem;
		private MenuItem gpsMenuItem;
		private MenuItem accountMenuItem;
		private MenuItem dataMenuItem;
		private MenuItem powerMenuItem;
		private MenuItem updateMenuItem;
		private MenuItem scanningMenuItem;
		private MenuItem aboutMenuItem;
		private MenuItem workOfflineMenuItem;
		private MenuItem optionsPPCMenuItem;
		private MenuItem menuItem3;
		private MenuItem bluetoothGPSMenuItem;
		private MenuItem exitMenuItem;
		private MenuItem debugMenuItem;
		private MenuItem debugAlwaysMenuItem;
		private MenuItem cancelDebugMenuItem;
		private MenuItem menuItem1;
		private MenuItem menuItem4;
        private MenuItem appearVisibleMenuItem;
		private MenuItem startStopToggleMenuItem;
        
		[DllImport("coredll.dll")]
		internal static extern IntPtr LoadIcon(IntPtr hInst, string IconName);
		[DllImport("coredll.dll")]
		internal static extern IntPtr GetModuleHandle(string lpModuleName);

		public DashForm(bool autostart)
		{
			AUTOSTART_ARG = autostart;
			SplashTime = 2000;
			splashActivityComplete = false;
			warmingUp = true;

			progress = 0;

			// Only on SmartPhone, and only when the trust level is anything other than 2, is the
			// user offered the certificate download.
			if (VelmetorAPI.Platform == Platform.SmartPhone &&
				PelnolorLib.Helpers.Native.CeGetCurrentTrust() != 2)
			{
				DialogResult res = 
					MessageBox.Show(
					"Velmetor requires the Microsoft development certificates to be installed.\r\n\r\n"+
					"Would you like to download and install them now?",
					"Velmetor",
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Warning,
					MessageBoxDefaultButton.Button1);

				if (res == DialogResult.Yes)
				{
					Process p = new Process();
					p.StartInfo.FileName = "http://www.mapvendor.example/downloads/SdkCerts.cab";
					p.Start();
					// Exit and return skip Initialise, so no warmup or progress threads are
					// started for a process that is closing. Exit does not stop the Run that
					// follows, so the form lets itself close and closes as soon as it loads.
					Application.Exit();
					reallyClose = true;
					Load += delegate { Close(); };
					return;
				}
			}

			Initialise();
		}

		private PelnolorLib.ProgramVersion pver
		{
			get {return velmetorAPI.ProgramVersion;}
		}

		private void Initialise()
		{
			Text = "Velmetor";
			Size = new Size(240, 320);
			MainMenu m = new MainMenu();
			Menu = m;
			Refresh();
			// The threads below Invoke on this form at once: its window must exist (on Windows CE it does from the constructor).
			CreateHandle();

			Thread warmupThread = new Thread(new ThreadStart(Warmup));
			warmupThread.Start();

			Thread progressThread = new Thread(new ThreadStart(StartupProgress));
			progressThread.Start();

			notifyIcon.Click += new EventHandler(notifyIcon_Click);

			if (VelmetorAPI.Platform != Platform.SmartPhone)
			{
				setupNotifyIcon();
			}
		}

		private void createApi(object o, EventArgs args)
		{
			VelmetorAPISettings settings = new VelmetorAPISettings();
			settings.Load();

			// AttemptingMemoryRead still set at load means the previous run stopped during the
			// detailed signal read. The user chooses whether to try again, and the flag is cleared
			// and saved so the question is asked only once per crash.
			if (settings.AttemptingMemoryRead)
			{
				DialogResult res = MessageBox.Show(
					"Velmetor crashed last time because access to detailed signal data was denied. Would you like Velmetor to attempt to access this advanced information again? If not, Velmetor will still run using less detailed data about cell signals.",
					"Unable to access cell information", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);

				settings.AttemptMemoryRead = res == DialogResult.Yes;
				settings.AttemptingMemoryRead = false;
				settings.Save();
			}

			velmetorAPI = new VelmetorAPI(settings, Mode.NormalPhone);
		}

		private void Warmup()
		{
			try
			{
				GREEN_LED_IMAGE = Resources.GetImageUnscaled("greenled.png");
				ORANGE_LED_IMAGE = Resources.GetImageUnscaled("orangeled.png");
				ERROR_LED_IMAGE = Resources.GetImageUnscaled("redled.png");
				LED_IMAGE = Resources.GetImageUnscaled("ledoff.png");
				LIGHT_GREEN_LED_IMAGE = Resources.GetImageUnscaled("lightgreenled.png");

				// The API is created on the UI thread through Invoke. Its crash-recovery
				// MessageBox and anything it builds then belong to the form's thread, and the API
				// exists before the handlers below are attached.
				Invoke(new EventHandler(createApi));

				velmetorAPI.SyncStatusChanged += new SyncStatusChanged(velmetorAPI_SyncStatusChanged);
				velmetorAPI.ProgressBarValue += new ProgressBarValue(velmetorAPI_ProgressBarValue);
				velmetorAPI.SyncStarted += new SyncStarted(velmetorAPI_SyncStarted);
				velmetorAPI.SyncFinished += new SyncFinished(velmetorAPI_SyncFinished);
				velmetorAPI.TrackerNotification += new TrackerNotification(velmetorAPI_TrackerNotification);
				velmetorAPI.GeneralStatusChanged += new GeneralStatusChanged(velmetorAPI_GeneralStatusChanged);
				velmetorAPI.LocationUpdated += new LocationUpdated(velmetorAPI_LocationUpdated);
				velmetorAPI.BuddiesFound += new BuddiesFound(velmetorAPI_BuddiesFound);
				velmetorAPI.ConfigureGPS += new ConfigureGPS(velmetorAPI_ConfigureGPS);
				velmetorAPI.GPSStatusChanged += new GPSStatusChanged(velmetorAPI_GPSStatusChanged);
			}
			finally
			{
				// This is set in finally so the Progress loop on the other thread always ends and
				// PostWarmup still runs, even if loading images or creating the API throws.
				splashActivityComplete = true;
			}
		}

		void velmetorAPI_GPSStatusChanged(bool available)
		{
			//ToggleBluetoothGPSButtonState
			if (BluetoothRadio.IsSupported)
			{
				// On devices without Bluetooth support, false is always passed, which enables the
				// item.
				controlInvoker.Invoke(
					new PelnolorLib.Helpers.MethodCallInvoker(invokeToggleBluetoothGPSButton),
					new Object[] {available});
			}
			else
			{
				controlInvoker.Invoke(
					new PelnolorLib.Helpers.MethodCallInvoker(invokeToggleBluetoothGPSButton),
					new Object[] {false});
			}
		}

		private void bluetoothGPSMenuItem_Click(object sender, System.EventArgs e)
		{
			// The API is stopped while the GPS settings change and started again so the new port
			// or device is used.
			velmetorAPI.Stop();
			velmetorAPI_ConfigureGPS();
			velmetorAPI.Start();
		}

		private void invokeToggleBluetoothGPSButton(Object[] obj)
		{
			// The argument is inverted. The Bluetooth GPS item is enabled only when the reported
			// GPS availability is false.
			bool unavailable = !(bool)obj[0];
			if (unavailable)
			{
				if (bluetoothGPSMenuItem == null)
					bluetoothGPSMenuItem = new MenuItem();

				bluetoothGPSMenuItem.Enabled = true;
				bluetoothGPSMenuItem.Text = "Bluetooth GPS";
			}
			else
				bluetoothGPSMenuItem.Enabled = false;
		}

		private void velmetorAPI_SyncStarted()
		{
			if (this.InvokeRequired)
			{
				try
				{
					this.Invoke(new ControlInvokeDelegate(velmetorAPI_SyncStarted));
				}
				catch (ObjectDisposedException)
				{
				}
				return;
			}

			Settings.LastSync = System.DateTime.Now;

			glassProgressBar1.Visible = true;
			statusBar.Visible = false;
			animationPanel.Visible = true;
			failedPictureBox.Visible = false;
			syncedPictureBox.Visible = false;
			animationControl1.Visible = true;
			animationControl1.StartAnimation();
		}

		public void velmetorAPI_ConfigureGPS()
		{
			// A GPS intermediate driver that looks in use takes priority, and its port and baud
			// rate are copied. Bluetooth selection is offered only when it is not in use.
			if (PelnolorLib.Helpers.GPSIntermediateDriver.LooksInUse)
			{
				velmetorAPI.Settings.GPSPort = PelnolorLib.Helpers.GPSIntermediateDriver.ApplicationPort;
				velmetorAPI.Settings.BaudRate = PelnolorLib.Helpers.GPSIntermediateDriver.Baud.ToString();
				velmetorAPI.Settings.Save();
			}
			else if (BluetoothRadio.IsSupported)            // bluetooth device configuration
			{
				// The radio is switched from off to connectable so the selection dialog can
				// discover devices.
				if (BluetoothRadio.PrimaryRadio.Mode == RadioMode.PowerOff)
					BluetoothRadio.PrimaryRadio.Mode = RadioMode.Connectable;

				SelectBluetoothDeviceDialog ss = new SelectBluetoothDeviceDialog();

				DialogResult dr = ss.ShowDialog();
				if (dr == DialogResult.OK && ss.SelectedDevice != null)
				{
					velmetorAPI.Settings.BluetoothDeviceAddress = ss.SelectedDevice.DeviceAddress.ToInt64();
					velmetorAPI.Settings.BluetoothDeviceName = ss.SelectedDevice.DeviceName;
					velmetorAPI.Settings.GPSPort = "Bluetooth";
					velmetorAPI.Settings.Save();
				}
				else if (dr == DialogResult.Cancel)
				{
					DialogResult dr2 = MessageBox.Show("Do you want to start using Velmetor without a GPS from now on?", "GPS Finder", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
					if (dr2 == DialogResult.Yes)
					{
						velmetorAPI.Settings.GPSPort = "NO GPS";
						velmetorAPI.Settings.Save();
					}
				}
			}
		}

		private void StartupProgress()
		{
			Progress(new EventHandler(PostWarmup));
		}

		private void Progress(EventHandler atEndHandler)
		{
			int numStages = 40;
			// Each pass adds 1/40 + 0.01 = 0.035, so the bar is capped at 1 after about 29 passes.
			// The loop keeps redrawing until Warmup sets splashActivityComplete, however long that
			// takes.
			double stageFrac = 1.0 / numStages + 0.01;

			while (!splashActivityComplete)
			{
				progress += stageFrac;
				if (progress > 1)
					progress = 1;

				Invoke(new EventHandler(ProgressUpdate));
			}

			// The bar may have stopped below full if warmup ended early, so it is drawn once at 1
			// before the splash is left.
			if (progress < 1)
			{
				progress = 1;
				Invoke(new EventHandler(ProgressUpdate));
			}

			// This runs on the UI thread only after splash activity is complete and the bar has
			// been forced to full.
			Invoke(atEndHandler);
		}

		private void ProgressUpdate(object sender, EventArgs args)
		{
			this.Refresh();
		}

		private void mi_Click(object sender, System.EventArgs e)
		{
			velmetorAPI.altimeterPlugin.ShowSettingsDialog();
		}

		private void PostWarmup(object sender, EventArgs args)
		{
			// Controls are created only here, after warmup. Code that touches controls, such as
			// resize and the LED timer, must not run before this point.
			InitializeComponent();

			if (Width == 176 && VelmetorAPI.Platform == Platform.SmartPhone)
			{
				Velmetor.SP.Scaler.resizeQvgaToOldPhone(Controls);
			}

			// Briefly taking mouse capture makes GetCapture return this form's window handle. HWND
			// is later used with SetForegroundWindow.
			Capture = true;
			HWND = Win32Window.GetCapture();
			Capture = false;

			// The invoker is bound to the current thread, which is the UI thread because
			// PostWarmup is reached through Invoke. API callbacks use it to marshal work onto this
			// thread.
			controlInvoker = new PelnolorLib.Helpers.ControlInvoker(this, System.Threading.Thread.CurrentThread);

			if (!BluetoothRadio.IsSupported)
				toolsMenu.MenuItems.Remove(bluetoothGPSMenuItem);

			if (VelmetorAPI.Platform == Platform.PocketPC)
				toolsMenu.MenuItems.Remove(optionsSPMenuItem);

			if (velmetorAPI.altimeterPlugin != null)
			{
				MenuItem mi = new MenuItem();
				mi.Text = velmetorAPI.altimeterPlugin.GetName();
				mi.Enabled = true;
				mi.Click += new EventHandler(mi_Click);
				toolsMenu.MenuItems.Add(mi);
			}

			if (VelmetorAPI.Platform == Platform.SmartPhone)
			{
				PelnolorLib.Helpers.Tools.SetFontsSP(this);
				toolsMenu.MenuItems.Remove(optionsPPCMenuItem);
			}

			

			ResetLEDs();
			ledTimer.Enabled = true;
			syncTimer.Enabled = Settings.AutoSync;
			Settings.Debug = Settings.AlwaysDebug;

			if (WakeUpAutomatically)
			{
				if (alarmWindow == null)
					alarmWindow = new AlarmWindow(this);
				WakeUp(null, null);
			}
			else
				cancelWakeUp();

			PelnolorLib.Helpers.Native.PreventDeviceSleep = velmetorAPI.Settings.PreventDeviceSuspend;

			mapForm = new MapForm(this, velmetorAPI);
			if (VelmetorAPI.Platform == Platform.SmartPhone)
			{
				mapForm.Map.KeyDown += new KeyEventHandler(form_KeyDown);
				this.KeyDown += new KeyEventHandler(form_KeyDown);
				mapForm.Map.KeyUp += new KeyEventHandler(form_KeyUp);
				this.KeyUp += new KeyEventHandler(form_KeyUp);
				statusButton.KeyTip = "1.";
			}

			if (VelmetorAPI.Platform == Platform.PocketPC)
				optionsForm = new PPC.OptionsForm(velmetorAPI, mapForm.Map, this);
			
			searchForm = new PPC.SearchForm(this, mapForm);

			// Called explicitly because OnResize skips layout while warmingUp is still true.
			resize();

			//Power configuration
			if (velmetorAPI.Settings.WiFiPowerSaving)
			{
				PelnolorLib.Global.HTCSmartphoneWiFiAutoOffEnabled = false;
				if (PelnolorLib.Global.SupportsPPCWiFiAutoOff)
				{
					// The device's previous auto-off setting is remembered so exitMenuItem_Click
					// can put it back on the way out.
					ppcWiFiAutoOff = PelnolorLib.Global.PPCWiFiAutoOff;
					PelnolorLib.Global.PPCWiFiAutoOff = false;
				}
			}

            //set acive always
            velmetorAPI.Settings.LocationTrackingEnabled = true;

			if (velmetorAPI.Settings.LocationTrackingEnabled)
			{
				trackerStatusLabel.Text = "Tracker Status: Enabled";
			}
			else
			{
				trackerStatusLabel.Text = "Tracker Status: Disabled";
			}

			// A first run goes through the setup wizard, whose account step stands in for the
			// account setup below; the wizard's last screen may ask for a sync.
			if (RunWizard)
			{
				bool sync;
				Wizard.Wizard.Run(velmetorAPI, out sync);
				RunWizard = false;
				if (sync)
					syncButton_Click(this, EventArgs.Empty);
			}
			else if (velmetorAPI.Settings.User == "")
			{
				Wizard.AccountSetupForm asf = new Velmetor.Wizard.AccountSetupForm(velmetorAPI);
				asf.ShowDialog();
			}

			//Initialize visibility if dash starts first
			workOfflineMenuItem.Checked = velmetorAPI.WorkOffline;
			UpdateApearVisibleButton();

			doAutoStart();

			warmingUp = false;
			if (splashBitmap != null)
				splashBitmap.Dispose();

			// StartOnDash is false after leaving from the map form, so the next launch opens on
			// the map.
			if (!Settings.StartOnDash)
			{
				mapMenuItem_Click(this, EventArgs.Empty);
				mapForm.Focus();
			}
			else
			{
				Invalidate();
				Focus();
			}
            // With startup checks turned off, the done flag is set so no retry timer is created.
            if (!Settings.CheckForNewVersionAtStartup)
            {
                startVersionCheckDone = true;
                return;
            }               
			doStartCheck();

			if (!startVersionCheckDone)
			{
				updateTimer=new Timer();
				// If the first check could not run (not due yet, or no connection), it is retried
				// every 60000 ms (one minute) until doStartCheck marks it done.
				updateTimer.Interval=60000;
				updateTimer.Tick += new EventHandler(updateTimer_Tick);
				updateTimer.Enabled=true;
			}
		}

		private void form_KeyUp(object sender, KeyEventArgs e)
		{
			if (this.statusButton.Visible )
			{
                if (e.KeyCode == Keys.D1) //keypad menu/select
                {
                    this.statusButton.Pressed = false;
                    this.statusButton.URLButton_Click(sender, e);
                }
			}
		}

        
		private void form_KeyDown(object sender, KeyEventArgs e)
		{
            if (this.statusButton.Visible)
            {

                if (e.KeyCode == Keys.D1) //keypad menu/select
                {
                    this.statusButton.Pressed = true;
                }
            }

		}

		

		private void updateTimer_Tick(object sender, EventArgs e)
		{
            if (startVersionCheckDone)
            {
                updateTimer.Enabled = false;
                return;
            }            
			doStartCheck();
			if (startVersionCheckDone)
				updateTimer.Enabled=false;
		}

		private void doStartCheck()
		{
			if (!Settings.CheckForNewVersionAtStartup)
			{
				startVersionCheckDone = true;
				return;
			}
			
			// Do start check
			if (System.DateTime.Now >= Settings.NextVersionCheckDate && PelnolorLib.Helpers.Tools.InternetConnectionAlreadyAvailable())
			{
				// The flag is set before the check starts so the retry timer stops even if the
				// check later fails.
				startVersionCheckDone = true;
				DoUpdateCheck();
			}
		}

        private void doAutoStart()
        {
            Thread autoStartThread = new Thread(new ThreadStart(doAutoStartWork));
            autoStartThread.Start();
        }

        private void doAutoStartWork()
        {
            // start velmetor after to initialization, to ensure the map form gets created
            // and the mapplugins are already loaded when starting.
            Thread.Sleep(AUTOSTART_WAIT_TIME);
            autoStart();
        }

		public void resetUpdateCheck()
		{
			currUpdateSearchWorker = null;
			startingUp = false;
			startVersionCheckDone = true;
		}

		public void DoUpdateCheck()
		{
			if (currUpdateSearchWorker == null)
			{
				controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.invokeChangeStatus), new Object[] { "Checking for update" });

				currUpdateSearchWorker = new UpdateSearchWorker(this,
					DashForm.startDir + "\\Velmetor.exe");

				currUpdateSearchWorker.Cancelled += new EventHandler(currUpdateSearchWorker_Cancelled);
				currUpdateSearchWorker.Completed += new EventHandler(currUpdateSearchWorker_Completed);
				currUpdateSearchWorker.Failed += new ThreadExceptionEventHandler(currUpdateSearchWorker_Failed);

				currUpdateSearchWorker.Start();
			}
			else
			{
				MessageBox.Show("An update check is already in progress");
			}
		}

		private void currUpdateSearchWorker_Failed(object sender, ThreadExceptionEventArgs e)
		{
			// During the startup check, errors and "latest version" notices are not shown.
			// resetUpdateCheck clears startingUp, so checks after that report their results.
			if (!startingUp)
			{
				MessageBox.Show("Error checking for new version, is an Internet connection active? " + e.Exception.Message);
			}

			controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.invokeChangeStatus), new Object[] { "Update check failed" });
			resetUpdateCheck();
		}

		private void currUpdateSearchWorker_Completed(object sender, EventArgs e)
		{
			// Only one new-version prompt can be open. A completion while it is open is ignored.
			if (nvuf != null)	//We are already asking about a new version - maybe another time, guv.
				return;

			if (currUpdateSearchWorker.UpdateAvailable)
			{
				controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.invokeChangeStatus), new Object[] { "Update available" });

				nvuf = new NewVersionUpdateForm(currUpdateSearchWorker.Size);
				nvuf.Closed += new EventHandler(nvuf_Closed);
				nvuf.Show();
				nvuf.Focus();
			}
			else
			{
				if (!startingUp)
				{
					MessageBox.Show("You currently have the latest version of Velmetor installed.");
				}

				controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.invokeChangeStatus), new Object[] { "Running latest version" });
				resetUpdateCheck();
			}
		}

		private void nvuf_Closed(object sender, EventArgs e)
		{
			int res = nvuf.Result;

			nvuf.Dispose();
			nvuf = null;

			// A positive Result starts the downloader. launchUpdateProcess then sets reallyClose
			// and closes the app.
			if (res > 0)
			{
				launchUpdateProcess();
			}

			resetUpdateCheck();
		}

		private void currUpdateSearchWorker_Cancelled(object sender, EventArgs e)
		{
			controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.invokeChangeStatus), new Object[] { "Update check cancelled" });

			resetUpdateCheck();
		}

		private void launchUpdateProcess()
		{
			ProcessStartInfo psi = new ProcessStartInfo();
			psi.FileName = DashForm.startDir + "\\NavDownloader.exe";
			psi.UseShellExecute = true;

			Process p = new OpenNETCF.Diagnostics.Process();
			p.StartInfo = psi;
			p.Start();

			// reallyClose must be set before Close, otherwise OnClosing cancels the close.
			reallyClose = true;
			Close();
		}

		/// <summary>
		/// With a 240-pixel client width, the bar is 220 wide, 14 high and 10 above the bottom
		/// edge. At progress 0.5 the filled part is 110 wide. The bar's top y is returned so the
		/// version text can be drawn above it.
		/// </summary>
		private int PaintProgressBar(Graphics graphics)
		{
			int yBorder = 10;
			int xBorder = 10;
			Size clientSize = this.ClientSize;
			int width = clientSize.Width - (xBorder * 2);
			int barHeight = 14;
			int halfBarHeight = barHeight / 2;

			int x = xBorder;
			int y = this.ClientSize.Height - barHeight - yBorder;
			int doneWidth = (int)(progress * width);
			graphics.FillRectangle(Brushes.ProgressLight, x, y, doneWidth, halfBarHeight);
			graphics.FillRectangle(Brushes.ProgressDark, x, y + halfBarHeight, doneWidth, halfBarHeight);
			graphics.FillRectangle(Brushes.ProgressLightBackground, x + doneWidth, y, width - doneWidth, halfBarHeight);
			graphics.FillRectangle(Brushes.ProgressDarkBackground, x + doneWidth, y + halfBarHeight, width - doneWidth, halfBarHeight);
			graphics.DrawRectangle(Pens.ProgressBorder, x, y, width - 1, barHeight - 1);

			return y;
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			// During warmup the background is not painted, so the splash bitmap drawn in OnPaint
			// is not erased first.
			if (!warmingUp)
				base.OnPaintBackground(e);
		}

		/// <summary>
		/// Paint method
		/// </summary>
		/// <param name="args"></param>
		protected override void OnPaint(PaintEventArgs args)
		{
			base.OnPaint(args);

			// The splash is drawn only when the user launched the program, not on an automatic
			// start.
			if (!AUTOSTART_ARG && warmingUp)
			{
				if (splashBitmap == null)
				{
					splashBitmap = new Bitmap(this.ClientSize.Width, this.ClientSize.Height);
				}

				Graphics g = Graphics.FromImage(splashBitmap);

				g.Clear(Color.White);
				int progressY = PaintProgressBar(g);
				Image logo = Resources.GetImageUnscaled("logo.png");
				g.DrawImage(logo, (this.Width - logo.Width) / 2, 10);
				g.DrawString("Version " + VelmetorAPI.THIS_VERSION.ToString() + "\r\n© 2010 Velmetor, Inc.", Fonts.SansSerifRegular, Brushes.BlackText, 10, progressY - 40 + 3);

				g.Dispose();

				args.Graphics.DrawImage(splashBitmap, 0, 0);
			}
		}

		/// <summary>
		/// Resize event handler, adjusts location of buttons
		/// </summary>
		private void resize()
		{
			glassProgressBar1.Width = ClientSize.Width;
			glassProgressBar1.Location = new Point(0, ClientSize.Height - glassProgressBar1.Height);
			animationPanel.Location = new Point(ClientSize.Width - animationPanel.Width, glassProgressBar1.Location.Y - animationPanel.Height);
			statusBar.Location = new Point(0, ClientSize.Height - statusBar.Height);
			statusBar.Width = ClientSize.Width;
			statusButton.Location = new Point(statusBar.Width - statusButton.Width, statusBar.Location.Y);
		}

		private void velmetorAPI_AuthenticationChecked(AuthenticateResponse response)
		{
			velmetorAPI.ProcessAuthenticationGUIHelper(response);
		}

		private void velmetorAPI_LocationUpdated(PelnolorLib.Location loc)
		{
			if (loc.IsValid)
			{
				if (this.InvokeRequired)
				{
					this.Invoke(new LocationUpdated(velmetorAPI_LocationUpdated), new object[] { loc });
					return;
				}
				lastLocationLabel.Text = String.Format("{0:hh:mm:ss}", DateTime.Now);
			}
		}

		public VelmetorAPI VelmetorAPI
		{
			get {return velmetorAPI;}
		}

		public void WakeUp(object o, EventArgs e)
		{
			// Alarm.exe is scheduled to run 20 minutes from now, and only if it exists beside the
			// program.
			if (File.Exists(DashForm.startDir + "\\Alarm.exe"))
				Notify.RunAppAtTime(DashForm.startDir + "\\Alarm.exe", DateTime.Now.AddMinutes(20));
		}

		static void Main(string[] args)
		{
			Application.Run(new DashForm(args.Length > 0));
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DashForm));
            this.geoTagsMenuItem = new System.Windows.Forms.MenuItem();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.toolsMenu = new System.Windows.Forms.MenuItem();
            this.mapMenuItem = new System.Windows.Forms.MenuItem();
            this.appearVisibleMenuItem = new System.Windows.Forms.MenuItem();
            this.syncMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.optionsSPMenuItem = new System.Windows.Forms.MenuItem();
            this.gpsMenuItem = new System.Windows.Forms.MenuItem();
            this.accountMenuItem = new System.Windows.Forms.MenuItem();
            this.dataMenuItem = new System.Windows.Forms.MenuItem();
            this.powerMenuItem = new System.Windows.Forms.MenuItem();
            this.updateMenuItem = new System.Windows.Forms.MenuItem();
            this.scanningMenuItem = new System.Windows.Forms.MenuItem();
            this.aboutMenuItem = new System.Windows.Forms.MenuItem();
            this.workOfflineMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.optionsPPCMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.bluetoothGPSMenuItem = new System.Windows.Forms.MenuItem();
            this.startStopToggleMenuItem = new System.Windows.Forms.MenuItem();
            this.exitMenuItem = new System.Windows.Forms.MenuItem();
            this.debugMenuItem = new System.Windows.Forms.MenuItem();
            this.debugAlwaysMenuItem = new System.Windows.Forms.MenuItem();
            this.cancelDebugMenuItem = new System.Windows.Forms.MenuItem();
            this.syncedPictureBox = new System.Windows.Forms.PictureBox();
            this.failedPictureBox = new System.Windows.Forms.PictureBox();
            this.trackerStatusLabel = new System.Windows.Forms.Label();
            this.lastLocationLabel = new System.Windows.Forms.Label();
            this.numAPsLabel = new System.Windows.Forms.Label();
            this.wifiLED = new System.Windows.Forms.PictureBox();
            this.gpsLED = new System.Windows.Forms.PictureBox();
            this.gsmLED = new System.Windows.Forms.PictureBox();
            this.gsmLabel = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.ledTimer = new System.Windows.Forms.Timer();
            this.syncTimer = new System.Windows.Forms.Timer();
            this.statusBar = new System.Windows.Forms.Label();
            this.animationPanel = new System.Windows.Forms.Panel();
            this.animationControl1 = new PelnolorLib.Helpers.AnimationControl();
            this.label1 = new System.Windows.Forms.Label();
            this.statusButton = new URLButton();
            this.glassProgressBar1 = new PelnolorLib.UI.GlassProgressBar();
            this.animationPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // geoTagsMenuItem
            // 
            this.geoTagsMenuItem.Text = "";
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.menuItem1);
            this.mainMenu1.MenuItems.Add(this.toolsMenu);
            // 
            // menuItem1
            // 
            this.menuItem1.Enabled = false;
            this.menuItem1.Text = " ";
            // 
            // toolsMenu
            // 
            this.toolsMenu.MenuItems.Add(this.mapMenuItem);
            this.toolsMenu.MenuItems.Add(this.appearVisibleMenuItem);
            this.toolsMenu.MenuItems.Add(this.syncMenuItem);
            this.toolsMenu.MenuItems.Add(this.menuItem2);
            this.toolsMenu.MenuItems.Add(this.optionsSPMenuItem);
            this.toolsMenu.MenuItems.Add(this.optionsPPCMenuItem);
            this.toolsMenu.MenuItems.Add(this.menuItem3);
            this.toolsMenu.MenuItems.Add(this.bluetoothGPSMenuItem);
            this.toolsMenu.MenuItems.Add(this.startStopToggleMenuItem);
            this.toolsMenu.MenuItems.Add(this.exitMenuItem);
            this.toolsMenu.MenuItems.Add(this.debugMenuItem);
            this.toolsMenu.Text = "Menu";
            this.toolsMenu.Popup += new System.EventHandler(this.toolsMenu_Popup);
            // 
            // mapMenuItem
            // 
            this.mapMenuItem.Text = "Go To Map";
            this.mapMenuItem.Click += new System.EventHandler(this.mapMenuItem_Click);
            // 
            // appearVisibleMenuItem
            // 
            this.appearVisibleMenuItem.Text = "Appear Visible";
            this.appearVisibleMenuItem.Click += new System.EventHandler(this.appearVisibleMenuItem_Click);
            // 
            // syncMenuItem
            // 
            this.syncMenuItem.Text = "Sync";
            this.syncMenuItem.Click += new System.EventHandler(this.syncButton_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "-";
            // 
            // optionsSPMenuItem
            // 
            this.optionsSPMenuItem.MenuItems.Add(this.gpsMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.accountMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.dataMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.powerMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.updateMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.scanningMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.aboutMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.workOfflineMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.menuItem4);
            this.optionsSPMenuItem.Text = "Options";
            // 
            // gpsMenuItem
            // 
            this.gpsMenuItem.Text = "GPS...";
            this.gpsMenuItem.Click += new System.EventHandler(this.gpsMenuItem_Click);
            // 
            // accountMenuItem
            // 
            this.accountMenuItem.Text = "Account...";
            this.accountMenuItem.Click += new System.EventHandler(this.accountMenuItem_Click);
            // 
            // dataMenuItem
            // 
            this.dataMenuItem.Text = "Data...";
            this.dataMenuItem.Click += new System.EventHandler(this.dataMenuItem_Click);
            // 
            // powerMenuItem
            // 
            this.powerMenuItem.Text = "Power...";
            this.powerMenuItem.Click += new System.EventHandler(this.powerMenuItem_Click);
            // 
            // updateMenuItem
            // 
            this.updateMenuItem.Text = "Update...";
            this.updateMenuItem.Click += new System.EventHandler(this.updateMenuItem_Click);
            // 
            // scanningMenuItem
            // 
            this.scanningMenuItem.Text = "Scanning...";
            this.scanningMenuItem.Click += new System.EventHandler(this.scanningMenuItem_Click);
            // 
            // aboutMenuItem
            // 
            this.aboutMenuItem.Text = "About...";
            this.aboutMenuItem.Click += new System.EventHandler(this.aboutMenuItem_Click);
            // 
            // workOfflineMenuItem
            // 
            this.workOfflineMenuItem.Text = "Work Offline";
            this.workOfflineMenuItem.Click += new System.EventHandler(this.workOfflineMenuItem_Click);
            // 
            // menuItem4
            // 
            this.menuItem4.Text = "SMS Tracker";
            this.menuItem4.Click += new System.EventHandler(this.menuItem4_Click);
            // 
            // optionsPPCMenuItem
            // 
            this.optionsPPCMenuItem.Text = "Options...";
            this.optionsPPCMenuItem.Click += new System.EventHandler(this.optionsPPCMenuItem_Click);
            // 
            // menuItem3
            // 
            this.menuItem3.Text = "-";
            // 
            // bluetoothGPSMenuItem
            // 
            this.bluetoothGPSMenuItem.Text = "Bluetooth GPS";
            this.bluetoothGPSMenuItem.Click += new System.EventHandler(this.bluetoothGPSMenuItem_Click);
            // 
            // startStopToggleMenuItem
            // 
            this.startStopToggleMenuItem.Text = "Stop";
            this.startStopToggleMenuItem.Click += new System.EventHandler(this.startStopToggleMenuItem_Click);
            // 
            // exitMenuItem
            // 
            this.exitMenuItem.Text = "Exit";
            this.exitMenuItem.Click += new System.EventHandler(this.exitMenuItem_Click);
            // 
            // debugMenuItem
            // 
            this.debugMenuItem.MenuItems.Add(this.debugAlwaysMenuItem);
            this.debugMenuItem.MenuItems.Add(this.cancelDebugMenuItem);
            this.debugMenuItem.Text = "Debug";
            this.debugMenuItem.Click += new System.EventHandler(this.debugMenuItem_Popup);
            // 
            // debugAlwaysMenuItem
            // 
            this.debugAlwaysMenuItem.Text = "Debug Always On";
            this.debugAlwaysMenuItem.Click += new System.EventHandler(this.debugAlwaysMenuItem_Click);
            // 
            // cancelDebugMenuItem
            // 
            this.cancelDebugMenuItem.Text = "Cancel Debug";
            this.cancelDebugMenuItem.Click += new System.EventHandler(this.cancelDebugMenuItem_Click);
            // 
            // syncedPictureBox
            // 
            this.syncedPictureBox.Image = ((System.Drawing.Image)(resources.GetObject("syncedPictureBox.Image")));
            this.syncedPictureBox.Location = new System.Drawing.Point(0, 0);
            this.syncedPictureBox.Name = "syncedPictureBox";
            this.syncedPictureBox.Size = new System.Drawing.Size(32, 32);
            // 
            // failedPictureBox
            // 
            this.failedPictureBox.Image = ((System.Drawing.Image)(resources.GetObject("failedPictureBox.Image")));
            this.failedPictureBox.Location = new System.Drawing.Point(0, 0);
            this.failedPictureBox.Name = "failedPictureBox";
            this.failedPictureBox.Size = new System.Drawing.Size(32, 32);
            // 
            // trackerStatusLabel
            // 
            this.trackerStatusLabel.Location = new System.Drawing.Point(4, 86);
            this.trackerStatusLabel.Name = "trackerStatusLabel";
            this.trackerStatusLabel.Size = new System.Drawing.Size(233, 20);
            // 
            // lastLocationLabel
            // 
            this.lastLocationLabel.Location = new System.Drawing.Point(137, 63);
            this.lastLocationLabel.Name = "lastLocationLabel";
            this.lastLocationLabel.Size = new System.Drawing.Size(101, 20);
            this.lastLocationLabel.Text = "N/A";
            // 
            // numAPsLabel
            // 
            this.numAPsLabel.Location = new System.Drawing.Point(6, 109);
            this.numAPsLabel.Name = "numAPsLabel";
            this.numAPsLabel.Size = new System.Drawing.Size(233, 20);
            this.numAPsLabel.Text = "0 APs and 0 Cells Located";
            this.numAPsLabel.Visible = false;
            // 
            // wifiLED
            // 
            this.wifiLED.Location = new System.Drawing.Point(103, 3);
            this.wifiLED.Name = "wifiLED";
            this.wifiLED.Size = new System.Drawing.Size(32, 32);
            this.wifiLED.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.wifiLED.Click += new System.EventHandler(this.wifiLED_Click);
            // 
            // gpsLED
            // 
            this.gpsLED.Location = new System.Drawing.Point(196, 3);
            this.gpsLED.Name = "gpsLED";
            this.gpsLED.Size = new System.Drawing.Size(32, 32);
            this.gpsLED.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.gpsLED.Click += new System.EventHandler(this.gpsLED_Click);
            // 
            // gsmLED
            // 
            this.gsmLED.Location = new System.Drawing.Point(12, 3);
            this.gsmLED.Name = "gsmLED";
            this.gsmLED.Size = new System.Drawing.Size(32, 32);
            this.gsmLED.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.gsmLED.Click += new System.EventHandler(this.gsmLED_Click);
            // 
            // gsmLabel
            // 
            this.gsmLabel.Location = new System.Drawing.Point(7, 38);
            this.gsmLabel.Name = "gsmLabel";
            this.gsmLabel.Size = new System.Drawing.Size(59, 20);
            this.gsmLabel.Text = "Phone";
            this.gsmLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(192, 38);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(40, 20);
            this.label4.Text = "GPS";
            this.label4.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(100, 38);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(40, 20);
            this.label3.Text = "WiFi";
            this.label3.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // ledTimer
            // 
            this.ledTimer.Interval = 1000;
            this.ledTimer.Tick += new System.EventHandler(this.ledTimer_Tick);
            // 
            // syncTimer
            // 
            this.syncTimer.Interval = 60000;
            this.syncTimer.Tick += new System.EventHandler(this.syncTimer_Tick);
            // 
            // statusBar
            // 
            this.statusBar.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.statusBar.Font = new System.Drawing.Font("Tahoma", 7F, System.Drawing.FontStyle.Regular);
            this.statusBar.Location = new System.Drawing.Point(3, 228);
            this.statusBar.Name = "statusBar";
            this.statusBar.Size = new System.Drawing.Size(240, 22);
            this.statusBar.Text = "Status bar";
            // 
            // animationPanel
            // 
            this.animationPanel.Controls.Add(this.failedPictureBox);
            this.animationPanel.Controls.Add(this.animationControl1);
            this.animationPanel.Controls.Add(this.syncedPictureBox);
            this.animationPanel.Location = new System.Drawing.Point(204, 213);
            this.animationPanel.Name = "animationPanel";
            this.animationPanel.Size = new System.Drawing.Size(33, 32);
            this.animationPanel.Visible = false;
            // 
            // animationControl1
            // 
            this.animationControl1.DelayInterval = 300;
            this.animationControl1.FrameWidth = 32;
            this.animationControl1.Image = ((System.Drawing.Image)(resources.GetObject("animationControl1.Image")));
            this.animationControl1.Location = new System.Drawing.Point(0, 0);
            this.animationControl1.Name = "animationControl1";
            this.animationControl1.Size = new System.Drawing.Size(32, 32);
            this.animationControl1.TabIndex = 1;
            this.animationControl1.Text = "animationControl1";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(6, 63);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(125, 20);
            this.label1.Text = "Location Updated:";
            // 
            // statusButton
            // 
            this.statusButton.Font = new System.Drawing.Font("Tahoma", 7F, System.Drawing.FontStyle.Regular);
            this.statusButton.Location = new System.Drawing.Point(147, 232);
            this.statusButton.Name = "statusButton";
            this.statusButton.Size = new System.Drawing.Size(90, 22);
            this.statusButton.TabIndex = 0;
            this.statusButton.Text = "button1";
            this.statusButton.Visible = false;
            // 
            // glassProgressBar1
            // 
            this.glassProgressBar1.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.glassProgressBar1.Location = new System.Drawing.Point(0, 248);
            this.glassProgressBar1.Maximum = 100;
            this.glassProgressBar1.Name = "glassProgressBar1";
            this.glassProgressBar1.Size = new System.Drawing.Size(240, 20);
            this.glassProgressBar1.TabIndex = 3;
            this.glassProgressBar1.Visible = false;
            // 
            // DashForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 266);
            this.Controls.Add(this.statusButton);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.statusBar);
            this.Controls.Add(this.glassProgressBar1);
            this.Controls.Add(this.gpsLED);
            this.Controls.Add(this.wifiLED);
            this.Controls.Add(this.gsmLED);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.numAPsLabel);
            this.Controls.Add(this.lastLocationLabel);
            this.Controls.Add(this.trackerStatusLabel);
            this.Controls.Add(this.gsmLabel);
            this.Controls.Add(this.animationPanel);
            this.Menu = this.mainMenu1;
            this.Name = "DashForm";
            this.Text = "Velmetor";
            this.Load += new System.EventHandler(this.DashForm_Load);
            this.Activated += new System.EventHandler(this.Velmetor_Activated);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.DashForm_KeyPress);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DashForm_KeyUp);
            this.animationPanel.ResumeLayout(false);
            this.ResumeLayout(false);
		}
		#endregion

		#region Setup interface
		bool RunWizard
		{
			get
			{
				RegistryKey key = Registry.LocalMachine.CreateSubKey("Software\\" + appname);
				// CreateSubKey creates the key if it is missing. A missing value defaults to 1, so
				// the wizard flag reads true on a first run.
				int x = (int)key.GetValue("RunWizard", 1);
				key.Close();
				return x == 1 ? true : false;
			}
			set
			{
				RegistryKey key = Registry.LocalMachine.CreateSubKey("Software\\" + appname);
				key.SetValue("RunWizard", value ? 1 : 0);
				key.Close();
			}
		}

		public static bool WakeUpAutomatically
		{
			get
			{
				RegistryKey key = Registry.LocalMachine.CreateSubKey("Software\\" + appname);
				// A missing value defaults to 0, so automatic wake-up is off until it is set.
				int x = (int)key.GetValue("WakeUpAutomatically", 0);
				key.Close();
				return x == 1 ? true : false;
			}
			set
			{
				RegistryKey key = Registry.LocalMachine.CreateSubKey("Software\\" + appname);
				key.SetValue("WakeUpAutomatically", value ? 1 : 0);
				key.Close();
			}
		}

		public PPC.PowerMode PowerMode
		{
			get
			{
			
				VelmetorAPISettings settings = velmetorAPI.Settings;
				// Low is recognised without looking at ManageWiFiPowerForStartStop, which matches
				// the setter leaving that flag alone for Low. Any combination that is not Off,
				// High or Low reads back as Medium.
				if (!settings.PreventDeviceSuspend && !settings.WiFiPowerSaving && !settings.ManageWiFiPowerForStartStop && !WakeUpAutomatically)
					return PPC.PowerMode.Off;
				else if (settings.PreventDeviceSuspend && !settings.WiFiPowerSaving && settings.ManageWiFiPowerForStartStop && !WakeUpAutomatically)
					return PPC.PowerMode.High;
				else if (!settings.PreventDeviceSuspend && settings.WiFiPowerSaving && WakeUpAutomatically)
					return PPC.PowerMode.Low;
				else
					return PPC.PowerMode.Medium;
			}
			set
			{
				VelmetorAPISettings settings = velmetorAPI.Settings;
				switch (value)
				{
					case PPC.PowerMode.Off:
						settings.PreventDeviceSuspend = false;
						settings.WiFiPowerSaving = false;
						settings.ManageWiFiPowerForStartStop = false;
						WakeUpAutomatically = false;
						break;
					case PPC.PowerMode.High:
						settings.PreventDeviceSuspend = true;
						settings.WiFiPowerSaving = false;
						settings.ManageWiFiPowerForStartStop = true;
						WakeUpAutomatically = false;
						break;
					case PPC.PowerMode.Medium:
						settings.PreventDeviceSuspend = true;
						settings.WiFiPowerSaving = true;
						settings.ManageWiFiPowerForStartStop = true;
						WakeUpAutomatically = false;
						break;
					case PPC.PowerMode.Low:
						settings.PreventDeviceSuspend = false;
						settings.WiFiPowerSaving = true;
						WakeUpAutomatically = true;
						break;
				}
				settings.Save();
				// The device's Wi-Fi auto-off setting follows WiFiPowerSaving after every power
				// mode change.
				if (PelnolorLib.Global.SupportsPPCWiFiAutoOff)
					PelnolorLib.Global.PPCWiFiAutoOff = settings.WiFiPowerSaving;
			}
		}
		#endregion setup interface

		#region Settings
		public static bool PopUps
		{
			get
			{
				RegistryKey key;
				int dw;
				// Notification options are read from a different registry key depending on whether
				// the OS major version is below 5.
				if (Environment.OSVersion.Version.Major < 5)
				{
					key = OpenNETCF.Win32.Registry.CurrentUser.CreateSubKey("ControlPanel\\Notifications\\{8ddf46e7-56ed-4750-9e58-afc6ce486d03}");
					dw = (int)key.GetValue("Options", 0);
					key.Close();
					return dw == 0 ? false : true;
				}
				else
				{
					key = OpenNETCF.Win32.Registry.CurrentUser.CreateSubKey("ControlPanel\\Notifications\\{DDBD3B44-80B0-4b24-9DC4-839FEA6E559E}");
					dw = (int)key.GetValue("Options", 0);
					key.Close();
					return dw == 0 ? false : true;
				}
			}

			set
			{
				RegistryKey key;
				if (Environment.OSVersion.Version.Major < 5)
				{

					key = OpenNETCF.Win32.Registry.CurrentUser.CreateSubKey("ControlPanel\\Notifications\\{8ddf46e7-56ed-4750-9e58-afc6ce486d03}");
					key.SetValue("Options", value ? 8 : 0);
					key.Close();
				}
				else
				{
					key = OpenNETCF.Win32.Registry.CurrentUser.CreateSubKey("ControlPanel\\Notifications\\{DDBD3B44-80B0-4b24-9DC4-839FEA6E559E}");
					key.SetValue("Options", value ? 9 : 0);
					key.Close();
				}
			}
		}
		#endregion settings

		private void syncButton_Click(object sender, EventArgs e)
		{
			// The menu text doubles as the sync state. syncFinishedTimer_Tick puts "Sync" back 2 s
			// after a sync ends.
			if (syncMenuItem.Text == "Sync")
			{
				Settings.LastSync = System.DateTime.Now;

				velmetorAPI.BeginSync(PelnolorLib.BPlusWiFiDatabase.GetAccessPointLocationFileName());
				syncMenuItem.Text = "Cancel Sync";
				glassProgressBar1.Visible = true;
				statusBar.Visible = false;
				animationPanel.Visible = true;
				failedPictureBox.Visible = false;
				syncedPictureBox.Visible = false;
				animationControl1.Visible = true;
				animationControl1.StartAnimation();
			}
			else
			{
				velmetorAPI.CancelSync();
			}
		}

		private Image ChooseImage(PelnolorLib.ActiveType activeType)
		{
			ArrayList available = velmetorAPI.AvailableOnDevice;
			switch (activeType)
			{
			
				case PelnolorLib.ActiveType.GPS:
					// An LED already showing the error image keeps it rather than being turned
					// green or off.
					if (gpsLED.Image == ERROR_LED_IMAGE)
						return ERROR_LED_IMAGE;
					if (available.Contains(PelnolorLib.ActiveType.GPS))
						return GREEN_LED_IMAGE;
					else
						return LED_IMAGE;
				
				case PelnolorLib.ActiveType.WiFi:
					if (wifiLED.Image == ERROR_LED_IMAGE)
						return ERROR_LED_IMAGE;
					if (available.Contains(PelnolorLib.ActiveType.WiFi))
					{
						if (velmetorAPI.Settings.WiFiPowerSaving)
							return ORANGE_LED_IMAGE;
						else
							return GREEN_LED_IMAGE;
					}
					else
						return LED_IMAGE;
				
				case PelnolorLib.ActiveType.GSM:
				// Database activity flashes the phone LED, which goes back to the phone's image.
				case PelnolorLib.ActiveType.Database:
					if (gsmLED.Image == ERROR_LED_IMAGE)
						return ERROR_LED_IMAGE;
					if (available.Contains(PelnolorLib.ActiveType.GSM))
						return GREEN_LED_IMAGE;
					else
						return LED_IMAGE;
			}
			return null;			
		}

		private PictureBox GetPictureBox(PelnolorLib.ActiveType activeType)
		{
			switch (activeType)
			{
			
				case PelnolorLib.ActiveType.GPS:
					return gpsLED;
				
				case PelnolorLib.ActiveType.WiFi:
					return wifiLED;
				
				case PelnolorLib.ActiveType.GSM:
				// Database activity has no LED of its own and flashes the phone LED instead.
				case PelnolorLib.ActiveType.Database:
					return gsmLED;
			}
			return null;
		}

		private void ChangeLED(Object[] obj)
		{
			PictureBox p = (PictureBox)obj[0];
			Image image = (Image)obj[1];
			p.Image = image;
		}

		private delegate void ControlInvokeDelegate();
		private delegate void LabelInvokeDelegate(string txt);
		private delegate void ResetLED();

		private void ResetLEDs()
		{
			// Calls from other threads are marshalled to the UI thread. If the form is already
			// disposed, the update is dropped.
			if (InvokeRequired)
			{
				try
				{
					Invoke(new ResetLED(ResetLEDs));
				}
				catch (ObjectDisposedException)
				{
				}
				return;
			}

			ArrayList available = velmetorAPI.AvailableOnDevice;

			if (available.Contains(PelnolorLib.ActiveType.WiFiScanning))
				wifiLED.Image = ORANGE_LED_IMAGE;
			else if (available.Contains(PelnolorLib.ActiveType.WiFi))
				wifiLED.Image = GREEN_LED_IMAGE;
			else
				wifiLED.Image = LED_IMAGE;

			if (available.Contains(PelnolorLib.ActiveType.GSM))
				gsmLED.Image = GREEN_LED_IMAGE;
			else
				gsmLED.Image = LED_IMAGE;

			if (available.Contains(PelnolorLib.ActiveType.GPS))
				gpsLED.Image = GREEN_LED_IMAGE;
			else
				gpsLED.Image = LED_IMAGE;
		}

		private static Image GREEN_LED_IMAGE = null;
		private static Image LIGHT_GREEN_LED_IMAGE = null;
		private static Image ERROR_LED_IMAGE = null;
		private static Image LED_IMAGE = null;
		private static Image ORANGE_LED_IMAGE = null;
                

		private void ledTimer_Tick(object sender, EventArgs e)
		{
			ResetLEDs();

			PelnolorLib.ActiveType prev = prevActive;

			// When the active source changes, the LED of the previous source is restored from
			// ChooseImage and the flash phase starts again.
			if (velmetorAPI.CurrentActive != prev && prev != PelnolorLib.ActiveType.None)
			{
				PictureBox lastChangedLED = GetPictureBox(prev);
				lastChangedLED.Image = ChooseImage(prev);
				ledFlash = false;
			}

			statusBar.Text = statusText;

			if (velmetorAPI.CurrentActive != PelnolorLib.ActiveType.None)
			{
				PictureBox changedLED = GetPictureBox(velmetorAPI.CurrentActive);

				if (velmetorAPI.CurrentActive == PelnolorLib.ActiveType.Database)
					changedLED.Image = ledFlash ? ORANGE_LED_IMAGE : GREEN_LED_IMAGE;
				else
					changedLED.Image = ledFlash ? LIGHT_GREEN_LED_IMAGE : GREEN_LED_IMAGE;

				// The flash alternates on each tick (ledTimer interval 1000 ms): light and normal
				// green for a source, orange and green for the database.
				ledFlash = !ledFlash;
			}

			prevActive = velmetorAPI.CurrentActive;

			// The AP/cell count is shown once GPS has been active and stays visible from then on.
			if (velmetorAPI.CurrentActive == PelnolorLib.ActiveType.GPS)
				numAPsLabel.Visible = true;

			if (numAPsLabel.Visible)
			{
				// Counts are pluralised separately, e.g. 1 and 3 give "1 AP and 3 Cells located".
				numAPsLabel.Text = velmetorAPI.WiFiApsLocatedThisSession + " AP" + (velmetorAPI.WiFiApsLocatedThisSession == 1 ? "" : "s") + " and " + velmetorAPI.CellsLocatedThisSession + " Cell" + (velmetorAPI.CellsLocatedThisSession == 1 ? "" : "s") + " located";
			}
		}

		private void cancelWakeUp()
		{
			try
			{
				if (alarmWindow != null && File.Exists(DashForm.startDir + "\\Alarm.exe"))
				{
					// Passing DateTime.MinValue clears the scheduled launch of Alarm.exe. Any
					// failure here is ignored so exit and startup continue.
					Notify.RunAppAtTime(DashForm.startDir + "\\Alarm.exe", DateTime.MinValue);
				}
			}
			catch
			{
			}
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			// Closing is cancelled unless an exit path set reallyClose first. Any other close
			// request leaves the app running.
			e.Cancel = !reallyClose;
			base.OnClosing(e);
		}

		private void velmetorAPI_GeneralStatusChanged(string message, string buttoncaption, string buttonurl)
		{
			// After exit has begun, status updates are dropped so nothing is queued to a closing
			// form.
			if (reallyClose)
				return;

			statusText = message;

			controlInvoker.BeginInvoke(
				new PelnolorLib.Helpers.MethodCallInvoker(this.invokeChangeStatus),
				new Object[] { message, buttoncaption, buttonurl });
		}

		public void UpdateChangeStatus(string message)
		{
			controlInvoker.BeginInvoke(
				new PelnolorLib.Helpers.MethodCallInvoker(this.invokeChangeStatus),
				new Object[] { message });
		}
		private void invokeChangeStatus(Object[] obj)
		{
			string message = null, caption = null, url = null;

			message = (string)obj[0];
			// One element means a message only and hides the button. Three elements mean message,
			// caption and URL, and the caption shows the button.
			if (obj.Length > 1)
			{
				caption = (string)obj[1];
				url = (string)obj[2];
			}

			statusBar.Text = message;

			if (caption != null)
			{
				statusButton.Text = caption;
				statusButton.URL = url;
				statusButton.Visible = true;
			
				// The status bar is shortened so the button fits to its right.
				statusBar.Width = ClientSize.Width - statusButton.Width;
							}
			else
			{
				statusButton.Visible = false;
				statusBar.Width = ClientSize.Width;
			}

		}

		private void velmetorAPI_SyncStatusChanged(string message)
		{
			try
			{
				controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.updateProgressLabel),
					new Object[] { message });
			}
			catch (ObjectDisposedException)
			{

			}

		}
		private void updateProgressLabel(Object[] obj)
		{
			glassProgressBar1.Visible = true;
			animationPanel.Visible = true;
			glassProgressBar1.Text = (string)obj[0];
		}

		public void updateTrackerStatusLabel(string message)
		{
			try
			{
				if (this.InvokeRequired)
				{
					this.Invoke(new LabelInvokeDelegate(this.updateTrackerStatusLabel), new Object[] { message });
				}
				else
				{
					trackerStatusLabel.Text = "Tracker " + message;
				}
			}
			catch (ObjectDisposedException)
			{

			}

		}

		private void velmetorAPI_TrackerNotification(string message)
		{
			updateTrackerStatusLabel(message);
		}

		private void bubble_ResponseSubmitted(object sender, OpenNETCF.WindowsCE.Forms.ResponseSubmittedEventArgs respevent)
		{
			if (respevent.Response == "dismiss")
				return;
			if (respevent.Response == "switch")
			{
				BringToFront();
				return;
			}
			Process.Start(respevent.Response);
		}
		
		private void velmetorAPI_BuddiesFound(PelnolorLib.BusinessObjects.UserInfo[] uiArray)
		{
			// The user array itself is passed as the invoker's argument array, so
			// invokeBuddiesFound casts obj back to UserInfo[].
			this.controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.invokeBuddiesFound), uiArray);
		}

		private void invokeBuddiesFound(Object[] obj)
		{
			PelnolorLib.BusinessObjects.UserInfo[] uiArray = obj as PelnolorLib.BusinessObjects.UserInfo[];
			mapForm.ShowBuddyResults(uiArray);
		}

		private void updateProgressBar(Object[] obj)
		{
			int value = (int)obj[0];

			velmetorAPI_ProgressBarValue(value);
		}

		private void velmetorAPI_ProgressBarValue(int val)
		{
			try
			{
				if (this.InvokeRequired)
				{
					this.controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(this.updateProgressBar), new Object[] { val });
				}
				else
				{
					glassProgressBar1.Value = val;
				}
			}
			catch (ObjectDisposedException)
			{
			}
		}

		private Timer syncFinishedTimer = null;
		private void velmetorAPI_SyncFinished(bool success)
		{
			try
			{
				if (syncFinishedTimer == null)
				{
					syncFinishedTimer = new Timer();
					// The success or failure icon stays up for 2000 ms before the progress bar and
					// icons are hidden again.
					syncFinishedTimer.Interval = 2000;
					syncFinishedTimer.Tick += new EventHandler(syncFinishedTimer_Tick);
				}
				syncFinishedTimer.Enabled = true;

				animationControl1.StopAnimation();
				animationControl1.Visible = false;

				if (success)
				{
					syncedPictureBox.Visible = true;
				}
				else
				{
					failedPictureBox.Visible = true;
				}
			}
			catch (ObjectDisposedException)
			{
			}
		}

		private void syncFinishedTimer_Tick(object sender, EventArgs e)
		{
			glassProgressBar1.Value = 0;
			glassProgressBar1.Text = "";
			glassProgressBar1.Visible = false;
			statusBar.Visible = true;
			animationPanel.Visible = false;

			syncFinishedTimer.Enabled = false;
			syncMenuItem.Text = "Sync";
		}

		private void configMenuItem_Click(object sender, EventArgs e)
		{
			ConfigurationForm cf = new ConfigurationForm(this, velmetorAPI);
			cf.ShowDialog();
			Win32Window.SetForegroundWindow(HWND);
		}

		private void dataSyncConfigMenuItem_Click(object sender, EventArgs e)
		{
			DataSyncConfigForm dscf = new DataSyncConfigForm(this, velmetorAPI);

			dscf.ShowDialog();
			syncTimer.Enabled = Settings.AutoSync;
			Win32Window.SetForegroundWindow(HWND);
		}

		private void showMeButton_Click(object sender, EventArgs e)
		{
			if (!velmetorAPI.LastLocation.IsValid)
			{
				MessageBox.Show("Your location couldn't be identified");
				return;
			}

			string url = "http://www.mapvendor.example/redirect.aspx?application=map&lat=" + string.Format(USCultureInfo.NumberFormat, "{0}", velmetorAPI.LastLocation.Latitude) + "&lon=" + string.Format(USCultureInfo.NumberFormat, "{0}", velmetorAPI.LastLocation.Longitude);

			Process p = new OpenNETCF.Diagnostics.Process();
			p.StartInfo.FileName = url;
			p.Start();
		}

		/// <summary>
		/// The folder of the running module, used to find Velmetor.exe, Alarm.exe and
		/// NavDownloader.exe.
		/// </summary>
		public static readonly string startDir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
		/// <summary>
		/// The en-US number format keeps '.' as the decimal separator in the map URL whatever the
		/// device locale is.
		/// </summary>
		public static CultureInfo USCultureInfo = new CultureInfo("en-US");

		private void geoTagNotificationComboBox_SelectedIndexChanged(object sender, EventArgs e)
		{
		}

		private void geoTagSensitivityTrackBar_ValueChanged(object sender, EventArgs e)
		{
		}
		private void intervalTextBox_TextChanged(object sender, EventArgs e)
		{
		}

		private void geoTagListView_ItemActivate(object sender, EventArgs e)
		{
		}

		private void cancelButton_Click(object sender, EventArgs e)
		{
		}
		
		/// <summary>
		/// starts velmetor - worker method 
		/// can be called by velmetor_activated when autoStart is wanted
		/// </summary>
        private void autoStart()
        {
            // set mouse cursor only if there was a user interaction with the menu (AUTOSTART_ARG false)
            if (! AUTOSTART_ARG)
            {
                Cursor.Current = Cursors.WaitCursor;
            }
            try
            {
                ResetLEDs();

                if (velmetorAPI.Start())
                {
                    if (WakeUpAutomatically)
                    {
                        if (alarmWindow == null)
                            alarmWindow = new AlarmWindow(this);
                        WakeUp(null, null);
                    }
                }
            }
            catch (VelmetorAPIException e)
            {
                MessageBox.Show(e.Message);
            }

            if (! AUTOSTART_ARG)
            {
                Cursor.Current = Cursors.Default;
            }
        }

		private void toolsMenu_Popup(object sender, EventArgs e)
		{
			if (VelmetorAPI.Platform == Platform.PocketPC)
			{
				if (toolsMenu.MenuItems.Contains(scanningMenuItem))
					toolsMenu.MenuItems.Remove(scanningMenuItem);
			}

			if (!Settings.Debug)
			{
				if (toolsMenu.MenuItems.Contains(debugMenuItem))
					toolsMenu.MenuItems.Remove(debugMenuItem);
			}
			else
			{
				if (!toolsMenu.MenuItems.Contains(debugMenuItem))
					toolsMenu.MenuItems.Add(debugMenuItem);
			}
		}

		private void wifiLED_Click(object sender, EventArgs e)
		{
		}

		private void gsmLED_Click(object sender, EventArgs e)
		{
		}

		private void gpsLED_Click(object sender, EventArgs e)
		{
		}

		public void optionsMenuItem_Click(object sender, EventArgs e)
		{
			//Choose which form to show
			Form form;
			// The sender decides which window becomes foreground: this form for its own menu item,
			// the map form otherwise.
			if (sender == optionsSPMenuItem)	// from full uifragment
				form = this;
			else		// from map window menu
				form = mapForm;

			//set focus parent for anything we create
			
			IntPtr hwnd =
				(form == this) ? HWND : mapForm.HWND;

			

			Win32Window.SetForegroundWindow(hwnd);

		

			if (form != this)
			{
				mapForm.Map.Focus();
			}
		}
		
		public void exitMenuItem_Click(object sender, EventArgs e)
		{
            notifyIcon.Remove();
			// Exit chosen from this form's menu means the next start opens on the dash. Exit from
			// any other sender means it opens on the map.
			if (sender == exitMenuItem)
				Settings.StartOnDash = true;
			else 
				Settings.StartOnDash = false;
			
			reallyClose = true;
			ledTimer.Enabled = false;
			// The form closes only if the API agrees to close. reallyClose and the stopped LED
			// timer are already set either way.
			if (velmetorAPI.Close())
			{
				cancelWakeUp();
				if (mapForm != null)
					mapForm.ReallyClose();
				if (PelnolorLib.Global.SupportsPPCWiFiAutoOff)
					PelnolorLib.Global.PPCWiFiAutoOff = ppcWiFiAutoOff;
				Close();
			}
		}

		private void mapMenuItem_Click(object sender, EventArgs e)
		{
			mapForm.Show();
			// Adding the status bar and button to the map form moves them there.
			// Velmetor_Activated moves them back to this form.
			mapForm.Controls.Add(statusBar);
			mapForm.Controls.Add(statusButton);
			statusBar.BringToFront();
			statusButton.BringToFront();
            mapForm.UpdateApearVisibleButton();
		}

		internal void Velmetor_Activated(object sender, EventArgs e)
		{
			// Activating the dash always hides the map form. On the first appearance after an
			// automatic start, both windows are hidden.
			if (mapForm != null)
				mapForm.Visible = false;
			if (PelnolorLib.Helpers.Tools.FirstAppear)
			{
				PelnolorLib.Helpers.Tools.FirstAppear = false;
				if (AUTOSTART_ARG)
				{
					// Stops the dash from being displayed
					PelnolorLib.Helpers.Tools.HideWindow(HWND);
					if (mapForm != null)
						PelnolorLib.Helpers.Tools.HideWindow(mapForm.HWND);
				}
			}

			Controls.Add(statusBar);
			Controls.Add(statusButton);
			statusBar.BringToFront();
			statusButton.BringToFront();
		}

		public void searchMenuItem_Click(object sender, EventArgs e)
		{
			Form owner = mapForm;
			searchForm.Owner = owner;
			searchForm.ShowDialog();
			if (owner != this)
			{
				mapForm.Map.Focus();
			}
		}

		public void trackerMenuItem_Click(object sender, EventArgs e)
		{
			Form owner = mapForm;
			BuddiesForm buddiesForm = new BuddiesForm(mapForm, velmetorAPI);
			buddiesForm.Owner = owner;
			buddiesForm.UpdateList();
			buddiesForm.ShowDialog();
			IntPtr hwnd =
				(owner == this) ? HWND : mapForm.HWND;
			Win32Window.SetForegroundWindow(hwnd);
			if (owner != this)
				mapForm.Map.Focus();
		}

		Size lastClientSize;
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			// Layout runs only when the client size actually changes, and never before the
			// controls exist.
			if (lastClientSize != ClientSize)
			{
				lastClientSize = ClientSize;
				if (!warmingUp)
				{
					resize();
				}
			}
		}

		private void gpsMenuItem_Click(object sender, EventArgs e)
		{
			SP.PortForm pf = new Velmetor.SP.PortForm(velmetorAPI);
			pf.ShowDialog();
		}

		private void accountMenuItem_Click(object sender, EventArgs e)
		{
			SP.AccountForm af = new Velmetor.SP.AccountForm(velmetorAPI);
			af.ShowDialog();
		}

		private void dataMenuItem_Click(object sender, EventArgs e)
		{
			SP.DataAccessForm daf = new Velmetor.SP.DataAccessForm(velmetorAPI);
			daf.ShowDialog();
			syncTimer.Enabled = Settings.AutoSync;
		}

		private void powerMenuItem_Click(object sender, EventArgs e)
		{
			SP.PowerForm pf = new Velmetor.SP.PowerForm(velmetorAPI);
			pf.ShowDialog();
		}

		private void aboutMenuItem_Click(object sender, EventArgs e)
		{
			SP.AboutForm af = new Velmetor.SP.AboutForm(velmetorAPI);
			af.ShowDialog();
		}

		public void optionsPPCMenuItem_Click(object sender, EventArgs e)
		{
			//Choose which form to show
			Form form;
			if (sender == optionsPPCMenuItem)
				form = this;
			else
				form = mapForm;

			//Init dialog
			optionsForm.Owner = form;
			optionsForm.PowerMode = PowerMode;

			//Show as dialog
			optionsForm.ShowDialog();

			//Set power mode
			PowerMode = optionsForm.PowerMode;
		}

		private void mapOptionsMenuItem_Click(object sender, EventArgs e)
		{

		}

		private void workOfflineMenuItem_Click(object sender, EventArgs e)
		{
			workOfflineMenuItem.Checked = !workOfflineMenuItem.Checked;
			velmetorAPI.WorkOffline = workOfflineMenuItem.Checked;
		}

		private void updateMenuItem_Click(object sender, EventArgs e)
		{
			phoneUpdateForm = new Velmetor.SP.UpdateForm(velmetorAPI, this);
			phoneUpdateForm.ShowDialog();
		}

		private void scanningMenuItem_Click(object sender, EventArgs e)
		{
			SP.ScanningOptionsFormSP sofsp = new Velmetor.SP.ScanningOptionsFormSP(velmetorAPI);
			sofsp.ShowDialog();
		}

		public SP.UpdateForm phoneUpdateForm = null;

		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);

			if (currUpdateSearchWorker != null)
			{
				currUpdateSearchWorker.Cancel();
			}
		}

		bool ppcWiFiAutoOff = false;
		bool ledFlash = false;

		private void syncTimer_Tick(object sender, EventArgs e)
		{
			DateTime today = System.DateTime.Now;

			// Only the day of year is compared, so the same day number in a different year counts
			// as already synced.
			if (today.DayOfYear != Settings.LastSync.DayOfYear)
			{
				if (PelnolorLib.Helpers.Tools.InternetConnectionAlreadyAvailable())
				{
					if (velmetorAPI.IsSyncNeeded())
					{
						if (syncMenuItem.Text == "Sync")
						{
							syncButton_Click(this, EventArgs.Empty);
						}
					}
					else
						Settings.LastSync = System.DateTime.Now;
				}
			}
		}

		private void DashForm_KeyPress(object sender, KeyPressEventArgs e)
		{
		}

		protected override void OnActivated(EventArgs e)
		{
			base.OnActivated(e);
		}


		/// <summary>
		/// The sequence begins with the key value 13. Each later key must match the next entry, and
		/// any mismatch resets the counter to -1.
		/// </summary>
		int[] debugSequence = { 37, 37, 37, 38, 40, 37, 39 };
		int debugSequenceCounter = -1;
		long debugStart = 0;
		private void DashForm_KeyUp(object sender, KeyEventArgs e)
		{
			// Once debug is on, key matching stops until Cancel Debug clears it.
			if (Settings.Debug)
				return;

			// Softkey presses are ignored so they neither advance nor break a sequence in
			// progress.
			if (e.KeyValue == 132 || e.KeyValue == 134) // Softkeys
				return;

			if (e.KeyValue == 13)	// start sequence
			{
				debugSequenceCounter = 0;
				debugStart = Environment.TickCount;
			}
			else if (debugSequenceCounter >= 0)
			{
				if (e.KeyValue == debugSequence[debugSequenceCounter])
					debugSequenceCounter++;
				else
					debugSequenceCounter = -1;

				if (debugSequenceCounter >= debugSequence.Length)	// End sequence
				{
					debugSequenceCounter = -1;	// Stop matching

					// The full sequence must be finished within 15000 ms of its start key,
					// otherwise nothing is enabled.
					if (Environment.TickCount - debugStart > 15000)
						return;

					MessageBox.Show("Debug mode has been activated", "Debug Mode");
					Settings.Debug = true;
				}
			}
		}

		private void debugMenuItem_Popup(object sender, EventArgs e)
		{
			debugAlwaysMenuItem.Checked = Settings.AlwaysDebug;
		}

		private void debugAlwaysMenuItem_Click(object sender, EventArgs e)
		{
			debugAlwaysMenuItem.Checked = !debugAlwaysMenuItem.Checked;
			Settings.AlwaysDebug = debugAlwaysMenuItem.Checked;
		}

		private void cancelDebugMenuItem_Click(object sender, System.EventArgs e)
		{
			Settings.Debug = false;
		}

		private void homePlugMenuItem_Click(object sender, EventArgs e)
		{
			PelnolorLib.Helpers.Tools.SetupHomePlug();
		}

		private void removePlugMenuItem_Click(object sender, EventArgs e)
		{
			PelnolorLib.Helpers.Tools.RemoveHomePlug();
		}

		private void setupNotifyIcon()
		{
			IntPtr moduleHandle = GetModuleHandle(null);
			string iconResourceName = "#32512";
			IntPtr hIcon = LoadIcon(moduleHandle, iconResourceName);
			notifyIcon.Add(hIcon);
		}

		private void notifyIcon_Click(object sender, System.EventArgs e)
		{
			if (Visible)
				Win32Window.SetForegroundWindow(HWND);
			else if (mapForm.Visible)
				Win32Window.SetForegroundWindow(mapForm.HWND);
		}

		private void DashForm_Load(object sender, EventArgs e)
		{

		}

		private void hideMenuItem_Click(object sender, EventArgs e)
		{
			Velmetor_Activated(sender, e);
		}

		private void chooseBT()
		{
				SelectBluetoothDeviceDialog sdd = new SelectBluetoothDeviceDialog();
				DialogResult res = sdd.ShowDialog();
				if (res == DialogResult.OK && sdd.SelectedDevice != null)
				{
					velmetorAPI.Settings.BluetoothDeviceAddress = sdd.SelectedDevice.DeviceAddress.ToInt64();
					velmetorAPI.Settings.BluetoothDeviceName = sdd.SelectedDevice.DeviceName;
					velmetorAPI.Settings.Save();
				}
		}

		private void menuItem4_Click(object sender, EventArgs e)
		{
			SP.SmsTrackerForm smstracker = new Velmetor.SP.SmsTrackerForm(velmetorAPI);
			smstracker.ShowDialog();
		}

		
		//dash options on/off for sending location
		private void appearVisibleMenuItem_Click(object sender, EventArgs e)
		{
			velmetorAPI.Settings.LocationTrackingEnabled = !velmetorAPI.Settings.LocationTrackingEnabled;
			velmetorAPI.Settings.Save();
			appearVisibleMenuItem.Checked = velmetorAPI.Settings.LocationTrackingEnabled;
			string status = velmetorAPI.Settings.LocationTrackingEnabled ? "Status: Enabled" : "Status: Disabled";
			updateTrackerStatusLabel(status);
		}

        public void UpdateApearVisibleButton() 
        {
            appearVisibleMenuItem.Checked = velmetorAPI.Settings.LocationTrackingEnabled;
        }

        private void startStopToggleMenuItem_Click(object sender, EventArgs e)
        {
            // The menu text always names the action that the next click will perform.
            if (velmetorAPI.Started)
            {
                velmetorAPI.Stop();
                startStopToggleMenuItem.Text = "Start";
            }
            else
            {
                velmetorAPI.Start();
                startStopToggleMenuItem.Text = "Stop";
            }
           
        }

        #region IWakeUpAble Members

        /// <summary>
        /// Explicit interface members forward to the form's own Invoke, Show and Visible.
        /// </summary>
        object WakeUpAble.Invoke(System.Delegate method)
        {
            return Invoke(method);
        }

        #endregion

        #region IVelmetor Members


        void IVelmetor.Show()
        {
            Show();
        }

        bool IVelmetor.Visible
        {
            get
            {
                return Visible;
            }
            set
            {
               Visible = value;
            }
        }

        #endregion
    }
}
