namespace Velmetor.PPC
{
	/// <summary>Enumeration of the different power modes.
	/// </summary>	
	public enum PowerMode
	{
		/// <summary>
		/// Levels run from Off to High.
		/// </summary>
		Off,
		Low,
		Medium,
		High
	}
}
