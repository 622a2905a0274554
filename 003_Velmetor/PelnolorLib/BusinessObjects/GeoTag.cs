namespace PelnolorLib.BusinessObjects
{
	/// <summary>A tagged place: its id and description.</summary>
	public class GeoTag
	{
		public int Id;
		public string Description;
	}
}
