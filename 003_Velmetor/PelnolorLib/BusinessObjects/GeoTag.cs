namespace PelnolorLib.BusinessObjects
{
	/// <summary>A tagged place: its id, description and location.</summary>
	public class GeoTag
	{
		public int Id;
		public string Description;
		public Location Location;
	}
}
