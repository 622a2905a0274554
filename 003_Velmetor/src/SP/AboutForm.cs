/*
 * About screen showing text supplied by the VelmetorAPI. It applies the SP fonts, rescales the
 * controls when the form is not 176 wide, centres the label horizontally, and closes on Done.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;

namespace Velmetor.SP
{
    public class AboutForm : System.Windows.Forms.Form
    {
        private System.Windows.Forms.MenuItem menuItem1;
        private System.Windows.Forms.Label aboutLabel;
        private System.Windows.Forms.MainMenu mainMenu1;

        public AboutForm(VelmetorAPI api)
        {
            InitializeComponent();            
            
            aboutLabel.Text = api.AboutVelmetor;

            PelnolorLib.Helpers.Tools.SetFontsSP(this);

            // 176 is also the label's designed width in InitializeComponent.
            if (this.Width != 176)
                Scaler.ResizeForVGA(Controls);

            // Centring runs after scaling, so it uses the scaled sizes. For example, a form width
            // of 240 with a label width of 176 gives an x of 32.
            aboutLabel.Location = new Point((this.Width - aboutLabel.Width) / 2, aboutLabel.Location.Y);
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.aboutLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.menuItem1);
            // 
            // menuItem1
            // 
            this.menuItem1.Text = "Done";
            this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
            // 
            // aboutLabel
            // 
            this.aboutLabel.Font = new System.Drawing.Font("Segoe Condensed", 11F, System.Drawing.FontStyle.Regular);
            this.aboutLabel.Location = new System.Drawing.Point(0, 0);
            this.aboutLabel.Name = "aboutLabel";
            this.aboutLabel.Size = new System.Drawing.Size(176, 180);
            this.aboutLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // AboutForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 266);
            this.Controls.Add(this.aboutLabel);
            this.Menu = this.mainMenu1;
            this.Name = "AboutForm";
            this.Text = "Velmetor";
            this.ResumeLayout(false);

        }

        private void menuItem1_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void menuItem2_Click(object sender, System.EventArgs e)
        {
            MessageBox.Show("" + PelnolorLib.Helpers.Tools.InternetConnectionAlreadyAvailable());
        }

    }
}
