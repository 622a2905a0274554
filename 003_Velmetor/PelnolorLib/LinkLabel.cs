using System.Drawing;
using System.Windows.Forms;

namespace PelnolorLib
{
	/// <summary>A clickable text label, drawn as a link; the owner handles Click.</summary>
	public class LinkLabel : Label
	{
		public LinkLabel()
		{
			ForeColor = Color.Blue;
			Font = new Font(Font, FontStyle.Underline);
		}
	}
}
