/*
 * Edits the account kept in api.Settings on a small phone form. The constructor fills both boxes
 * from the settings, sets the fonts, and rescales the controls when the form is not 176 pixels
 * wide. Done sends the typed user name and password to api.Authenticate and passes the response to
 * ProcessAuthenticationGUIHelper. The dialog closes with OK only when the response says the
 * account was accepted.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Helpers;

namespace Velmetor.SP {
	/// <summary>
	/// The Velmetor account (user name and password) on the phone. Done checks the account with the
	/// server; the API settings keep it once accepted.
	/// </summary>
	public class AccountForm : System.Windows.Forms.Form {
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem doneMenuItem;
		private System.Windows.Forms.MenuItem cancelMenuItem;
		private System.Windows.Forms.Label userLabel;
		private System.Windows.Forms.TextBox userTextBox;
		private System.Windows.Forms.Label passwordLabel;
		private System.Windows.Forms.TextBox passwordTextBox;
		private PelnolorLib.VelmetorAPI api;

		public AccountForm(PelnolorLib.VelmetorAPI api) {
			InitializeComponent();
			this.api = api;
			userTextBox.Text = api.Settings.User;
			passwordTextBox.Text = api.Settings.Password;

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
			this.userLabel = new System.Windows.Forms.Label();
			this.userTextBox = new System.Windows.Forms.TextBox();
			this.passwordLabel = new System.Windows.Forms.Label();
			this.passwordTextBox = new System.Windows.Forms.TextBox();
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
			// userLabel
			// 
			this.userLabel.Location = new System.Drawing.Point(3, 3);
			this.userLabel.Name = "userLabel";
			this.userLabel.Size = new System.Drawing.Size(170, 18);
			this.userLabel.Text = "User name:";
			// 
			// userTextBox
			// 
			this.userTextBox.Location = new System.Drawing.Point(3, 23);
			this.userTextBox.Name = "userTextBox";
			this.userTextBox.Size = new System.Drawing.Size(170, 22);
			this.userTextBox.TabIndex = 0;
			// 
			// passwordLabel
			// 
			this.passwordLabel.Location = new System.Drawing.Point(3, 50);
			this.passwordLabel.Name = "passwordLabel";
			this.passwordLabel.Size = new System.Drawing.Size(170, 18);
			this.passwordLabel.Text = "Password:";
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(3, 70);
			this.passwordTextBox.Name = "passwordTextBox";
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(170, 22);
			this.passwordTextBox.TabIndex = 1;
			// 
			// AccountForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.userLabel);
			this.Controls.Add(this.userTextBox);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.passwordTextBox);
			this.Menu = this.mainMenu1;
			this.Name = "AccountForm";
			this.Text = "Account";
			this.ResumeLayout(false);

		}
		#endregion

		private void doneMenuItem_Click(object sender, System.EventArgs e) {
			AuthenticateResponse response = api.Authenticate(userTextBox.Text, passwordTextBox.Text);
			api.ProcessAuthenticationGUIHelper(response);
			// On a refused account DialogResult stays unset, so the modal form stays open for
			// another try.
			if (response.Authenticated)
				DialogResult = DialogResult.OK;
		}

		private void cancelMenuItem_Click(object sender, System.EventArgs e) {
			DialogResult = DialogResult.Cancel;
		}
	}
}
