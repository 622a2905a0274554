/*
 * Edits the SMS tracker flag and its target number in api.Settings. The constructor loads both and
 * rescales the form for screens that are not 176 pixels wide. Done stores the check box state and
 * the number text, then calls Save. Cancel closes without touching the settings.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Helpers;

namespace Velmetor.SP {
	/// <summary>
	/// The SMS tracker: whether the phone's location is also sent by SMS, and to which number. Done
	/// keeps both in the API settings.
	/// </summary>
	public class SmsTrackerForm : System.Windows.Forms.Form {
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem doneMenuItem;
		private System.Windows.Forms.MenuItem cancelMenuItem;
		private System.Windows.Forms.CheckBox enabledCheckBox;
		private System.Windows.Forms.Label numberLabel;
		private System.Windows.Forms.TextBox numberTextBox;
		private PelnolorLib.VelmetorAPI api;

		public SmsTrackerForm(PelnolorLib.VelmetorAPI api) {
			InitializeComponent();
			this.api = api;
			enabledCheckBox.Checked = api.Settings.SmsTrackerEnabled;
			numberTextBox.Text = api.Settings.SmsTrackerNumber;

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
			this.enabledCheckBox = new System.Windows.Forms.CheckBox();
			this.numberLabel = new System.Windows.Forms.Label();
			this.numberTextBox = new System.Windows.Forms.TextBox();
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
			// enabledCheckBox
			// 
			this.enabledCheckBox.Location = new System.Drawing.Point(3, 3);
			this.enabledCheckBox.Name = "enabledCheckBox";
			this.enabledCheckBox.Size = new System.Drawing.Size(170, 22);
			this.enabledCheckBox.TabIndex = 0;
			this.enabledCheckBox.Text = "Send my location by SMS";
			// 
			// numberLabel
			// 
			this.numberLabel.Location = new System.Drawing.Point(3, 30);
			this.numberLabel.Name = "numberLabel";
			this.numberLabel.Size = new System.Drawing.Size(170, 18);
			this.numberLabel.Text = "To phone number:";
			// 
			// numberTextBox
			// 
			this.numberTextBox.Location = new System.Drawing.Point(3, 50);
			this.numberTextBox.Name = "numberTextBox";
			this.numberTextBox.Size = new System.Drawing.Size(170, 22);
			this.numberTextBox.TabIndex = 1;
			// 
			// SmsTrackerForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.enabledCheckBox);
			this.Controls.Add(this.numberLabel);
			this.Controls.Add(this.numberTextBox);
			this.Menu = this.mainMenu1;
			this.Name = "SmsTrackerForm";
			this.Text = "SMS Tracker";
			this.ResumeLayout(false);

		}
		#endregion

		private void doneMenuItem_Click(object sender, System.EventArgs e) {
			api.Settings.SmsTrackerEnabled = enabledCheckBox.Checked;
			// The text is stored as typed, with no trimming or format check, so an empty box
			// stores an empty string.
			api.Settings.SmsTrackerNumber = numberTextBox.Text;
			// Save comes after both assignments, so the flag and the number are written together.
			api.Settings.Save();
			DialogResult = DialogResult.OK;
		}

		private void cancelMenuItem_Click(object sender, System.EventArgs e) {
			DialogResult = DialogResult.Cancel;
		}
	}
}
