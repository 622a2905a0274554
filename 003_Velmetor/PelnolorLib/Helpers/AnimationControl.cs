/*
 * Steps a timer through the frames of a horizontal strip and paints only the current frame at the
 * control's origin. Stopping the timer or replacing the image resets the strip to frame 0.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PelnolorLib.Helpers
{
	/// <summary>Plays a film strip: Image holds frames of FrameWidth pixels side by side.</summary>
	public class AnimationControl : Control
	{
		private readonly Timer timer = new Timer();
		private Image image;
		private int frameWidth = 32;
		private int frame;

		public AnimationControl()
		{
			timer.Interval = 300;
			timer.Tick += new EventHandler(timer_Tick);
		}

		/// <summary>Milliseconds between frames.</summary>
		public int DelayInterval
		{
			get { return timer.Interval; }
			set { timer.Interval = value; }
		}

		public int FrameWidth
		{
			get { return frameWidth; }
			set { frameWidth = value; Invalidate(); }
		}

		public Image Image
		{
			get { return image; }
			// Resetting the frame keeps an old index from pointing past the end of a shorter
			// strip.
			set { image = value; frame = 0; Invalidate(); }
		}

		public void StartAnimation()
		{
			timer.Enabled = true;
		}

		public void StopAnimation()
		{
			timer.Enabled = false;
			frame = 0;
			Invalidate();
		}

		private void timer_Tick(object sender, EventArgs e)
		{
			if (image == null || frameWidth <= 0)
				return;
			// A 128-pixel image with 32-pixel frames cycles 0 to 3. If the image is narrower than
			// one frame, Max keeps the divisor at 1.
			frame = (frame + 1) % Math.Max(1, image.Width / frameWidth);
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (image != null)
				e.Graphics.DrawImage(image, new Rectangle(0, 0, frameWidth, image.Height),
					new Rectangle(frame * frameWidth, 0, frameWidth, image.Height), GraphicsUnit.Pixel);
			base.OnPaint(e);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				timer.Dispose();
			base.Dispose(disposing);
		}
	}
}
