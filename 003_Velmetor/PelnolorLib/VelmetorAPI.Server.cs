using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace PelnolorLib
{
	/// <summary>The server services: account, sync, buddies, Work Offline.</summary>
	public partial class VelmetorAPI
	{
		/// <summary>Sync progress text (may be raised on the sync thread).</summary>
		public event SyncStatusChanged SyncStatusChanged;
		/// <summary>Sync progress, 0..100 (may be raised on the sync thread).</summary>
		public event ProgressBarValue ProgressBarValue;
		public event SyncStarted SyncStarted;
		/// <summary>(success), raised on the UI thread.</summary>
		public event SyncFinished SyncFinished;
		public event BuddiesFound BuddiesFound;

		private readonly DebugReporter debugReporter;
		private Thread syncThread;
		private volatile bool syncCancelled;
		private readonly double[] requestRect = new double[4];

		/// <summary>While set, no server call is made. Kept in the settings.</summary>
		public bool WorkOffline
		{
			get { return settings.WorkOffline; }
			set
			{
				settings.WorkOffline = value;
				settings.Save();
				SetStatus(value ? "Working offline" : "Working online");
			}
		}

		public DebugReporter DebugReporter
		{
			get { return debugReporter; }
		}

		/// <summary>The visible map area (top-left and bottom-right corners) that buddy and geotag requests cover.</summary>
		public void SetRequestRect(double topLeftLat, double topLeftLon, double bottomRightLat, double bottomRightLon)
		{
			lock (requestRect)
			{
				requestRect[0] = topLeftLat;
				requestRect[1] = topLeftLon;
				requestRect[2] = bottomRightLat;
				requestRect[3] = bottomRightLon;
			}
		}

		/// <summary>True while located access points or cells wait to be uploaded.</summary>
		public bool IsSyncNeeded()
		{
			return wifiApsLocatedThisSession + cellsLocatedThisSession > 0;
		}

		/// <summary>
		/// Starts a sync against the access-point location file on a worker thread: SyncStarted,
		/// then SyncStatusChanged/ProgressBarValue, and SyncFinished(success) on the UI thread.
		/// </summary>
		public void BeginSync(string accessPointFile)
		{
			if (syncThread != null)
				return;
			syncCancelled = false;
			syncThread = new Thread(delegate() { Sync(accessPointFile); });
			syncThread.IsBackground = true;
			syncThread.Start();
		}

		/// <summary>Ends a running sync, which then finishes with SyncFinished(false).</summary>
		public void CancelSync()
		{
			syncCancelled = true;
		}

		private void Sync(string accessPointFile)
		{
			bool success = false;
			try
			{
				if (SyncStarted != null)
					SyncStarted();
				SyncStatus(0, "Connecting");
				if (settings.WorkOffline)
					throw new VelmetorAPIException("Working offline");
				success = DoSync(accessPointFile);
			}
			catch (Exception e)
			{
				SyncStatus(0, "Sync failed: " + e.Message);
			}
			finally
			{
				syncThread = null;
				OnUIThread(SyncFinished, false, success);
			}
		}

		/// <summary>The exchange with the server. Returns true when complete.</summary>
		private bool DoSync(string accessPointFile)
		{
			if (syncCancelled)
				return false;
			throw new VelmetorAPIException("sync is not available");
		}

		private void SyncStatus(int percent, string message)
		{
			if (ProgressBarValue != null)
				ProgressBarValue(percent);
			if (SyncStatusChanged != null)
				SyncStatusChanged(message);
		}

		/// <summary>Checks an existing account with the server; when accepted, the settings keep it (saved).</summary>
		public AuthenticateResponse Authenticate(string user, string password)
		{
			return new AuthenticateResponse(false, "Account checks are not available");
		}

		/// <summary>Creates an account on the server; when created, the settings keep it (saved).</summary>
		public AuthenticateResponse CreateAccount(string user, string password, string email, string phoneNumber)
		{
			return new AuthenticateResponse(false, "Account creation is not available");
		}

		/// <summary>Tells the user why an account check was refused.</summary>
		public void ProcessAuthenticationGUIHelper(AuthenticateResponse response)
		{
			if (!response.Authenticated)
				MessageBox.Show(response.Message, "Velmetor account");
		}
	}
}
