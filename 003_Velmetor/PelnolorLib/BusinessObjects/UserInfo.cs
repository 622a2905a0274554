namespace PelnolorLib.BusinessObjects
{
	/// <summary>A buddy: name, last position (Location, with its time), distance and contact details.</summary>
	public class UserInfo
	{
		public string UserName;
		/// <summary>null or "" when the buddy gave no number.</summary>
		public string PhoneNumber;
		/// <summary>null when the buddy gave no address.</summary>
		public string Email;
		/// <summary>Distance in metres.</summary>
		public double Radius;
		public Location Location;
	}
}
