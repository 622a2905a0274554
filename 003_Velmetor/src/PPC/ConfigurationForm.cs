/*
 * Edits the user name, password and GPS port kept in api.Settings. The constructor copies them
 * into the text boxes, Save copies them back and calls Settings.Save, and Cancel leaves the
 * settings untouched. The owner form is hidden from load until closing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using Velmetor;

namespace Velmetor.PPC {
	/// <summary>
	/// The Velmetor configuration: the account and the GPS port. Save keeps them in the API
	/// settings; the owner is hidden while the form is open.
	/// </summary>
	public class ConfigurationForm : System.Windows.Forms.Form {
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.Label userLabel;
		private System.Windows.Forms.TextBox userTextBox;
		private System.Windows.Forms.Label passwordLabel;
		private System.Windows.Forms.TextBox passwordTextBox;
		private System.Windows.Forms.Label gpsPortLabel;
		private System.Windows.Forms.TextBox gpsPortTextBox;
		private System.Windows.Forms.Button saveButton;
		private System.Windows.Forms.Button cancelButton;
		private PelnolorLib.VelmetorAPI api;
		private System.Windows.Forms.Form owner;

		/// <summary>
		/// InitializeComponent has to run before the settings are read in, because the text boxes
		/// are created there.
		/// </summary>
		public ConfigurationForm(System.Windows.Forms.Form owner, PelnolorLib.VelmetorAPI api) {
			this.owner = owner;
			this.api = api;
			InitializeComponent();

			this.userTextBox.Text = api.Settings.User;
			this.passwordTextBox.Text = api.Settings.Password;
			this.gpsPortTextBox.Text = api.Settings.GPSPort;
		}

		protected override void OnLoad(EventArgs e) {
			base.OnLoad (e);
			// Paired with OnClosing, which makes the owner visible again. owner must not be null
			// here.
			this.owner.Visible = false;
		}

		protected override void Dispose( bool disposing ) {
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent() {
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.userLabel = new System.Windows.Forms.Label();
			this.userTextBox = new System.Windows.Forms.TextBox();
			this.passwordLabel = new System.Windows.Forms.Label();
			this.passwordTextBox = new System.Windows.Forms.TextBox();
			this.gpsPortLabel = new System.Windows.Forms.Label();
			this.gpsPortTextBox = new System.Windows.Forms.TextBox();
			this.saveButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// userLabel
			// 
			this.userLabel.Location = new System.Drawing.Point(8, 8);
			this.userLabel.Name = "userLabel";
			this.userLabel.Size = new System.Drawing.Size(80, 20);
			this.userLabel.Text = "User name:";
			// 
			// userTextBox
			// 
			this.userTextBox.Location = new System.Drawing.Point(96, 8);
			this.userTextBox.Name = "userTextBox";
			this.userTextBox.Size = new System.Drawing.Size(136, 21);
			this.userTextBox.TabIndex = 0;
			// 
			// passwordLabel
			// 
			this.passwordLabel.Location = new System.Drawing.Point(8, 36);
			this.passwordLabel.Name = "passwordLabel";
			this.passwordLabel.Size = new System.Drawing.Size(80, 20);
			this.passwordLabel.Text = "Password:";
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(96, 36);
			this.passwordTextBox.Name = "passwordTextBox";
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(136, 21);
			this.passwordTextBox.TabIndex = 1;
			// 
			// gpsPortLabel
			// 
			this.gpsPortLabel.Location = new System.Drawing.Point(8, 64);
			this.gpsPortLabel.Name = "gpsPortLabel";
			this.gpsPortLabel.Size = new System.Drawing.Size(80, 20);
			this.gpsPortLabel.Text = "GPS port:";
			// 
			// gpsPortTextBox
			// 
			this.gpsPortTextBox.Location = new System.Drawing.Point(96, 64);
			this.gpsPortTextBox.Name = "gpsPortTextBox";
			this.gpsPortTextBox.Size = new System.Drawing.Size(136, 21);
			this.gpsPortTextBox.TabIndex = 2;
			// 
			// saveButton
			// 
			this.saveButton.Location = new System.Drawing.Point(88, 236);
			this.saveButton.Name = "saveButton";
			this.saveButton.Size = new System.Drawing.Size(72, 20);
			this.saveButton.TabIndex = 3;
			this.saveButton.Text = "Save";
			this.saveButton.Click += new System.EventHandler(this.saveButton_Click);
			// 
			// cancelButton
			// 
			this.cancelButton.Location = new System.Drawing.Point(164, 236);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(72, 20);
			this.cancelButton.TabIndex = 4;
			this.cancelButton.Text = "Cancel";
			this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
			// 
			// ConfigurationForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.userLabel);
			this.Controls.Add(this.userTextBox);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.passwordTextBox);
			this.Controls.Add(this.gpsPortLabel);
			this.Controls.Add(this.gpsPortTextBox);
			this.Controls.Add(this.saveButton);
			this.Controls.Add(this.cancelButton);
			this.Menu = this.mainMenu1;
			this.Name = "ConfigurationForm";
			this.Text = "Velmetor";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Settings change only here. Setting DialogResult on a form shown with ShowDialog ends the
		/// dialog, and OnClosing then brings the owner back.
		/// </summary>
		private void saveButton_Click(object sender, System.EventArgs e) {
			api.Settings.User = userTextBox.Text;
			api.Settings.Password = passwordTextBox.Text;
			api.Settings.GPSPort = gpsPortTextBox.Text;
			api.Settings.Save();
			DialogResult = DialogResult.OK;
		}

		private void cancelButton_Click(object sender, System.EventArgs e) {
			DialogResult = DialogResult.Cancel;
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e) {
			base.OnClosing (e);
			this.owner.Visible = true;
		}
	}
}
