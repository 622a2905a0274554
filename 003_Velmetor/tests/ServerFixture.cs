using System;
using System.IO;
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
}
