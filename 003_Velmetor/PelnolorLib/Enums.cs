namespace PelnolorLib
{
	/// <summary>
	/// The device family the program runs on, as the device reports it. Older code names the two
	/// Windows Mobile families PocketPC/SmartPhone, newer code PPC/SP (also Smartphone and
	/// WindowsMobile for the phone edition), so those names are aliases of the same values.
	/// </summary>
	public enum Platform
	{
		PocketPC,
		SmartPhone,
		Desktop,
		PPC = PocketPC,
		SP = SmartPhone,
		Smartphone = SmartPhone,
		WindowsMobile = SmartPhone
	}

	/// <summary>Where the access-point location data is kept.</summary>
	public enum DatabaseTypes
	{
		Remote,
		Local,
		SQLite
	}

	/// <summary>How the engine runs on the device.</summary>
	public enum Mode
	{
		NormalPhone
	}

	/// <summary>A location source (or the database) the engine has available or is using.</summary>
	public enum ActiveType
	{
		None,
		GPS,
		WiFi,
		WiFiScanning,
		GSM,
		Database
	}
}
