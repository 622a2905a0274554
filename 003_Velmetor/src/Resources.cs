using System.Drawing;
using System.IO;

namespace Velmetor
{
	/// <summary>
	/// The program's images, embedded in Velmetor.exe under their file names (Images folder).
	/// </summary>
	public class Resources
	{
		/// <summary>
		/// Loads the image at its own pixel size, without scaling for the screen's DPI.
		/// </summary>
		public static Bitmap GetImageUnscaled(string name)
		{
			using (Stream s = typeof(Resources).Assembly.GetManifestResourceStream(name))
			using (Bitmap b = new Bitmap(s))
				return new Bitmap(b);
		}
	}
}
