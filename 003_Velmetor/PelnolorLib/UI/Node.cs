using System.Collections;

namespace PelnolorLib.UI
{
	/// <summary>An entry of the tree a Browse control shows; a new node joins its parent's children.</summary>
	public class Node
	{
		public string Text;
		public ArrayList children = new ArrayList();

		public Node(string text, Node parent)
		{
			Text = text;
			if (parent != null)
				parent.children.Add(this);
		}
	}
}
