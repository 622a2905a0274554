using System.Collections;

namespace PelnolorLib.Directions
{
	/// <summary>A route found by RouteSearcher: total miles, total seconds and its Directions in order.</summary>
	public class Route
	{
		public double TotalDistance;
		public int TotalTime;
		public ArrayList Directions = new ArrayList();
	}
}
