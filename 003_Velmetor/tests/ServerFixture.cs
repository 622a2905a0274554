using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using NUnit.Framework.Interfaces;
using Stubs.Server;

// Every test on one STA thread: Mono's WindowsFormsSynchronizationContext posts through a control
// of the thread that made the first control, so all forms must live on the same thread.
[assembly: Apartment(System.Threading.ApartmentState.STA)]
[assembly: Velmetor.Tests.NoDevices]

namespace Velmetor.Tests
{
	/// <summary>
	/// Once per run, for every test in Velmetor.Tests: fresh temp folders for the stand-ins' logs and
	/// device files, the registry and the server's data, and the stand-in server on port 8089 (the
	/// tests' http_proxy). Tests read the folders from the fields below.
	/// </summary>
	[SetUpFixture]
	public class ServerFixture
	{
		public static StubServer Server;
		public static string TempDir, LogDir, DeviceDir, DataDir;

		[OneTimeSetUp]
		public void StartServer()
		{
			TempDir = Path.Combine(Path.GetTempPath(), "velmetor-tests-" + Guid.NewGuid().ToString("N").Substring(0, 8));
			LogDir = Dir("STUB_LOG_DIR", "log");
			DeviceDir = Dir("STUB_DEVICE_DIR", "devices");
			Dir("MONO_REGISTRY_PATH", "registry");	// HKEY_LOCAL_MACHINE starts empty: a first start
			DataDir = Dir("STUB_DATA", "data");
			string source = Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../stubs/Server/data");
			if (Directory.Exists(source))
				foreach (string f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
				{
					string to = Path.Combine(DataDir, f.Substring(source.Length + 1));
					Directory.CreateDirectory(Path.GetDirectoryName(to));
					File.Copy(f, to);
				}
			StubServer.DataDirectory = DataDir;
			Server = new StubServer(StubServer.DefaultPort);
			Server.Start();
		}

		[OneTimeTearDown]
		public void StopServer()
		{
			try { Server.Stop(); } catch (Exception) { }
		}

		private static string Dir(string variable, string name)
		{
			string dir = Path.Combine(TempDir, name);
			Directory.CreateDirectory(dir);
			Environment.SetEnvironmentVariable(variable, dir);
			return dir;
		}
	}

	/// <summary>
	/// Each test starts with no device files in STUB_DEVICE_DIR: the devices one test set up are
	/// not seen by the next.
	/// </summary>
	[AttributeUsage(AttributeTargets.Assembly)]
	public class NoDevicesAttribute : Attribute, ITestAction
	{
		public ActionTargets Targets
		{
			get { return ActionTargets.Test; }
		}

		public void BeforeTest(ITest test)
		{
			if (ServerFixture.DeviceDir != null)
				foreach (string f in Directory.GetFiles(ServerFixture.DeviceDir))
					File.Delete(f);
		}

		public void AfterTest(ITest test)
		{
		}
	}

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

		/// <summary>A dash holding only its API (the dash itself is not started), for the forms it opens.</summary>
		public static DashForm Dash(PelnolorLib.VelmetorAPI api)
		{
			DashForm dash = (DashForm)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(DashForm));
			typeof(Form).GetConstructor(Type.EmptyTypes).Invoke(dash, null);
			typeof(DashForm).GetField("velmetorAPI", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(dash, api);
			return dash;
		}

		/// <summary>Calls the object's method of that name, whatever its access.</summary>
		public static object Call(object o, string name, params object[] args)
		{
			return o.GetType().GetMethod(name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).Invoke(o, args);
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

		/// <summary>Runs the action while a timer answers the message box it shows with the reply; returns the box's text.</summary>
		public static string Answer(Action action, DialogResult reply)
		{
			string text = null;
			using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 })
			{
				timer.Tick += delegate
				{
					Form box = Open("MessageBoxForm");
					if (box == null)
						return;
					text = (string)Field(box, "msgbox_text");	// Mono's message box keeps its text here
					box.DialogResult = reply;
				};
				timer.Start();
				action();
			}
			return text;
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
}
