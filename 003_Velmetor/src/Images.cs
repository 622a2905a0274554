/*
 * Loads three bitmaps from GIF resources once, in the static constructor, and exposes them as
 * read-only static fields.
 */
using System.Drawing;

namespace Velmetor
{
	public struct Images
	{
		static Images()
		{
			ZoomIn = Resources.GetImageUnscaled("ZoomIn.gif");
			ZoomOut = Resources.GetImageUnscaled("ZoomOut.gif");
			LockOn = Resources.GetImageUnscaled("redArrow.gif");
		}

		public static readonly Bitmap ZoomIn;
		public static readonly Bitmap ZoomOut;
		public static readonly Bitmap LockOn;
	}
}
