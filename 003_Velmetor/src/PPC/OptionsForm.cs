/*
 * Lets the user pick one of four power modes with radio buttons. The caller sets PowerMode, and
 * OnLoad checks the matching button. Only OK writes the checked button back, so after Cancel the
 * property still holds the mode it was opened with.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Mapping;
using Velmetor;

namespace Velmetor.PPC {
	/// <summary>
	/// The Pocket PC options: the power mode. The dash sets PowerMode before ShowDialog and reads it
	/// back afterwards; Cancel gives back the mode it was opened with.
	/// </summary>
	public class OptionsForm : System.Windows.Forms.Form {
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem okMenuItem;
		private System.Windows.Forms.MenuItem cancelMenuItem;
		private System.Windows.Forms.Label powerLabel;
		private System.Windows.Forms.RadioButton offRadioButton;
		private System.Windows.Forms.RadioButton lowRadioButton;
		private System.Windows.Forms.RadioButton mediumRadioButton;
		private System.Windows.Forms.RadioButton highRadioButton;
		private PowerMode powerMode;

		public OptionsForm(PelnolorLib.VelmetorAPI api, Map map, DashForm dash) {
			InitializeComponent();
		}

		public PowerMode PowerMode {
			get { return powerMode; }
			set { powerMode = value; }
		}

		protected override void OnLoad(EventArgs e) {
			// Each button is checked only if its mode equals powerMode, so a value outside the
			// four leaves every button unchecked.
			offRadioButton.Checked = powerMode == PowerMode.Off;
			lowRadioButton.Checked = powerMode == PowerMode.Low;
			mediumRadioButton.Checked = powerMode == PowerMode.Medium;
			highRadioButton.Checked = powerMode == PowerMode.High;
			base.OnLoad(e);
		}

		protected override void Dispose( bool disposing ) {
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent() {
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.okMenuItem = new System.Windows.Forms.MenuItem();
			this.cancelMenuItem = new System.Windows.Forms.MenuItem();
			this.powerLabel = new System.Windows.Forms.Label();
			this.offRadioButton = new System.Windows.Forms.RadioButton();
			this.lowRadioButton = new System.Windows.Forms.RadioButton();
			this.mediumRadioButton = new System.Windows.Forms.RadioButton();
			this.highRadioButton = new System.Windows.Forms.RadioButton();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.okMenuItem);
			this.mainMenu1.MenuItems.Add(this.cancelMenuItem);
			// 
			// okMenuItem
			// 
			this.okMenuItem.Text = "OK";
			this.okMenuItem.Click += new System.EventHandler(this.okMenuItem_Click);
			// 
			// cancelMenuItem
			// 
			this.cancelMenuItem.Text = "Cancel";
			this.cancelMenuItem.Click += new System.EventHandler(this.cancelMenuItem_Click);
			// 
			// powerLabel
			// 
			this.powerLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.powerLabel.Location = new System.Drawing.Point(8, 8);
			this.powerLabel.Name = "powerLabel";
			this.powerLabel.Size = new System.Drawing.Size(224, 20);
			this.powerLabel.Text = "Power mode";
			// 
			// offRadioButton
			// 
			this.offRadioButton.Location = new System.Drawing.Point(16, 32);
			this.offRadioButton.Name = "offRadioButton";
			this.offRadioButton.Size = new System.Drawing.Size(208, 20);
			this.offRadioButton.TabIndex = 0;
			this.offRadioButton.Text = "Off (no power management)";
			// 
			// lowRadioButton
			// 
			this.lowRadioButton.Location = new System.Drawing.Point(16, 56);
			this.lowRadioButton.Name = "lowRadioButton";
			this.lowRadioButton.Size = new System.Drawing.Size(208, 20);
			this.lowRadioButton.TabIndex = 1;
			this.lowRadioButton.Text = "Low (longest battery life)";
			// 
			// mediumRadioButton
			// 
			this.mediumRadioButton.Location = new System.Drawing.Point(16, 80);
			this.mediumRadioButton.Name = "mediumRadioButton";
			this.mediumRadioButton.Size = new System.Drawing.Size(208, 20);
			this.mediumRadioButton.TabIndex = 2;
			this.mediumRadioButton.Text = "Medium";
			// 
			// highRadioButton
			// 
			this.highRadioButton.Location = new System.Drawing.Point(16, 104);
			this.highRadioButton.Name = "highRadioButton";
			this.highRadioButton.Size = new System.Drawing.Size(208, 20);
			this.highRadioButton.TabIndex = 3;
			this.highRadioButton.Text = "High (always tracking)";
			// 
			// OptionsForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.powerLabel);
			this.Controls.Add(this.offRadioButton);
			this.Controls.Add(this.lowRadioButton);
			this.Controls.Add(this.mediumRadioButton);
			this.Controls.Add(this.highRadioButton);
			this.Menu = this.mainMenu1;
			this.Name = "OptionsForm";
			this.Text = "Options";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The buttons are tested in the order Off, Low, Medium, High, and the first checked one
		/// wins. For example, if the form opens with Low and the user taps High, then OK sets
		/// powerMode to High. If no button is checked, powerMode keeps its old value.
		/// </summary>
		private void okMenuItem_Click(object sender, System.EventArgs e) {
			if (offRadioButton.Checked)
				powerMode = PowerMode.Off;
			else if (lowRadioButton.Checked)
				powerMode = PowerMode.Low;
			else if (mediumRadioButton.Checked)
				powerMode = PowerMode.Medium;
			else if (highRadioButton.Checked)
				powerMode = PowerMode.High;
			DialogResult = DialogResult.OK;
		}

		private void cancelMenuItem_Click(object sender, System.EventArgs e) {
			DialogResult = DialogResult.Cancel;
		}
	}
}
