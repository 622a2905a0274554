/*
 * Lets the user choose whether a new-version check runs at startup, or start one now through the
 * DashForm. The checkbox mirrors Settings.CheckForNewVersionAtStartup: it is read in OnLoad and
 * written back in OnClosing. Any change to the box sets NextVersionCheckDate to one day before
 * now.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Compact;
using PelnolorLib.Helpers;

namespace Velmetor.SP {
	public class UpdateForm : System.Windows.Forms.Form {
		private System.Windows.Forms.MainMenu mainMenu1;
		private PelnolorLib.VelmetorAPI api;
		/// <summary>
		/// Public, so code outside the form can read or set the box.
		/// </summary>
		public System.Windows.Forms.CheckBox checkOnStartCheckbox;
		private System.Windows.Forms.MenuItem doneMenuItem;
		private System.Windows.Forms.MenuItem checkNowMenuItem;
		private System.Windows.Forms.Form parent;
		private DashForm dash;

		public UpdateForm(PelnolorLib.VelmetorAPI api, DashForm dash) {
			InitializeComponent();

			Tools.SetFontsSP(this);
			this.api = api;
			this.dash = dash;

			// If the current form is being loaded on a VGA device then rescale 
			// the form to match the size of the screen.
			if (this.Width != 176) {
				Scaler.ResizeForVGA(this.Controls);
			}
		}

		protected override void OnLoad(EventArgs e) {
			// Checking the box here raises CheckedChanged, so opening the form with the setting
			// on also moves NextVersionCheckDate back a day.
			checkOnStartCheckbox.Checked = Settings.CheckForNewVersionAtStartup;
			base.OnLoad(e);
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e) {
			// Written on every close, including the close that follows Check Now.
			Settings.CheckForNewVersionAtStartup = this.checkOnStartCheckbox.Checked;
			base.OnClosing(e);
		}

		protected override void Dispose( bool disposing ) {
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent() {
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.doneMenuItem = new System.Windows.Forms.MenuItem();
			this.checkNowMenuItem = new System.Windows.Forms.MenuItem();
			this.checkOnStartCheckbox = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();

			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.doneMenuItem);
			this.mainMenu1.MenuItems.Add(this.checkNowMenuItem);

			// 
			// doneMenuItem
			// 
			this.doneMenuItem.Text = "Done";
			this.doneMenuItem.Click += new System.EventHandler(this.doneMenuItem_Click);

			// 
			// checkNowMenuItem
			// 
			this.checkNowMenuItem.Text = "Check Now";
			this.checkNowMenuItem.Click += new System.EventHandler(this.checkNowMenuItem_Click);

			//
			// checkOnStartCheckbox
			// 
			this.checkOnStartCheckbox.Location = new System.Drawing.Point(3, 3);
			this.checkOnStartCheckbox.Name = "checkOnStartCheckbox";
			this.checkOnStartCheckbox.Size = new System.Drawing.Size(170, 22);
			this.checkOnStartCheckbox.TabIndex = 0;
			this.checkOnStartCheckbox.Text = "Check for updates on start";
			// CheckedChanged: raised when Checked is set, as OnLoad relies on (Mono raises no CheckStateChanged then).
			this.checkOnStartCheckbox.CheckedChanged += new System.EventHandler(this.checkOnStartCheckbox_CheckedChanged);

			// 
			// UpdateForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.checkOnStartCheckbox);
			this.Menu = this.mainMenu1;
			this.Name = "UpdateForm";
			this.Text = "Velmetor";
			this.ResumeLayout(false);

		}
		#endregion

		private void checkNowMenuItem_Click(object sender, System.EventArgs e) {
			// Both dash calls run before Close, so the check is started while this form is still
			// open.
			this.dash.resetUpdateCheck();
			this.dash.DoUpdateCheck();
			this.Close();
		}

		private void doneMenuItem_Click(object sender, System.EventArgs e) {
			this.Close();
		}

		private void checkOnStartCheckbox_CheckedChanged(object sender, System.EventArgs e) {
			// This runs on every toggle, on or off. Each time it puts the next check date one day
			// in the past.
			Settings.NextVersionCheckDate = DateTime.Now - new TimeSpan(1, 0, 0, 0);
		}
	}
}
