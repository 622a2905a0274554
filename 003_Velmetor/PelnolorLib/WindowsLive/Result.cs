using System.Xml;

namespace PelnolorLib.WindowsLive
{
	/// <summary>One local search hit; Location.Radius is its distance in metres from the search centre.</summary>
	public class Result
	{
		public string Title;
		public string Phone;
		public Address Address;
		public Location Location;

		internal Result(XmlElement e)
		{
			Title = e.GetAttribute("title");
			Phone = e.GetAttribute("phone");
			Address = new Address(e.GetAttribute("address"), e.GetAttribute("postalCode"));
			Location = new Location(double.Parse(e.GetAttribute("lon"), WebWorker.Invariant),
				double.Parse(e.GetAttribute("lat"), WebWorker.Invariant), double.Parse(e.GetAttribute("distance"), WebWorker.Invariant));
		}
	}
}
