/*
 * Exercises a VelmetorAPI's account, data-settings, sync, position, SMS, buddy, offline and
 * debug-report services against the server reached through ServerFixture, checking what arrived by
 * reading that server's log and data files. Every test gets its APIs from Api, which records them
 * so TearDown can turn their buddy checking off. SetUp snapshots the stored settings, and TearDown
 * saves that snapshot back and deletes the located-points file. Sync, Ui.Until and the event
 * handlers wait for asynchronous results, and Fix feeds positions in by calling NewLocation by
 * name through Ui.Call.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using PelnolorLib;
using PelnolorLib.BusinessObjects;
using Stubs.Server;

namespace Velmetor.Tests
{
	/// <summary>The library's server services against the stand-in Velmetor server.</summary>
	[TestFixture]
	public class ServerTests
	{
		/// <summary>
		/// Stored settings as loaded before the test; TearDown saves them back, since the forms and
		/// accounts made here overwrite them.
		/// </summary>
		VelmetorAPISettings before;
		/// <summary>
		/// Every API made by Api during the test, kept so that TearDown can reach each one.
		/// </summary>
		readonly List<VelmetorAPI> apis = new List<VelmetorAPI>();
		/// <summary>
		/// Path of the located-records file that sync uploads; tests write it directly and TearDown
		/// deletes it.
		/// </summary>
		string located = BPlusWiFiDatabase.GetLocatedFileName();

		/// <summary>
		/// A fresh settings object is loaded rather than any API's, so the snapshot holds what is
		/// in storage.
		/// </summary>
		[SetUp]
		public void KeepSettings() { before = new VelmetorAPISettings(); before.Load(); }

		[TearDown]
		public void RestoreSettings()
		{
			// Buddy checking is switched off on each API from this test before the snapshot is
			// written back.
			foreach (VelmetorAPI a in apis)
				a.Settings.BuddyCheckingEnabled = false;
			before.Save();
			// File.Delete does nothing when the file is absent, so tests that never wrote it still
			// pass here.
			File.Delete(located);
		}

		/// <summary>
		/// Makes an API with fresh settings in normal-phone mode. For a non-null user it also
		/// creates that account, failing the test unless the reply is authenticated; the password
		/// is the name plus "-pw", and the phone ends in the name's length, so "near" gets "0141
		/// 4".
		/// </summary>
		VelmetorAPI Api(string user)
		{
			VelmetorAPI api = new VelmetorAPI(new VelmetorAPISettings(), Mode.NormalPhone);
			apis.Add(api);
			if (user != null)
				Assert.IsTrue(api.CreateAccount(user, user + "-pw", user + "@example.org", "0141 " + user.Length).Authenticated);
			return api;
		}

		/// <summary>
		/// Returns the server's call log, one call per line such as "position" or "hide" plus a
		/// user name, or an empty array before anything is logged.
		/// </summary>
		static string[] Calls()
		{
			string log = Path.Combine(ServerFixture.LogDir, "velmetor.log");
			return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
		}

		/// <summary>A new fix as the positioning code records it.</summary>
		static void Fix(VelmetorAPI api, double lat, double lon)
		{
			// Location takes longitude first, so lat and lon swap places here; the radius of 20 is
			// what the buddy test reads back.
			Ui.Call(api, "NewLocation", new Location(lon, lat, 20), 0.0, "GPS");
		}

		/// <summary>Runs a sync to the end and returns the events: started, the progress values, then finished(success).</summary>
		static List<string> Sync(VelmetorAPI api, string file, bool cancel)
		{
			List<string> events = new List<string>();
			bool finished = false;
			// Each handler locks the list, because events are added while Ui.Until is polling.
			api.SyncStarted += delegate { lock (events) events.Add("started"); };
			// Progress values go in as bare digit strings, and callers tell them apart from status
			// messages by that alone.
			api.ProgressBarValue += delegate(int v) { lock (events) events.Add("" + v); };
			api.SyncStatusChanged += delegate(string m) { lock (events) events.Add(m); };
			// finished is the only thing Ui.Until waits for, so the list is complete once
			// SyncFinished has fired.
			api.SyncFinished += delegate(bool ok) { lock (events) events.Add("finished " + ok); finished = true; };
			api.BeginSync(file);
			// Cancel is requested straight after BeginSync, before any event is waited for.
			if (cancel)
				api.CancelSync();
			Ui.Until(() => finished);
			return events;
		}

		[Test]
		public void AccountSetupCreatesTheAccountWhichThenSignsInAndAWrongPasswordIsRefused()
		{
			// No user is given, because the account is created through the setup form.
			VelmetorAPI api = Api(null);
			Wizard.AccountSetupForm setup = new Wizard.AccountSetupForm(api);
			string[] answers = { "wiz", "wiz-pw", "wiz@example.org", "0141 555" };
			int n = 0;
			// Text boxes are filled in the order they appear, looking one level into panels, so
			// answers must follow that order: user, password, e-mail, phone.
			foreach (Control c in setup.Controls.Cast<Control>().SelectMany(c => c is Panel ? c.Controls.Cast<Control>() : new[] { c }))
				if (c is TextBox)
					c.Text = answers[n++];
			// The second menu item submits; the form then closes with OK and the user reaches
			// stored settings.
			setup.Menu.MenuItems[1].PerformClick();
			Assert.AreEqual(DialogResult.OK, setup.DialogResult);
			VelmetorAPISettings saved = new VelmetorAPISettings();
			saved.Load();
			Assert.AreEqual("wiz", saved.User);

			// A wrong password is refused, and the API keeps the password it already had.
			AuthenticateResponse wrong = api.Authenticate("wiz", "guess");
			Assert.IsFalse(wrong.Authenticated);
			Assert.AreEqual("wiz-pw", api.Settings.Password, "a refused account is not kept");

			// A second API signs in through the account form; Controls[1] and Controls[3] are user
			// and password, and the first menu item submits.
			SP.AccountForm account = new SP.AccountForm(Api(null));
			account.Controls[1].Text = "wiz";
			account.Controls[3].Text = "wiz-pw";
			account.Menu.MenuItems[0].PerformClick();
			Assert.AreEqual(DialogResult.OK, account.DialogResult);
		}

		/// <summary>
		/// The data settings: the password is masked; a frequency that is no number says so and
		/// changes no setting; a number saves them all.
		/// </summary>
		[Test]
		public void DataSettingsMaskThePasswordAndSaveOnlyWithANumericFrequency()
		{
			VelmetorAPI api = Api(null);
			Form owner = new Form();	// hidden while the dialog is open, shown again when it closes
			PPC.DataSyncConfigForm form = new PPC.DataSyncConfigForm(owner, api);
			form.Show();
			Assert.AreEqual('*', ((TextBox)Ui.Field(form, "passwordTextBox")).PasswordChar);
			((TextBox)Ui.Field(form, "userTextBox")).Text = "dora";
			((CheckBox)Ui.Field(form, "autoSyncCheckBox")).Checked = false;
			// The empty frequency is tried first, then 30, so the successful save follows a
			// refused one on the same form.
			foreach (string frequency in new[] { "", "30" })
			{
				((TextBox)Ui.Field(form, "frequencyTextBox")).Text = frequency;
				// Ui.Answer closes the message box the handler shows with OK and returns its text;
				// for "30" that text is not checked.
				string shown = Ui.Answer(() => Ui.Call(form, "saveButton_Click", null, EventArgs.Empty), DialogResult.OK);
				// A refused save must leave both the API's user and the global AutoSync untouched,
				// even though their boxes were already changed.
				if (frequency == "")
				{
					Assert.AreEqual("Please enter the number of seconds between location checks.", shown);
					Assert.AreNotEqual("dora", api.Settings.User);
					Assert.IsTrue(Settings.AutoSync);
				}
			}
			// A freshly loaded object shows the values reached storage, not just the form's API.
			VelmetorAPISettings saved = new VelmetorAPISettings();
			saved.Load();
			Assert.AreEqual("dora", saved.User);
			Assert.AreEqual(30, saved.LocationCheckFrequency);
			Assert.IsFalse(Settings.AutoSync);
			// Settings.AutoSync is not part of the snapshot TearDown restores, so it is set back
			// by hand.
			Settings.AutoSync = true;
			owner.Dispose();
		}

		[Test]
		public void SyncUploadsWhatWasLocatedAndFillsTheAccessPointFile()
		{
			VelmetorAPI api = Api(null);
			// Two tab-separated records, an access point and a cell, each with kind, identifier,
			// latitude, longitude and one more number.
			File.WriteAllText(located, "AP\taa:bb:cc:00:00:01\t55.87\t-4.26\t40\nCELL\t234-10-7-9\t55.88\t-4.27\t800\n");
			// A located file with records in it is what makes a sync needed.
			Assert.IsTrue(api.IsSyncNeeded());
			string file = Path.Combine(ServerFixture.TempDir, "aplocations.db");

			List<string> events = Sync(api, file, false);

			// Progress entries are the all-digit events; status messages contain other characters
			// and drop out.
			int[] progress = events.Where(e => e.All(char.IsDigit)).Select(int.Parse).ToArray();
			Assert.AreEqual("started", events[0]);
			Assert.AreEqual("finished True", events.Last());
			// Progress may never go backwards, and it must end at 100.
			CollectionAssert.IsOrdered(progress);
			Assert.AreEqual(100, progress.Last());
			string[] aps = File.ReadAllLines(file);
			Assert.Contains("AP\taa:bb:cc:00:00:01\t55.87\t-4.26\t40", aps);
			Assert.Contains("CELL\t234-10-7-9\t55.88\t-4.27\t800", aps);
			Assert.IsFalse(api.IsSyncNeeded(), "uploaded, nothing waits");
		}

		[Test]
		public void CancelledAndFailedSyncsFinishUnsuccessfulAndKeepWhatWaits()
		{
			VelmetorAPI api = Api(null);
			File.WriteAllText(located, "AP\taa:bb:cc:00:00:02\t55.8\t-4.2\t40\n");
			// Cancelled right after BeginSync, the sync still ends with SyncFinished(false).
			Assert.AreEqual("finished False", Sync(api, Path.Combine(ServerFixture.TempDir, "cancelled.db"), true).Last());

			// With the server stopped, the status message just before the finished event carries
			// the failure text.
			ServerFixture.Server.Stop();
			try
			{
				List<string> events = Sync(api, Path.Combine(ServerFixture.TempDir, "failed.db"), false);
				Assert.AreEqual("finished False", events.Last());
				StringAssert.StartsWith("Sync failed: Unable to contact", events[events.Count - 2]);
			}
			finally
			{
				// A new server is started on the default port in finally, so later tests have one
				// even if the asserts above fail.
				ServerFixture.Server = new StubServer(StubServer.DefaultPort);
				ServerFixture.Server.Start();
			}
			// Neither the cancelled sync nor the failed one used up the waiting record.
			Assert.IsTrue(api.IsSyncNeeded());
		}

		[Test]
		public void PositionsAreSentOnlyWhileVisible()
		{
			VelmetorAPI api = Api("walker");
			api.Settings.LocationTrackingEnabled = false;
			Fix(api, 55.86, -4.25);
			// With tracking off, a fix sends no position.
			Assert.IsFalse(Calls().Contains("position walker"));
			api.Settings.LocationTrackingEnabled = true;
			Fix(api, 55.86, -4.25);
			// Exactly one position call, from the fix made while tracking was on.
			Assert.AreEqual(1, Calls().Count(l => l == "position walker"));
			api.Settings.LocationTrackingEnabled = false;
			// Once tracking is turned off again, the first fix sends the single hide call and the
			// next sends nothing.
			Fix(api, 55.87, -4.25);
			Fix(api, 55.88, -4.25);
			Assert.AreEqual(1, Calls().Count(l => l == "position walker"));
			Assert.AreEqual(1, Calls().Count(l => l == "hide walker"), "told once to hide");
		}

		[Test]
		public void SmsTrackerTextsEachNewLocationToItsNumberWhileEnabled()
		{
			VelmetorAPI api = Api("texter");
			// Controls[0] enables the tracker and Controls[2] holds the number; the first menu
			// item applies them.
			SP.SmsTrackerForm form = new SP.SmsTrackerForm(api);
			((CheckBox)form.Controls[0]).Checked = true;
			form.Controls[2].Text = "07700 900123";
			form.Menu.MenuItems[0].PerformClick();
			Fix(api, 55.8612, -4.2502);
			api.Settings.SmsTrackerEnabled = false;
			Fix(api, 55.9, -4.3);
			// The SMS log is shared, so only lines naming this user count; each line is the
			// number, a tab, then the text.
			string[] texts = File.ReadAllLines(Path.Combine(ServerFixture.LogDir, "sms.log")).Where(l => l.Contains("texter")).ToArray();
			Assert.AreEqual(1, texts.Length);
			// The text gives latitude then longitude with the digits of the fix.
			StringAssert.StartsWith("07700 900123\ttexter is at 55.8612,-4.2502", texts[0]);
		}

		/// <summary>A fix at every GPS sentence: the position and the text go out once each LocationCheckFrequency seconds.</summary>
		[Test]
		public void PositionAndSmsGoOutAtMostOnceEachLocationCheckFrequency()
		{
			VelmetorAPI api = Api("pacer");
			api.Settings.LocationTrackingEnabled = api.Settings.SmsTrackerEnabled = true;
			api.Settings.SmsTrackerNumber = "07700 900456";
			// A frequency of 1 allows at most one position and one text per second.
			api.Settings.LocationCheckFrequency = 1;
			// Five fixes in quick succession, of which only the first goes out.
			for (int i = 0; i < 5; i++)
				Fix(api, 55.86 + i / 1000.0, -4.25);
			Func<int> texts = () => File.ReadAllLines(Path.Combine(ServerFixture.LogDir, "sms.log")).Count(l => l.Contains("pacer"));
			Assert.AreEqual(1, Calls().Count(l => l == "position pacer"));
			Assert.AreEqual(1, texts());
			// Waiting just past one second lets the next fix through, so each count rises to 2.
			Thread.Sleep(1100);
			Fix(api, 55.87, -4.25);
			Assert.AreEqual(2, Calls().Count(l => l == "position pacer"));
			Assert.AreEqual(2, texts());
		}

		[Test]
		public void BuddiesInsideTheRectangleComeBackAndThoseOutsideDoNot()
		{
			// Near, at latitude 55, lies inside the rectangle set below; far, at 57, lies outside
			// it.
			foreach (object[] b in new[] { new object[] { "near", 55.0 }, new object[] { "far", 57.0 } })
			{
				VelmetorAPI buddy = Api((string)b[0]);
				buddy.Settings.LocationTrackingEnabled = true;
				Fix(buddy, (double)b[1], -4.0);
			}
			VelmetorAPI api = Api("viewer");
			UserInfo[] found = null;
			api.BuddiesFound += delegate(UserInfo[] users) { found = users; };
			api.Settings.BuddyCheckingEnabled = true;
			// The corners span latitudes 54.5 to 55.5 and longitudes -4.5 to -3.5, which hold
			// 55.0,-4.0 but not 57.0,-4.0.
			api.SetRequestRect(55.5, -4.5, 54.5, -3.5);
			Ui.Until(() => found != null);
			UserInfo near = found.Single(u => u.UserName == "near");
			Assert.IsFalse(found.Any(u => u.UserName == "far"));
			Assert.AreEqual(55.0, near.Location.Latitude);
			Assert.AreEqual(20, near.Location.Radius);
			// The buddy's fix must be stamped within the last minute.
			Assert.Greater(near.Location.TimeTicks, DateTime.Now.AddMinutes(-1).Ticks);
			// Phone and e-mail come from the account Api made, and "near" has four letters.
			Assert.AreEqual("0141 4", near.PhoneNumber);
			Assert.AreEqual("near@example.org", near.Email);
		}

		[Test]
		public void WorkingOfflineMakesNoServerCallAndSaysSo()
		{
			VelmetorAPI api = Api(null);
			api.Settings.User = "offline";
			string status = null;
			api.GeneralStatusChanged += delegate(string m, string c, string u) { status = m; };
			// Setting WorkOffline raises GeneralStatusChanged at once with "Working offline".
			api.WorkOffline = true;
			Assert.AreEqual("Working offline", status);
			// With tracking and buddy checking on, a fix and a rectangle would each reach the
			// server if it were online.
			api.Settings.LocationTrackingEnabled = api.Settings.BuddyCheckingEnabled = true;
			Fix(api, 55.86, -4.25);
			api.SetRequestRect(56, -5, 55, -4);
			Assert.Contains("Sync failed: Working offline", Sync(api, Path.Combine(ServerFixture.TempDir, "offline.db"), false));
			bool failed = false;
			// Offline, the debug report raises Failed instead of Completed.
			api.DebugReporter.Failed += delegate { failed = true; };
			api.DebugReporter.SetDebugInfo(new Hashtable(), new Location(-4.25, 55.86, 5));
			api.DebugReporter.Start();
			Ui.Until(() => failed);
			// No call naming the user "offline" appears in the server log.
			Assert.IsFalse(Calls().Any(l => l.EndsWith(" offline")));
		}

		[Test]
		public void MarkLocationDebugReportArrives()
		{
			VelmetorAPI api = Api(null);
			bool completed = false;
			api.DebugReporter.Completed += delegate { completed = true; };
			// The scan holds one cell reading and one access-point reading, merged into a single
			// table.
			Hashtable scan = PelnolorLib.Helpers.Tools.MergeNew(new Hashtable { { "234-10-7-9", -71 } }, new Hashtable { { "aa:bb:cc:00:00:03", -60 } });
			api.DebugReporter.SetDebugInfo(scan, new Location(-4.2502, 55.8612, 5));
			api.DebugReporter.Start();
			Ui.Until(() => completed);
			// Reports are files in the server's debug folder; the one containing this access point
			// is picked, so reports from other tests do not matter.
			string report = Directory.GetFiles(Path.Combine(ServerFixture.DataDir, "velmetor", "debug")).Select(File.ReadAllText)
				.Single(r => r.Contains("aa:bb:cc:00:00:03"));
			// The fix is written latitude first, although Location was built with longitude first.
			StringAssert.Contains("true\t55.8612\t-4.2502\t5", report);
			StringAssert.Contains("234-10-7-9\t-71", report);
		}
	}
}
