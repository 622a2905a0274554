using System.Collections;

namespace PelnolorLib.Directions
{
	/// <summary>
	/// A route found by RouteSearcher: its length as text in the singular unit ("2.96 mile": the route
	/// list shows TotalDistance + "s"), total seconds and its Directions in order.
	/// </summary>
	public class Route
	{
		public string TotalDistance;
		public int TotalTime;
		public ArrayList Directions = new ArrayList();
	}
}
