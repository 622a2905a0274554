using System;
using System.Windows.Forms;
using Microsoft.Win32;
using NUnit.Framework;

namespace Velmetor.Tests
{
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
