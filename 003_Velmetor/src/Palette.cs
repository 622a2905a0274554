using System.Drawing;

namespace Velmetor
{
	/// <summary>
	/// The program's brushes (splash progress bar and text). Named like System.Drawing.Brushes,
	/// which it hides inside namespace Velmetor.
	/// </summary>
	public class Brushes
	{
		public static readonly Brush ProgressLight = new SolidBrush(Color.FromArgb(90, 150, 230));
		public static readonly Brush ProgressDark = new SolidBrush(Color.FromArgb(26, 77, 143));
		public static readonly Brush ProgressLightBackground = new SolidBrush(Color.FromArgb(235, 235, 235));
		public static readonly Brush ProgressDarkBackground = new SolidBrush(Color.FromArgb(200, 200, 200));
		public static readonly Brush BlackText = new SolidBrush(Color.Black);
	}

	public class Pens
	{
		public static readonly Pen ProgressBorder = new Pen(Color.FromArgb(64, 64, 64));
	}

	public class Fonts
	{
		public static readonly Font SansSerifRegular = new Font(FontFamily.GenericSansSerif, 8F, FontStyle.Regular);
	}
}
