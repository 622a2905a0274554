namespace PelnolorLib.WindowsLive
{
	/// <summary>Street address of a search Result.</summary>
	public class Address
	{
		public string AddressLine;
		public string PostalCode;

		public Address(string addressLine, string postalCode)
		{
			AddressLine = addressLine;
			PostalCode = postalCode;
		}
	}
}
