using NUnit.Framework;
using PelnolorLib;

namespace Velmetor.Tests
{
	/// <summary>The library's start-up pieces that the program's own tests do not reach.</summary>
	[TestFixture]
	public class LibTests
	{
		[Test]
		public void SettingsKeepTheirValuesOnlyAfterSave()
		{
			VelmetorAPISettings before = new VelmetorAPISettings();
			before.Load();
			try
			{
				VelmetorAPISettings settings = new VelmetorAPISettings();
				settings.Load();
				settings.User = "lib-user";
				settings.BluetoothDeviceAddress = 0x0123456789ABL;
				settings.DatabaseType = DatabaseTypes.Local;
				settings.LocationCheckFrequency = 42;
				settings.LocationTrackingEnabled = true;
				settings.Save();
				settings.User = "not saved";

				VelmetorAPISettings next = new VelmetorAPISettings();
				next.Load();
				Assert.AreEqual("lib-user", next.User);
				Assert.AreEqual(0x0123456789ABL, next.BluetoothDeviceAddress);
				Assert.AreEqual(DatabaseTypes.Local, next.DatabaseType);
				Assert.AreEqual(42, next.LocationCheckFrequency);
				Assert.IsTrue(next.LocationTrackingEnabled);
			}
			finally
			{
				before.Save();
			}
		}
	}
}
