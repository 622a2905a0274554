/*
 * Edits two data settings. The auto-sync flag lives in the static Settings class, while the
 * location check interval, in seconds, lives in api.Settings. The constructor loads both and
 * clamps the interval to the up-down's range of 1 to 86400. Done writes both back and then calls
 * api.Settings.Save(); Cancel writes nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Helpers;

namespace Velmetor.SP {
	/// <summary>
	/// How Velmetor uses the data connection on the phone: automatic sync and how often the
	/// location is checked with the server. Done keeps the values.
	/// </summary>
	public class DataAccessForm : System.Windows.Forms.Form {
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem doneMenuItem;
		private System.Windows.Forms.MenuItem cancelMenuItem;
		private System.Windows.Forms.CheckBox autoSyncCheckBox;
		private System.Windows.Forms.Label frequencyLabel;
		private System.Windows.Forms.NumericUpDown frequencyUpDown;
		private PelnolorLib.VelmetorAPI api;

		public DataAccessForm(PelnolorLib.VelmetorAPI api) {
			InitializeComponent();
			this.api = api;
			autoSyncCheckBox.Checked = Settings.AutoSync;
			// The clamp keeps the Value assignment inside Minimum..Maximum, because an
			// out-of-range value makes the control throw. For example, a stored 0 shows as 1 and a
			// stored 100000 shows as 86400.
			frequencyUpDown.Value = Math.Max(frequencyUpDown.Minimum, Math.Min(frequencyUpDown.Maximum, api.Settings.LocationCheckFrequency));

			Tools.SetFontsSP(this);
			// If the current form is being loaded on a VGA device then rescale 
			// the form to match the size of the screen.
			if (this.Width != 176) {
				Scaler.ResizeForVGA(this.Controls);
			}
		}

		protected override void Dispose( bool disposing ) {
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent() {
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.doneMenuItem = new System.Windows.Forms.MenuItem();
			this.cancelMenuItem = new System.Windows.Forms.MenuItem();
			this.autoSyncCheckBox = new System.Windows.Forms.CheckBox();
			this.frequencyLabel = new System.Windows.Forms.Label();
			this.frequencyUpDown = new System.Windows.Forms.NumericUpDown();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.doneMenuItem);
			this.mainMenu1.MenuItems.Add(this.cancelMenuItem);
			// 
			// doneMenuItem
			// 
			this.doneMenuItem.Text = "Done";
			this.doneMenuItem.Click += new System.EventHandler(this.doneMenuItem_Click);
			// 
			// cancelMenuItem
			// 
			this.cancelMenuItem.Text = "Cancel";
			this.cancelMenuItem.Click += new System.EventHandler(this.cancelMenuItem_Click);
			// 
			// autoSyncCheckBox
			// 
			this.autoSyncCheckBox.Location = new System.Drawing.Point(3, 3);
			this.autoSyncCheckBox.Name = "autoSyncCheckBox";
			this.autoSyncCheckBox.Size = new System.Drawing.Size(170, 22);
			this.autoSyncCheckBox.TabIndex = 0;
			this.autoSyncCheckBox.Text = "Sync automatically";
			// 
			// frequencyLabel
			// 
			this.frequencyLabel.Location = new System.Drawing.Point(3, 30);
			this.frequencyLabel.Name = "frequencyLabel";
			this.frequencyLabel.Size = new System.Drawing.Size(170, 18);
			this.frequencyLabel.Text = "Check location every (s):";
			// 
			// frequencyUpDown
			// 
			this.frequencyUpDown.Location = new System.Drawing.Point(3, 50);
			this.frequencyUpDown.Maximum = new decimal(86400);
			this.frequencyUpDown.Minimum = new decimal(1);
			this.frequencyUpDown.Name = "frequencyUpDown";
			this.frequencyUpDown.Size = new System.Drawing.Size(170, 22);
			this.frequencyUpDown.TabIndex = 1;
			// 
			// DataAccessForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.autoSyncCheckBox);
			this.Controls.Add(this.frequencyLabel);
			this.Controls.Add(this.frequencyUpDown);
			this.Menu = this.mainMenu1;
			this.Name = "DataAccessForm";
			this.Text = "Data";
			this.ResumeLayout(false);

		}
		#endregion

		private void doneMenuItem_Click(object sender, System.EventArgs e) {
			Settings.AutoSync = autoSyncCheckBox.Checked;
			// Save runs after both assignments, so the new interval is part of what gets stored.
			api.Settings.LocationCheckFrequency = (int)frequencyUpDown.Value;
			api.Settings.Save();
			DialogResult = DialogResult.OK;
		}

		private void cancelMenuItem_Click(object sender, System.EventArgs e) {
			DialogResult = DialogResult.Cancel;
		}
	}
}
