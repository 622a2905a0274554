using System;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using NUnit.Framework;

namespace Velmetor.Tests
{
	/// <summary>Runs the program's Main on this thread while a timer answers its windows.</summary>
	internal static class Ui
	{
		/// <summary>Pumps the UI thread (where the work reports) until done() holds, for at most 8 s.</summary>
		public static void Until(Func<bool> done)
		{
			DateTime end = DateTime.Now.AddSeconds(8);
			while (!done() && DateTime.Now < end) { Application.DoEvents(); Thread.Sleep(20); }
			Assert.IsTrue(done(), "timed out");
		}

		public static object Field(object o, string name)
		{
			return o.GetType().GetField(name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
		}

		public static Form Open(string typeName)
		{
			foreach (Form f in Application.OpenForms)
				if (f.GetType().Name == typeName && f.Visible)
					return f;
			return null;
		}

		public static void Click(Menu menu, string text)
		{
			foreach (MenuItem item in menu.MenuItems)
			{
				if (item.Text == text)
					item.PerformClick();
				else if (item.MenuItems.Count > 0)
					Click(item, text);
			}
		}

		/// <summary>Runs Main; step is called every 200 ms until it returns true. Fails unless the program ends within 30 s.</summary>
		public static void RunMain(Func<Stopwatch, bool> step)
		{
			Exception error = null;
			Stopwatch clock = Stopwatch.StartNew();
			System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
			timer.Interval = 200;
			bool done = false;
			timer.Tick += delegate
			{
				try
				{
					if (clock.ElapsedMilliseconds > 30000)
					{
						timer.Stop();
						throw new TimeoutException(done ? "the program did not end" : "the program did not get there");
					}
					done = done || step(clock);
				}
				catch (Exception e)
				{
					error = e;
					Application.ExitThread();
				}
			};
			ThreadExceptionEventHandler onError = (s, e) => { error = e.Exception; };
			Application.ThreadException += onError;
			timer.Start();
			typeof(DashForm).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { new string[0] });
			timer.Dispose();
			Application.ThreadException -= onError;
			Assert.IsNull(error, "" + error);
		}
	}

	[TestFixture]
	public class WizardTests
	{
		/// <summary>
		/// A first start runs the setup wizard instead of the account setup (Back on the last screen
		/// goes one step back, an empty account goes on without one); Finish with Synchronize
		/// starts a sync, and the wizard's flag is cleared.
		/// </summary>
		[Test]
		public void FirstStartRunsWizardOnceClearsFlagAndSyncs()
		{
			Registry.LocalMachine.DeleteSubKeyTree(@"Software\Velmetor", false);
			string seen = "";
			bool synced = false, wentBack = false;
			Ui.RunMain(clock =>
			{
				Form gps = Ui.Open("GPSWizardForm");
				string[] steps = { "WelcomeWizardForm", "VirtualWizardForm", "AccountWizardForm", "CompleteWizardForm", "AccountSetupForm", "MessageBoxForm" };
				foreach (string name in steps)
				{
					Form f = Ui.Open(name);
					if (f == null)
						continue;
					if (!seen.EndsWith(name + " "))
						seen += name + " ";
					if (name == "MessageBoxForm")	// "Do you have a GPS?" after the search: No
						f.DialogResult = DialogResult.No;
					else if (name == "CompleteWizardForm" && !wentBack)
					{
						wentBack = true;
						Ui.Click(f.Menu, "Back");
					}
					else if (name == "CompleteWizardForm")
					{
						((DashForm)Application.OpenForms[0]).VelmetorAPI.SyncStarted += delegate { synced = true; };
						Ui.Click(f.Menu, "Finish");
					}
					else
						Ui.Click(f.Menu, "Next");
					return false;
				}
				DashForm dash = (DashForm)Ui.Open("DashForm");
				if (dash == null || gps != null || clock.ElapsedMilliseconds < 7000)
					return false;
				Ui.Click(dash.Menu, "Exit");	// after the dash's automatic start
				return true;
			});
			Assert.AreEqual("WelcomeWizardForm MessageBoxForm VirtualWizardForm AccountWizardForm CompleteWizardForm AccountWizardForm CompleteWizardForm ", seen);
			Assert.AreEqual(0, Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "RunWizard", null));
			Assert.AreEqual("NO GPS", Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor\API", "GPSPort", null), "the wizard's settings are saved");
			Assert.IsTrue(synced, "sync asked for on the last screen");
		}
	}
}
