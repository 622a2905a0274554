/*
 * Lets the user edit the data settings of a VelmetorAPI instance and the static AutoSync
 * preference while the owning form is hidden. The constructor copies the current values into the
 * controls and OnLoad fills in the frequency. OnClosing shows the owner again, so it reappears
 * whether the form closes through Save, Cancel or any other way. The two radio buttons are kept
 * exclusive by their handlers, and the auto-sync box is shown only while Local is selected. Save
 * checks the frequency, writes every field, persists the API settings and then closes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib.Compact;
using PelnolorLib.Helpers;
using PelnolorLib;
using Velmetor;

namespace Velmetor.PPC {
	/// <summary>
	/// The Velmetor Configuration Form
	/// </summary>
	public class DataSyncConfigForm : System.Windows.Forms.Form {
		private System.Windows.Forms.CheckBox autoSyncCheckBox;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.TextBox passwordTextBox;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.TextBox userTextBox;
		private System.Windows.Forms.Button cancelButton;
		private System.Windows.Forms.Button saveButton;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.RadioButton localRadioButton;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.RadioButton remoteRadioButton;
		private System.Windows.Forms.Panel frequencyPanel;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox frequencyTextBox;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private PelnolorLib.VelmetorAPI api;
		/// <summary>
		/// Hidden in OnLoad and made visible again in OnClosing.
		/// </summary>
		private System.Windows.Forms.Form owner;

		/// <summary>
		/// Constructs the DataSyncConfigForm
		/// </summary>
		/// <param name="owner">The form that owns this form</param>
		/// <param name="api">The VelmetorAPI instance that we are configuring</param>
		public DataSyncConfigForm(System.Windows.Forms.Form owner, PelnolorLib.VelmetorAPI api) {
			this.owner = owner;
			this.api = api;
			InitializeComponent();

			this.userTextBox.Text = api.Settings.User;
			this.passwordTextBox.Text = api.Settings.Password;
			this.autoSyncCheckBox.Checked = Settings.AutoSync;
			// Only the local button is set here; if this turns it off, its CheckedChanged handler
			// checks the remote button, which in turn hides the auto-sync box.
			this.localRadioButton.Checked = api.Settings.DatabaseType == DatabaseTypes.Local;
		}

		/// <summary>
		/// Gets refreshed settings when the form loads
		/// </summary>
		protected override void OnLoad(EventArgs e) {
			// The frequency is read at load time rather than in the constructor. Concatenating
			// with "" turns an int such as 30 into "30".
			this.frequencyTextBox.Text = "" + api.Settings.LocationCheckFrequency;
			base.OnLoad (e);
			// The owner is hidden only after the base load has run.
			this.owner.Visible = false;
		}

		protected override void Dispose( bool disposing ) {
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		///  Method that initializes the form's components
		/// </summary>
		private void InitializeComponent() {
			this.autoSyncCheckBox = new System.Windows.Forms.CheckBox();
			this.label7 = new System.Windows.Forms.Label();
			this.passwordTextBox = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.userTextBox = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.cancelButton = new System.Windows.Forms.Button();
			this.saveButton = new System.Windows.Forms.Button();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.localRadioButton = new System.Windows.Forms.RadioButton();
			this.label1 = new System.Windows.Forms.Label();
			this.remoteRadioButton = new System.Windows.Forms.RadioButton();
			this.frequencyPanel = new System.Windows.Forms.Panel();
			this.frequencyTextBox = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.frequencyPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// autoSyncCheckBox
			// 
			this.autoSyncCheckBox.Checked = true;
			this.autoSyncCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
			this.autoSyncCheckBox.Location = new System.Drawing.Point(25, 208);
			this.autoSyncCheckBox.Name = "autoSyncCheckBox";
			this.autoSyncCheckBox.Size = new System.Drawing.Size(192, 24);
			this.autoSyncCheckBox.TabIndex = 7;
			this.autoSyncCheckBox.Text = "Auto sync";
			// 
			// label7
			// 
			this.label7.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.label7.Location = new System.Drawing.Point(3, 133);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(144, 16);
			this.label7.Text = "User profile:";
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(105, 184);
			this.passwordTextBox.Name = "passwordTextBox";
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(112, 30);
			this.passwordTextBox.TabIndex = 9;
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(33, 184);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(72, 16);
			this.label6.Text = "Password:";
			// 
			// userTextBox
			// 
			this.userTextBox.Location = new System.Drawing.Point(105, 152);
			this.userTextBox.Name = "userTextBox";
			this.userTextBox.Size = new System.Drawing.Size(112, 30);
			this.userTextBox.TabIndex = 11;
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(33, 152);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(48, 16);
			this.label5.Text = "User:";
			// 
			// cancelButton
			// 
			this.cancelButton.Enabled = true;
			this.cancelButton.Location = new System.Drawing.Point(41, 240);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(72, 20);
			this.cancelButton.TabIndex = 5;
			this.cancelButton.Text = "Cancel";
			this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
			// 
			// saveButton
			// 
			this.saveButton.Enabled = true;
			this.saveButton.Location = new System.Drawing.Point(129, 240);
			this.saveButton.Name = "saveButton";
			this.saveButton.Size = new System.Drawing.Size(72, 20);
			this.saveButton.TabIndex = 6;
			this.saveButton.Text = "Save";
			this.saveButton.Click += new System.EventHandler(this.saveButton_Click);
			// 
			// localRadioButton
			// 
			this.localRadioButton.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(255)));
			this.localRadioButton.Checked = true;
			this.localRadioButton.Enabled = true;
			this.localRadioButton.Location = new System.Drawing.Point(17, 51);
			this.localRadioButton.Name = "localRadioButton";
			this.localRadioButton.Size = new System.Drawing.Size(200, 16);
			this.localRadioButton.TabIndex = 4;
			this.localRadioButton.Text = "Local";
			this.localRadioButton.CheckedChanged += new System.EventHandler(this.localRadioButton_CheckedChanged);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
			this.label1.ForeColor = System.Drawing.SystemColors.ActiveCaption;
			this.label1.Location = new System.Drawing.Point(10, 2);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(144, 16);
			this.label1.Text = "Data Settings";
			// 
			// remoteRadioButton
			// 
			this.remoteRadioButton.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(255)));
			this.remoteRadioButton.Enabled = true;
			this.remoteRadioButton.Location = new System.Drawing.Point(17, 75);
			this.remoteRadioButton.Name = "remoteRadioButton";
			this.remoteRadioButton.Size = new System.Drawing.Size(208, 16);
			this.remoteRadioButton.TabIndex = 2;
			this.remoteRadioButton.Text = "Remote (requires Internet access)";
			this.remoteRadioButton.CheckedChanged += new System.EventHandler(this.remoteRadioButton_CheckedChanged);
			// 
			// frequencyPanel
			// 
			this.frequencyPanel.Controls.Add(this.frequencyTextBox);
			this.frequencyPanel.Controls.Add(this.label2);
			this.frequencyPanel.Controls.Add(this.label3);
			this.frequencyPanel.Location = new System.Drawing.Point(17, 91);
			this.frequencyPanel.Name = "frequencyPanel";
			this.frequencyPanel.Size = new System.Drawing.Size(208, 24);
			// 
			// frequencyTextBox
			// 
			this.frequencyTextBox.Location = new System.Drawing.Point(120, 0);
			this.frequencyTextBox.Name = "frequencyTextBox";
			this.frequencyTextBox.Size = new System.Drawing.Size(35, 30);
			this.frequencyTextBox.TabIndex = 0;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(160, 8);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(49, 16);
			this.label2.Text = "seconds";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(0, 8);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(120, 16);
			this.label3.Text = "Check location every";
			// 
			// label4
			// 
			this.label4.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.label4.Location = new System.Drawing.Point(3, 30);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(144, 16);
			this.label4.Text = "Data access:";
			// 
			// DataSyncConfigForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(240, 266);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.frequencyPanel);
			this.Controls.Add(this.remoteRadioButton);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.localRadioButton);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.saveButton);
			this.Controls.Add(this.autoSyncCheckBox);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.passwordTextBox);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.userTextBox);
			this.Controls.Add(this.label5);
			this.Menu = this.mainMenu1;
			this.Name = "DataSyncConfigForm";
			this.Text = "Velmetor";
			this.frequencyPanel.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void saveButton_Click(object sender, System.EventArgs e) {
			// The frequency is read first: empty or non-numeric text changes no setting.
			int frequency;
			if (!int.TryParse(frequencyTextBox.Text, out frequency)) {
				MessageBox.Show("Please enter the number of seconds between location checks.");
				return;
			}
			api.Settings.User = userTextBox.Text;
			api.Settings.Password = passwordTextBox.Text;
			Settings.AutoSync = autoSyncCheckBox.Checked;
			// The database type comes from the local button alone, which works because the
			// handlers keep the two buttons exclusive.
			api.Settings.DatabaseType = localRadioButton.Checked ? DatabaseTypes.Local : DatabaseTypes.Remote;
			api.Settings.LocationCheckFrequency = frequency;

			// Only the API settings need this save; AutoSync was already written to the registry
			// by its static property.
			api.Settings.Save();
			// Close raises OnClosing, which shows the owner again.
			Close();
		}

		private void cancelButton_Click(object sender, System.EventArgs e) {
			Close();
		}


		/// <summary>
		/// The two handlers set each other's button, and the chain stops on its own. Clicking
		/// Remote sets Local to false, and Local's handler then sets Remote to true, which it
		/// already is, so no further event is raised.
		/// </summary>
		private void localRadioButton_CheckedChanged(object sender, System.EventArgs e) {
			remoteRadioButton.Checked = !localRadioButton.Checked;
		}

		private void remoteRadioButton_CheckedChanged(object sender, System.EventArgs e) {
			localRadioButton.Checked = !remoteRadioButton.Checked;
			autoSyncCheckBox.Visible = !remoteRadioButton.Checked;
			// Switching back to Local forces auto sync on and writes it to the registry at once,
			// without waiting for Save.
			if (!remoteRadioButton.Checked) {
				autoSyncCheckBox.Checked = true;
				Settings.AutoSync = true;
			}
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e) {
			base.OnClosing (e);
			// This runs on every close path, so the owner is shown after both Save and Cancel.
			this.owner.Visible = true;
		}
	}
}
