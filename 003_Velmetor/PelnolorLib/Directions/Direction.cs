namespace PelnolorLib.Directions
{
	/// <summary>One step of a Route: what to do at Location (where the step starts), its length in
	/// miles and the compass heading it goes towards.</summary>
	public class Direction
	{
		public string Instruction;
		public double Distance;
		public string Towards;
		public Location Location;
	}
}
