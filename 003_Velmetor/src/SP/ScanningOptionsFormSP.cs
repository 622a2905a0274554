/*
 * Shows and stores the AttemptMemoryRead flag of a VelmetorAPI's settings. The checkbox is filled
 * in the Load handler and written back and saved in the Closing handler. Because of this, Done and
 * any other way of closing both save the value. The constructor swaps in a two-line label text,
 * sets fonts, and rescales the controls when the form is not 176 pixels wide.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Compact;
using PelnolorLib.Helpers;
using Velmetor;

namespace Velmetor.SP {
	public class ScanningOptionsFormSP : System.Windows.Forms.Form {
		private System.Windows.Forms.CheckBox scanMemoryCheckBox;
		private System.Windows.Forms.Label scanningLabel;
		private System.Windows.Forms.MenuItem doneMenuItem;
		private System.Windows.Forms.MainMenu mainMenu1;
		private PelnolorLib.VelmetorAPI api;

		/// <summary>
		/// Constructs the ScanningOptionsFormSP
		/// </summary>
		/// <param name="api">The VelmetorAPI instance that we are configuring</param>
		public ScanningOptionsFormSP(PelnolorLib.VelmetorAPI api) {
			InitializeComponent();
			this.api = api;
			// Replaces the designer text with a version that puts a line break between the two
			// sentences.
			this.scanningLabel.Text = "Velmetor must be restarted for changes to this setting to take affect." +
				"\nYou should leave this option checked unless you experience crashes when starting Velmetor.";
			
			// Fonts are applied before the width check and any rescaling.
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
			this.scanMemoryCheckBox = new System.Windows.Forms.CheckBox();
			this.scanningLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.doneMenuItem);
			// 
			// doneMenuItem
			// 
			this.doneMenuItem.Text = "Done";
			this.doneMenuItem.Click += new System.EventHandler(this.doneMenuItem_Click);
			// 
			// scanMemoryCheckBox
			// 
			this.scanMemoryCheckBox.Location = new System.Drawing.Point(3, 3);
			this.scanMemoryCheckBox.Name = "scanMemoryCheckBox";
			this.scanMemoryCheckBox.Size = new System.Drawing.Size(170, 22);
			this.scanMemoryCheckBox.TabIndex = 0;
			this.scanMemoryCheckBox.Text = "Scan memory on HTC devices";
			// 
			// scanningLabel
			// 
			this.scanningLabel.Location = new System.Drawing.Point(3, 28);
			this.scanningLabel.Name = "scanningLabel";
			this.scanningLabel.Size = new System.Drawing.Size(170, 142);
			this.scanningLabel.Text = "Velmetor must be restarted for changes to this setting to take affect. You should leave this option checked unless you experience crashes when starting Velmetor";
			// 
			// ScanningOptionsFormSP
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.scanMemoryCheckBox);
			this.Controls.Add(this.scanningLabel);
			this.Menu = this.mainMenu1;
			this.Name = "ScanningOptionsFormSP";
			this.Text = "Scanning";
			this.Load += new System.EventHandler(this.ScanningOptionsFormSP_Load);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.ScanningOptionsFormSP_Closing);
			this.ResumeLayout(false);

		}
		#endregion

		private void doneMenuItem_Click(object sender, System.EventArgs e) {
			// Close raises Closing, and the Closing handler is what saves the value.
			Close();
		}

		private void ScanningOptionsFormSP_Load(object sender, System.EventArgs e) {
			// The flag is read when the form loads rather than when it is built, so it reflects
			// the settings at the moment the form is shown.
			scanMemoryCheckBox.Checked = api.Settings.AttemptMemoryRead;
		}

		private void ScanningOptionsFormSP_Closing(object sender, System.ComponentModel.CancelEventArgs e) {
			// Saved and persisted on every close. Per the label, the change takes effect only
			// after Velmetor restarts.
			api.Settings.AttemptMemoryRead = scanMemoryCheckBox.Checked;
			api.Settings.Save();
		}
	}
}
