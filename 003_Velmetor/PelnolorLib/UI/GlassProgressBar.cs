/*
 * Paints a two-tone bar whose filled width follows Value over Maximum, with Text centred on top.
 * Value is clamped into 0..Maximum when set, and any change to Maximum, Value or Text repaints.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PelnolorLib.UI
{
	/// <summary>A glass-look progress bar (light upper half, darker lower half) with its Text drawn over it.</summary>
	public class GlassProgressBar : Control
	{
		private int maximum = 100;
		private int value;

		public GlassProgressBar()
		{
			BackColor = Color.FromArgb(64, 64, 64);
			ForeColor = Color.White;
		}

		public int Maximum
		{
			get { return maximum; }
			set { maximum = value; Invalidate(); }
		}

		public int Value
		{
			get { return value; }
			// With Maximum 100, setting 150 stores 100 and setting -5 stores 0.
			set { this.value = Math.Max(0, Math.Min(maximum, value)); Invalidate(); }
		}

		protected override void OnTextChanged(EventArgs e)
		{
			Invalidate();
			base.OnTextChanged(e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			int half = Height / 2;
			// Filled width in pixels: Width 200, Value 25 and Maximum 100 give 50; a Maximum of 0
			// or less gives 0 rather than dividing by it.
			int done = maximum > 0 ? Width * value / maximum : 0;
			using (Brush light = new SolidBrush(Color.FromArgb(120, 200, 120)))
			using (Brush dark = new SolidBrush(Color.FromArgb(40, 150, 40)))
			using (Brush back = new SolidBrush(Color.FromArgb(110, 110, 110)))
			using (Brush text = new SolidBrush(ForeColor))
			{
				g.FillRectangle(light, 0, 0, done, half);
				g.FillRectangle(dark, 0, half, done, Height - half);
				g.FillRectangle(back, done, 0, Width - done, half);
				SizeF size = g.MeasureString(Text, Font);
				g.DrawString(Text, Font, text, (Width - size.Width) / 2, (Height - size.Height) / 2);
			}
			base.OnPaint(e);
		}
	}
}
