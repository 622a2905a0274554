using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using PelnolorLib.BusinessObjects;

namespace PelnolorLib
{
	/// <summary>
	/// The server services: account, sync, position, buddies, Work Offline. Each exchange is a POST
	/// to Settings.ServerUrl + a service name, its fields in the query string and any lines in the
	/// body (tab-separated text, invariant culture); the server answers in the same plain text, or
	/// with an error status whose body says why.
	/// </summary>
	public partial class VelmetorAPI
	{
		/// <summary>Sync progress text (may be raised on the sync thread).</summary>
		public event SyncStatusChanged SyncStatusChanged;
		/// <summary>Sync progress, 0..100 (may be raised on the sync thread).</summary>
		public event ProgressBarValue ProgressBarValue;
		public event SyncStarted SyncStarted;
		/// <summary>(success), raised on the UI thread.</summary>
		public event SyncFinished SyncFinished;
		/// <summary>The visible users inside the request rectangle (raised on the polling thread).</summary>
		public event BuddiesFound BuddiesFound;

		private readonly DebugReporter debugReporter;
		private Thread syncThread;
		private volatile bool syncCancelled;
		private volatile HttpWebRequest syncRequest;
		private readonly double[] requestRect = new double[4];
		private Thread buddyThread;
		private readonly AutoResetEvent buddyWake = new AutoResetEvent(false);
		/// <summary>The server shows this user as visible (a position was sent since the last hide).</summary>
		private bool visibleOnServer;
		/// <summary>When the last position and the last SMS text went out (UTC).</summary>
		private DateTime positionSentAt = DateTime.MinValue, smsSentAt = DateTime.MinValue;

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

		/// <summary>
		/// The visible map area (top-left and bottom-right corners) that buddy and geotag requests
		/// cover. The first call starts the buddy polling; each call asks again at once.
		/// </summary>
		public void SetRequestRect(double topLeftLat, double topLeftLon, double bottomRightLat, double bottomRightLon)
		{
			lock (requestRect)
			{
				requestRect[0] = topLeftLat;
				requestRect[1] = topLeftLon;
				requestRect[2] = bottomRightLat;
				requestRect[3] = bottomRightLon;
				if (buddyThread == null)
				{
					buddyThread = new Thread(new ThreadStart(BuddyLoop));
					buddyThread.IsBackground = true;
					buddyThread.Start();
				}
			}
			buddyWake.Set();
		}

		/// <summary>True while located access points or cells wait to be uploaded.</summary>
		public bool IsSyncNeeded()
		{
			string located = BPlusWiFiDatabase.GetLocatedFileName();
			return File.Exists(located) && new FileInfo(located).Length > 0;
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
			HttpWebRequest request = syncRequest;
			if (request != null)
				request.Abort();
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
				if (!success)
					SyncStatus(0, "Sync cancelled");
			}
			catch (Exception e)
			{
				SyncStatus(0, syncCancelled ? "Sync cancelled" : "Sync failed: " + e.Message);
			}
			finally
			{
				syncThread = null;
				OnUIThread(SyncFinished, false, success);
			}
		}

		/// <summary>
		/// The exchange with the server: uploads what was located since the last sync, which then
		/// leaves the located file (positioning may have appended more meanwhile), and replaces the
		/// access-point file with the server's locations. Returns true when complete, false when
		/// cancelled.
		/// </summary>
		private bool DoSync(string accessPointFile)
		{
			string located = BPlusWiFiDatabase.GetLocatedFileName();
			string upload;
			lock (typeof(BPlusWiFiDatabase))
				upload = File.Exists(located) ? File.ReadAllText(located) : "";
			if (syncCancelled)
				return false;
			SyncStatus(10, "Uploading " + Lines(upload) + " located");
			Post("aps/upload", upload, true);
			lock (typeof(BPlusWiFiDatabase))
				if (File.Exists(located))
					File.WriteAllText(located, File.ReadAllText(located).Substring(upload.Length));
			if (syncCancelled)
				return false;
			SyncStatus(50, "Downloading locations");
			string locations = Post("aps/download", null, true);
			if (syncCancelled)
				return false;
			SyncStatus(90, "Saving locations");
			File.WriteAllText(accessPointFile + ".new", locations);
			if (File.Exists(accessPointFile))
				File.Delete(accessPointFile);
			File.Move(accessPointFile + ".new", accessPointFile);
			SyncStatus(100, "Sync complete: " + Lines(locations) + " locations");
			return true;
		}

		private static int Lines(string text)
		{
			return text.Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries).Length;
		}

		private void SyncStatus(int percent, string message)
		{
			if (ProgressBarValue != null)
				ProgressBarValue(percent);
			if (SyncStatusChanged != null)
				SyncStatusChanged(message);
		}

		/// <summary>
		/// One exchange with the server, as the settings' user: fields (name, value, ...) in the
		/// query string, body as the request's text. Throws VelmetorAPIException when working
		/// offline (no call is made) and with the server's reason when it refuses.
		/// </summary>
		internal string Post(string service, string body, bool isSync, params string[] fields)
		{
			if (settings.WorkOffline)
				throw new VelmetorAPIException("Working offline");
			StringBuilder url = new StringBuilder(settings.ServerUrl + service + "?user=" + Uri.EscapeDataString(settings.User)
				+ "&password=" + Uri.EscapeDataString(settings.Password));
			for (int i = 0; i < fields.Length; i += 2)
				url.Append("&" + fields[i] + "=" + Uri.EscapeDataString(fields[i + 1] ?? ""));
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url.ToString());
			request.Method = "POST";
			request.Timeout = 10000;
			request.ContentType = "text/plain; charset=utf-8";
			if (isSync)
				syncRequest = request;
			try
			{
				byte[] data = Encoding.UTF8.GetBytes(body ?? "");
				request.ContentLength = data.Length;
				using (Stream s = request.GetRequestStream())
					s.Write(data, 0, data.Length);
				using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
				using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
					return reader.ReadToEnd();
			}
			catch (WebException e)
			{
				if (e.Response == null)
					throw new VelmetorAPIException("Unable to contact the Velmetor server", e);
				using (StreamReader reader = new StreamReader(e.Response.GetResponseStream(), Encoding.UTF8))
					throw new VelmetorAPIException(reader.ReadToEnd(), e);
			}
			finally
			{
				if (isSync)
					syncRequest = null;
			}
		}

		internal static string F(double d)
		{
			return d.ToString("R", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Called at each new location: with Appear Visible on, the position goes to the server;
		/// turned off, the server is told once to hide the user (at once). With the SMS Tracker on,
		/// the server texts the position to its number. The position and the text each go out at
		/// most once each LocationCheckFrequency seconds. Nothing while offline.
		/// </summary>
		partial void OnNewLocation(Location loc)
		{
			if (settings.WorkOffline || settings.User == "")
				return;
			string[] fix = { "lat", F(loc.Latitude), "lon", F(loc.Longitude), "radius", F(loc.Radius),
				"time", loc.TimeTicks.ToString(CultureInfo.InvariantCulture), "to", settings.SmsTrackerNumber };
			try
			{
				if (settings.LocationTrackingEnabled && loc.IsValid)
				{
					if (Due(ref positionSentAt))
					{
						Post("position", null, false, fix);
						visibleOnServer = true;
					}
				}
				else if (!settings.LocationTrackingEnabled && visibleOnServer)
				{
					Post("hide", null, false);
					visibleOnServer = false;
				}
				if (settings.SmsTrackerEnabled && settings.SmsTrackerNumber != "" && loc.IsValid && Due(ref smsSentAt))
					Post("sms", null, false, fix);
			}
			catch (Exception e)
			{
				SetStatus("Location not sent: " + e.Message);
			}
		}

		/// <summary>True, and the time kept, when LocationCheckFrequency seconds have passed since sentAt.</summary>
		private bool Due(ref DateTime sentAt)
		{
			DateTime now = DateTime.UtcNow;
			if (now - sentAt < TimeSpan.FromSeconds(settings.LocationCheckFrequency))
				return false;
			sentAt = now;
			return true;
		}

		/// <summary>
		/// Asks for the visible users inside the request rectangle each LocationCheckFrequency
		/// seconds and at each new rectangle, while BuddyCheckingEnabled and online.
		/// </summary>
		private void BuddyLoop()
		{
			while (true)
			{
				buddyWake.WaitOne(Math.Max(1, settings.LocationCheckFrequency) * 1000, false);
				if (!settings.BuddyCheckingEnabled || settings.WorkOffline || settings.User == "")
					continue;
				try
				{
					UserInfo[] buddies = GetBuddies();
					if (buddies.Length > 0 && BuddiesFound != null)
						BuddiesFound(buddies);
				}
				catch (Exception e)
				{
					SetStatus("Buddies not updated: " + e.Message);
				}
			}
		}

		/// <summary>Answer lines: user, lat, lon, radius, time ticks, phone, e-mail.</summary>
		private UserInfo[] GetBuddies()
		{
			string[] rect = new string[4];
			lock (requestRect)
				for (int i = 0; i < 4; i++)
					rect[i] = F(requestRect[i]);
			string answer = Post("buddies", null, false, "top", rect[0], "left", rect[1], "bottom", rect[2], "right", rect[3]);
			ArrayList users = new ArrayList();
			foreach (string line in answer.Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries))
			{
				string[] f = line.TrimEnd('\r').Split('\t');
				UserInfo user = new UserInfo();
				user.UserName = f[0];
				user.Location = new Location(double.Parse(f[2], CultureInfo.InvariantCulture), double.Parse(f[1], CultureInfo.InvariantCulture),
					double.Parse(f[3], CultureInfo.InvariantCulture), long.Parse(f[4], CultureInfo.InvariantCulture));
				user.PhoneNumber = f[5];
				user.Email = f[6] == "" ? null : f[6];
				user.Radius = lastLocation.IsValid ? Distance(lastLocation, user.Location) : 0;
				users.Add(user);
			}
			return (UserInfo[])users.ToArray(typeof(UserInfo));
		}

		/// <summary>Great-circle distance in metres.</summary>
		private static double Distance(Location a, Location b)
		{
			double r = Math.PI / 180;
			double h = Math.Pow(Math.Sin((b.Latitude - a.Latitude) * r / 2), 2)
				+ Math.Cos(a.Latitude * r) * Math.Cos(b.Latitude * r) * Math.Pow(Math.Sin((b.Longitude - a.Longitude) * r / 2), 2);
			return 2 * 6371000 * Math.Asin(Math.Sqrt(h));
		}

		/// <summary>Checks an existing account with the server; when accepted, the settings keep it (saved).</summary>
		public AuthenticateResponse Authenticate(string user, string password)
		{
			return Account("account/check", user, password, null, null);
		}

		/// <summary>Creates an account on the server; when created, the settings keep it (saved).</summary>
		public AuthenticateResponse CreateAccount(string user, string password, string email, string phoneNumber)
		{
			return Account("account/create", user, password, email, phoneNumber);
		}

		private AuthenticateResponse Account(string service, string user, string password, string email, string phoneNumber)
		{
			string oldUser = settings.User, oldPassword = settings.Password;
			settings.User = user;
			settings.Password = password;
			try
			{
				string answer = Post(service, null, false, "email", email, "phone", phoneNumber);
				settings.Save();
				return new AuthenticateResponse(true, answer);
			}
			catch (VelmetorAPIException e)
			{
				settings.User = oldUser;
				settings.Password = oldPassword;
				return new AuthenticateResponse(false, e.Message);
			}
		}

		/// <summary>Tells the user why an account check was refused.</summary>
		public void ProcessAuthenticationGUIHelper(AuthenticateResponse response)
		{
			if (!response.Authenticated)
				MessageBox.Show(response.Message, "Velmetor account");
		}
	}
}
