/*
 * Edits three power flags in api.Settings: preventing device suspend, WiFi power saving, and
 * switching WiFi with Start/Stop. The constructor copies the flags into three check boxes and
 * rescales the form for non-176-pixel screens. Done writes all three back and saves them. It then
 * copies only the suspend flag to Native.PreventDeviceSleep; the two WiFi flags are just stored.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Helpers;

namespace Velmetor.SP {
	/// <summary>
	/// Power use on the phone: keeping the device awake and the WiFi power saving. Done keeps the
	/// values in the API settings.
	/// </summary>
	public class PowerForm : System.Windows.Forms.Form {
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem doneMenuItem;
		private System.Windows.Forms.MenuItem cancelMenuItem;
		private System.Windows.Forms.CheckBox preventSuspendCheckBox;
		private System.Windows.Forms.CheckBox wifiPowerSavingCheckBox;
		private System.Windows.Forms.CheckBox manageWiFiCheckBox;
		private PelnolorLib.VelmetorAPI api;

		public PowerForm(PelnolorLib.VelmetorAPI api) {
			InitializeComponent();
			this.api = api;
			preventSuspendCheckBox.Checked = api.Settings.PreventDeviceSuspend;
			wifiPowerSavingCheckBox.Checked = api.Settings.WiFiPowerSaving;
			manageWiFiCheckBox.Checked = api.Settings.ManageWiFiPowerForStartStop;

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
			this.preventSuspendCheckBox = new System.Windows.Forms.CheckBox();
			this.wifiPowerSavingCheckBox = new System.Windows.Forms.CheckBox();
			this.manageWiFiCheckBox = new System.Windows.Forms.CheckBox();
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
			// preventSuspendCheckBox
			// 
			this.preventSuspendCheckBox.Location = new System.Drawing.Point(3, 3);
			this.preventSuspendCheckBox.Name = "preventSuspendCheckBox";
			this.preventSuspendCheckBox.Size = new System.Drawing.Size(170, 22);
			this.preventSuspendCheckBox.TabIndex = 0;
			this.preventSuspendCheckBox.Text = "Keep the phone awake";
			// 
			// wifiPowerSavingCheckBox
			// 
			this.wifiPowerSavingCheckBox.Location = new System.Drawing.Point(3, 28);
			this.wifiPowerSavingCheckBox.Name = "wifiPowerSavingCheckBox";
			this.wifiPowerSavingCheckBox.Size = new System.Drawing.Size(170, 22);
			this.wifiPowerSavingCheckBox.TabIndex = 1;
			this.wifiPowerSavingCheckBox.Text = "WiFi power saving";
			// 
			// manageWiFiCheckBox
			// 
			this.manageWiFiCheckBox.Location = new System.Drawing.Point(3, 53);
			this.manageWiFiCheckBox.Name = "manageWiFiCheckBox";
			this.manageWiFiCheckBox.Size = new System.Drawing.Size(170, 22);
			this.manageWiFiCheckBox.TabIndex = 2;
			this.manageWiFiCheckBox.Text = "WiFi on/off with Start/Stop";
			// 
			// PowerForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.preventSuspendCheckBox);
			this.Controls.Add(this.wifiPowerSavingCheckBox);
			this.Controls.Add(this.manageWiFiCheckBox);
			this.Menu = this.mainMenu1;
			this.Name = "PowerForm";
			this.Text = "Power";
			this.ResumeLayout(false);

		}
		#endregion

		private void doneMenuItem_Click(object sender, System.EventArgs e) {
			api.Settings.PreventDeviceSuspend = preventSuspendCheckBox.Checked;
			api.Settings.WiFiPowerSaving = wifiPowerSavingCheckBox.Checked;
			api.Settings.ManageWiFiPowerForStartStop = manageWiFiCheckBox.Checked;
			api.Settings.Save();
			// The value is read back from api.Settings after Save, so Native gets exactly the
			// stored flag. Cancel changes neither the settings nor Native.
			PelnolorLib.Helpers.Native.PreventDeviceSleep = api.Settings.PreventDeviceSuspend;
			DialogResult = DialogResult.OK;
		}

		private void cancelMenuItem_Click(object sender, System.EventArgs e) {
			DialogResult = DialogResult.Cancel;
		}
	}
}
