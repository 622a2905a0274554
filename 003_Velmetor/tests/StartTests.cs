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
		/// with its LEDs, then the map (StartOnDash is false on a first run); Exit from the dash
		/// closes the program and makes the next start open on the dash.
		/// </summary>
		[Test]
		public void FirstStartShowsAccountSetupDashAndMapThenExitCloses()
		{
			Registry.LocalMachine.DeleteSubKeyTree(@"Software\Velmetor", false);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "RunWizard", 0);	// past the setup wizard (WizardTests)
			bool sawAccountSetup = false, sawMap = false;
			int leds = 0;
			Ui.RunMain(clock =>
			{
				Form setup = Ui.Open("AccountSetupForm");
				DashForm dash = (DashForm)Ui.Open("DashForm");
				if (setup != null)
				{
					sawAccountSetup = true;
					string[] answers = { "alice", "secret" };
					int n = 0;
					foreach (Control c in setup.Controls)
						if (c is TextBox)
							c.Text = answers[n++];
					Ui.Click(setup.Menu, "OK");
				}
				else if (dash != null && Ui.Open("MapForm") != null && clock.ElapsedMilliseconds > 7000)
				{
					// After the dash's automatic start (5 s after the dash appears).
					sawMap = true;
					foreach (Control c in dash.Controls)
						if (c is PictureBox && ((PictureBox)c).Image != null)
							leds++;
					Ui.Click(dash.Menu, "Exit");
					return true;
				}
				return false;
			});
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
