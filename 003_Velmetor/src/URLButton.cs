/*
 * Owner-drawn control that, when clicked, starts a process with the stored URL as its file name.
 * It paints in an inverted style while pressed. Setting URL the first time attaches the click
 * handler, and later sets only replace the URL. Mouse down, mouse up and the Pressed setter each
 * change the pressed flag and force a repaint.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using OpenNETCF.Diagnostics;

namespace Velmetor
{
	/// <summary>
	/// Button that opens a URL when clicked.
	/// </summary>
	public class URLButton : System.Windows.Forms.Control
	{
		/// <summary>
		/// The key tip starts empty, so OnPaint skips drawing it until KeyTip is set.
		/// </summary>
		private string keyTip = "";
		public URLButton()
		{

		}

        private string url;

        /// <summary>
        /// This flag keeps the Click handler from being attached more than once. A second
        /// attachment would start the process twice per click.
        /// </summary>
        private bool init;        

        private bool pressed;

        public string URL
        {
            set
            {
                url = value;

                if (!init)
                {
                    Click += new EventHandler(URLButton_Click);
                    init = true;
                }
            }
        }

        public void URLButton_Click(object sender, EventArgs e)
        {
            // If URL was never set, or was set to null, a click does nothing.
            if (url == null)
                return;
            Process p = new Process();
            p.StartInfo.FileName = url;
            p.Start();
        }

        public string KeyTip
        {
            set
            {
                keyTip = value;
            }
        }

        protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
        {
            pressed = true;
            Invalidate();
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(System.Windows.Forms.MouseEventArgs e)
        {
            pressed = false;
            Invalidate();
            base.OnMouseUp(e);
        }

        public bool Pressed
        {
            get
            {
                return pressed;
            }
            set
            {
                pressed = value;
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // While pressed, the background uses ForeColor and the text is drawn in white.
            // Otherwise the background is BackColor and the text uses ForeColor. Only the clip
            // rectangle is filled.
            e.Graphics.FillRectangle(new SolidBrush(pressed ? this.ForeColor : this.BackColor), e.ClipRectangle);

            if (Text.Length > 0)
            {
                // The text is centred in the client area. For example, a 100x30 area with text
                // measuring 40x12 draws it at (30, 9).
                SizeF size = e.Graphics.MeasureString(Text, Font);
                e.Graphics.DrawString(Text, Font, new SolidBrush(pressed ? Color.White : this.ForeColor),
                    (this.ClientSize.Width - size.Width) / 2, (this.ClientSize.Height - size.Height) / 2);
            }

            if (keyTip.Length > 0)
            {
                // The key tip is drawn in 6-point sans serif at the top-left corner, (3, 1), in
                // the same colour as the text.
                e.Graphics.DrawString(keyTip, new Font(FontFamily.GenericSansSerif, 6, System.Drawing.FontStyle.Regular), new SolidBrush(pressed ? Color.White : this.ForeColor),
                                      3, 1);
            }

            // The width and height are reduced by 1 so the right and bottom border lines fall
            // inside the client area.
            e.Graphics.DrawRectangle(new Pen(Color.Black), 0, 0, this.ClientSize.Width-1, this.ClientSize.Height-1);

            base.OnPaint(e); // handle the Paint event
        }
	}
}
