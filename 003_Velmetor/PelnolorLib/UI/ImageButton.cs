/*
 * Keeps a pressed flag from mouse down to mouse up, filling the whole control with the highlight
 * colour while it is set, and draws Image centred at its own size; Click comes from the base
 * Control.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PelnolorLib.UI
{
	/// <summary>An on-screen button that shows an image and raises Click.</summary>
	public class ImageButton : Control
	{
		private Image image;
		private bool pressed;

		public ImageButton()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
		}

		public Image Image
		{
			get { return image; }
			set { image = value; Invalidate(); }
		}

		protected override void OnMouseDown(MouseEventArgs e) { pressed = true; Invalidate(); base.OnMouseDown(e); }
		protected override void OnMouseUp(MouseEventArgs e) { pressed = false; Invalidate(); base.OnMouseUp(e); }

		protected override void OnPaint(PaintEventArgs e)
		{
			if (pressed) e.Graphics.FillRectangle(SystemBrushes.Highlight, ClientRectangle);
			if (image != null)
				e.Graphics.DrawImage(image, (Width - image.Width) / 2, (Height - image.Height) / 2, image.Width, image.Height);
			base.OnPaint(e);
		}
	}
}
