namespace PelnolorLib.UI
{
	/// <summary>A route list entry: the root carries the totals, each child one direction.</summary>
	public class DirectionsNode : Node
	{
		public DirectionsNode(string text, Node parent) : base(text, parent)
		{
		}
	}
}
