using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using NUnit.Framework;
using PelnolorLib;
using Stubs.Server;

namespace Velmetor.Tests
{
	/// <summary>The update check against the installer the stand-in server holds (data/updates/test.cab).</summary>
	[TestFixture]
	public class UpdateTests
	{
		private string served, oldUrl;

		[SetUp]
		public void SetUp()
		{
			// UpdateSearchWorker asks for AppCab2003.CAB on an OS of major version 4 or lower.
			string name = Environment.OSVersion.Version.Major <= 4 ? "AppCab2003.CAB" : "test.cab";
			served = Path.Combine(ServerFixture.DataDir, "updates", name);
			Directory.CreateDirectory(Path.GetDirectoryName(served));
			File.WriteAllBytes(served, new byte[3 * 1024 * 1024 / 2]);
			oldUrl = UpdateSearchWorker.url;
			UpdateSearchWorker.url = "http://www.updates.example/downloads/" + name;
		}

		[TearDown]
		public void TearDown()
		{
			UpdateSearchWorker.url = oldUrl;
			File.Delete(served);
		}

		/// <summary>
		/// Check Now (Update...) with an installer newer than Velmetor.exe: the prompt gives its size,
		/// Download starts NavDownloader.exe from beside the program and the program closes.
		/// </summary>
		[Test]
		public void CheckNowOffersNewerInstallerAndDownloadStartsNavDownloader()
		{
			Registry.LocalMachine.DeleteSubKeyTree(@"Software\Velmetor", false);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "RunWizard", 0);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor", "StartOnDash", 1);
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Velmetor\API", "User", "carol");
			Settings.CheckForNewVersionAtStartup = false;
			File.SetLastWriteTime(served, File.GetLastWriteTime(Path.Combine(DashForm.startDir, "Velmetor.exe")).AddHours(31));
			string log = Path.Combine(ServerFixture.LogDir, "navdownloader.log");
			File.Delete(log);
			string prompt = null;
			bool checkedNow = false;
			VelmetorAPI api = null;
			Ui.RunMain(clock =>
			{
				DashForm dash = (DashForm)Ui.Open("DashForm");
				Form update = Ui.Open("UpdateForm"), nvuf = Ui.Open("NewVersionUpdateForm");
				if (nvuf != null)
				{
					prompt = nvuf.Controls[0].Text;
					Ui.Click(nvuf.Menu, "Download");
					return true;
				}
				if (update != null && !checkedNow)
				{
					checkedNow = true;
					Assert.IsFalse(((SP.UpdateForm)update).checkOnStartCheckbox.Checked, "check on start kept");
					Ui.Click(update.Menu, "Check Now");
				}
				else if (dash != null && api == null && clock.ElapsedMilliseconds > 7000)	// after its automatic start
				{
					api = dash.VelmetorAPI;
					MenuItem item = (MenuItem)Ui.Field(dash, "updateMenuItem");
					dash.BeginInvoke(new EventHandler(delegate { item.PerformClick(); }));
				}
				return false;
			});
			api.Close();
			StringAssert.Contains("The update is 1.50 megabytes", prompt);
			Assert.IsFalse(Settings.CheckForNewVersionAtStartup);
			for (int i = 0; i < 100 && !File.Exists(log); i++)
				System.Threading.Thread.Sleep(100);
			StringAssert.Contains("started as " + Path.Combine(DashForm.startDir, "NavDownloader.exe"), File.ReadAllText(log));
		}

		/// <summary>Runs a worker for a copy of the program at the given time (none: null) to its one event.</summary>
		private static UpdateSearchWorker Check(DateTime? programTime, out string outcome)
		{
			string program = Path.Combine(ServerFixture.TempDir, "Velmetor.exe");
			File.Delete(program);
			if (programTime.HasValue)
			{
				File.WriteAllText(program, "");
				File.SetLastWriteTime(program, programTime.Value);
			}
			string result = null;
			using (Form target = new Form())
			{
				target.CreateControl();
				IntPtr handle = target.Handle;
				UpdateSearchWorker worker = new UpdateSearchWorker(target, program);
				worker.Completed += delegate { result = "Completed"; };
				worker.Cancelled += delegate { result = "Cancelled"; };
				worker.Failed += (s, e) => { result = "Failed: " + e.Exception.GetType().Name; };
				worker.Start();
				Stopwatch clock = Stopwatch.StartNew();
				while (result == null && clock.ElapsedMilliseconds < 10000)
				{
					Application.DoEvents();
					System.Threading.Thread.Sleep(10);
				}
				outcome = result;
				return worker;
			}
		}

		[Test]
		public void NotModifiedFindsNoUpdateAndWithoutTheProgramTheInstallerIsOne()
		{
			DateTime program = DateTime.Now.AddDays(-10);
			// Not newer than the program (+30 hours): the server answers 304 to If-Modified-Since.
			File.SetLastWriteTime(served, program.AddHours(29));
			string outcome;
			UpdateSearchWorker worker = Check(program, out outcome);
			Assert.AreEqual("Completed", outcome);
			Assert.IsFalse(worker.UpdateAvailable);
			// No program to compare with: no If-Modified-Since, and the installer on the server is an update.
			worker = Check(null, out outcome);
			Assert.AreEqual("Completed", outcome);
			Assert.IsTrue(worker.UpdateAvailable);
			Assert.AreEqual(3 * 1024 * 1024 / 2, worker.Size);
		}

		[Test]
		public void ServerDownFails()
		{
			ServerFixture.Server.Stop();
			try
			{
				string outcome;
				UpdateSearchWorker worker = Check(DateTime.Now.AddDays(-10), out outcome);
				Assert.AreEqual("Failed: WebException", outcome);
				Assert.IsFalse(worker.UpdateAvailable);
			}
			finally
			{
				ServerFixture.Server = new StubServer(StubServer.DefaultPort);
				ServerFixture.Server.Start();
			}
		}
	}
}
