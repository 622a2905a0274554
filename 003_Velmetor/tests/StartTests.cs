using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using NUnit.Framework;
using PelnolorLib;

namespace Velmetor.Tests
{
	[TestFixture]
	public class StartTests
	{
		/// <summary>
		/// A first start as Main does it: splash, account setup (answered from the timer), the dash
		/// with its LEDs, then the map (StartOnDash is false on a first run); Go To Dashboard and Go
		/// To Map switch the two with the status line; Exit from the dash closes the program and
		/// makes the next start open on the dash.
		/// </summary>
		[Test]
		public void FirstStartShowsAccountSetupDashAndMapThenExitCloses()
		{
			Registry.LocalMachine.DeleteSubKeyTree(@"Software\Velmetor", false);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "RunWizard", 0);	// past the setup wizard (WizardTests)
			bool sawAccountSetup = false;
			int leds = 0, step = -1;
			string[] steps = { "Go To Dashboard", "Go To Map", "Go To Dashboard", "Exit" };
			string seen = "";
			Ui.RunMain(clock =>
			{
				Form setup = Ui.Open("AccountSetupForm");
				DashForm dash = Application.OpenForms.OfType<DashForm>().FirstOrDefault();
				Form map = Ui.Open("MapForm");
				if (setup != null)
				{
					sawAccountSetup = true;
					string[] answers = { "alice", "secret" };
					int n = 0;
					foreach (Control c in setup.Controls)
						if (c is TextBox)
							c.Text = answers[n++];
					Ui.Click(setup.Menu, "OK");
					return false;
				}
				if (step < 0)
				{
					// The map, after the dash's automatic start (5 s after the dash appears).
					if (map == null || clock.ElapsedMilliseconds < 7000)
						return false;
					foreach (Control c in dash.Controls)
						if (c is PictureBox && ((PictureBox)c).Image != null)
							leds++;
				}
				else
					seen += (map != null ? "map" : "dash") + " with the status line on " + ((Control)Ui.Field(dash, "statusBar")).Parent.GetType().Name + "; ";
				step++;
				Ui.Click(map != null ? map.Menu : dash.Menu, steps[step]);
				return steps[step] == "Exit";
			});
			Assert.IsTrue(sawAccountSetup, "account setup on a first start");
			Assert.AreEqual(3, leds, "LEDs");
			Assert.AreEqual("dash with the status line on DashForm; map with the status line on MapForm; dash with the status line on DashForm; ", seen);
			Assert.IsTrue(Settings.StartOnDash, "Exit from the dash: next start on the dash");
			VelmetorAPISettings saved = new VelmetorAPISettings();
			saved.Load();
			Assert.AreEqual("alice", saved.User);
		}

		/// <summary>The dash's pop-up notification setting reads back as it was set.</summary>
		[Test]
		public void PopUpsReadBackAsSet()
		{
			foreach (bool on in new[] { true, false })
			{
				DashForm.PopUps = on;
				Assert.AreEqual(on, DashForm.PopUps);
			}
		}

		/// <summary>A later start with an account, on the dash, from what the last run kept.</summary>
		static void LaterStart(string name, object value)
		{
			Registry.LocalMachine.DeleteSubKeyTree(@"Software\Velmetor", false);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "RunWizard", 0);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "StartOnDash", 1);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", name, value);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor\API", "User", "bob");
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor\API", "GPSPort", "NO GPS");
		}

		/// <summary>Debug Always On, kept from the last run, turns debug mode on at the next start; Appear Visible shows its tick.</summary>
		[Test]
		public void DebugAlwaysOnTurnsDebugModeOnAtTheNextStart()
		{
			LaterStart("AlwaysDebug", 1);
			bool debug = false, visibleTick = false;
			Ui.RunMain(clock =>
			{
				DashForm dash = (DashForm)Ui.Open("DashForm");
				if (dash == null || clock.ElapsedMilliseconds < 7000)
					return false;
				debug = Settings.Debug;
				visibleTick = ((MenuItem)Ui.Field(dash, "appearVisibleMenuItem")).Checked;
				Ui.Click(dash.Menu, "Exit");
				return true;
			});
			Settings.Debug = false;
			Assert.IsTrue(debug, "debug mode");
			Assert.IsTrue(visibleTick, "Appear Visible ticked");
		}

		/// <summary>
		/// Sync automatically (on by default) runs the dash's sync timer: the day's first tick syncs
		/// what was located; the next, the same day, does not.
		/// </summary>
		[Test]
		public void SyncAutomaticallySyncsOnTheDashTimerOnceADay()
		{
			LaterStart("LastSync", DateTime.Now.AddDays(-1).ToString());
			string located = BPlusWiFiDatabase.GetLocatedFileName();
			int syncs = 0;
			bool enabled = false;
			Ui.RunMain(clock =>
			{
				DashForm dash = (DashForm)Ui.Open("DashForm");
				if (dash == null || clock.ElapsedMilliseconds < 7000)
					return false;
				Timer timer = (Timer)Ui.Field(dash, "syncTimer");
				if (!enabled)
				{
					enabled = timer.Enabled;
					File.WriteAllText(located, "AP\taa:bb:cc:00:00:09\t55.86\t-4.25\t40\n");
					dash.VelmetorAPI.SyncStarted += delegate { syncs++; };
					timer.Interval = 300;
					return false;
				}
				if (clock.ElapsedMilliseconds < 9000)
					return false;
				Ui.Click(dash.Menu, "Exit");
				return true;
			});
			File.Delete(located);
			Assert.IsTrue(enabled, "the sync timer runs");
			Assert.AreEqual(1, syncs);
		}
	}
}
