using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using NUnit.Framework;
using PelnolorLib;

namespace Velmetor.Tests
{
	[TestFixture]
	public class StartTests
	{
		private static Form Open(Type type)
		{
			foreach (Form f in Application.OpenForms)
				if (f.GetType() == type && f.Visible)
					return f;
			return null;
		}

		private static void Click(Menu menu, string text)
		{
			foreach (MenuItem item in menu.MenuItems)
			{
				if (item.Text == text)
				{
					item.PerformClick();
					return;
				}
				if (item.MenuItems.Count > 0)
					Click(item, text);
			}
		}

		/// <summary>
		/// A first start as Main does it: splash, account setup (answered from the timer), the dash
		/// with its LEDs, then the map (StartOnDash is false on a first run); Exit from the dash
		/// closes the program and makes the next start open on the dash.
		/// </summary>
		[Test]
		public void FirstStartShowsAccountSetupDashAndMapThenExitCloses()
		{
			Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@"Software\Velmetor", false);
			Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "RunWizard", 0);	// past the setup wizard (WizardTests)
			bool sawAccountSetup = false, sawMap = false;
			int leds = 0;
			Exception error = null;
			Stopwatch clock = Stopwatch.StartNew();
			Timer timer = new Timer();
			timer.Interval = 200;
			timer.Tick += delegate
			{
				Form setup = Open(typeof(Wizard.AccountSetupForm));
				DashForm dash = (DashForm)Open(typeof(DashForm));
				if (setup != null)
				{
					sawAccountSetup = true;
					string[] answers = { "alice", "secret" };
					int n = 0;
					foreach (Control c in setup.Controls)
						if (c is TextBox)
							c.Text = answers[n++];
					Click(setup.Menu, "OK");
				}
				else if (dash != null && Open(typeof(MapForm)) != null && clock.ElapsedMilliseconds > 7000)
				{
					// After the dash's automatic start (5 s after the dash appears).
					sawMap = true;
					foreach (Control c in dash.Controls)
						if (c is PictureBox && ((PictureBox)c).Image != null)
							leds++;
					timer.Stop();
					Click(dash.Menu, "Exit");
				}
				else if (clock.ElapsedMilliseconds > 40000)
				{
					timer.Stop();
					error = new TimeoutException("start-up did not reach the map");
					Application.ExitThread();
				}
			};
			System.Threading.ThreadExceptionEventHandler failed = (s, e) => { error = e.Exception; };
			Application.ThreadException += failed;
			timer.Start();

			typeof(DashForm).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { new string[0] });

			Application.ThreadException -= failed;
			timer.Dispose();
			Assert.IsNull(error, "" + error);
			Assert.IsTrue(sawAccountSetup, "account setup on a first start");
			Assert.IsTrue(sawMap, "map shown");
			Assert.AreEqual(3, leds, "LEDs");
			Assert.IsTrue(Settings.StartOnDash, "Exit from the dash: next start on the dash");
			VelmetorAPISettings saved = new VelmetorAPISettings();
			saved.Load();
			Assert.AreEqual("alice", saved.User);
		}
	}
}
