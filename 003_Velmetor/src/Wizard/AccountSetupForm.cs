/*
 * Collects the account at start-up. The boxes start with any user name and password already held
 * in api.Settings. A check box, checked at first, chooses between creating an account with e-mail
 * and phone and checking an existing one. OK calls CreateAccount or Authenticate to match and
 * passes the response to ProcessAuthenticationGUIHelper. The form closes with OK only when the
 * response says Authenticated; Skip closes with Cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Shown at start-up while no account is set: the user name and password of the Velmetor
	/// account, or a new account with its e-mail and phone number (given to buddies). OK creates or
	/// checks the account with the server, which the API settings then keep; Skip leaves them empty.
	/// </summary>
	public class AccountSetupForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label userLabel;
		private System.Windows.Forms.TextBox userTextBox;
		private System.Windows.Forms.Label passwordLabel;
		private System.Windows.Forms.TextBox passwordTextBox;
		private System.Windows.Forms.CheckBox newAccountCheckBox;
		private System.Windows.Forms.Panel newAccountPanel;
		private System.Windows.Forms.Label emailLabel;
		private System.Windows.Forms.TextBox emailTextBox;
		private System.Windows.Forms.Label phoneLabel;
		private System.Windows.Forms.TextBox phoneTextBox;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem okMenuItem;
		private System.Windows.Forms.MenuItem skipMenuItem;
		private PelnolorLib.VelmetorAPI api;

		public AccountSetupForm(PelnolorLib.VelmetorAPI api)
		{
			this.api = api;
			InitializeComponent();
			userTextBox.Text = api.Settings.User;
			passwordTextBox.Text = api.Settings.Password;
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.userLabel = new System.Windows.Forms.Label();
			this.userTextBox = new System.Windows.Forms.TextBox();
			this.passwordLabel = new System.Windows.Forms.Label();
			this.passwordTextBox = new System.Windows.Forms.TextBox();
			this.newAccountCheckBox = new System.Windows.Forms.CheckBox();
			this.newAccountPanel = new System.Windows.Forms.Panel();
			this.emailLabel = new System.Windows.Forms.Label();
			this.emailTextBox = new System.Windows.Forms.TextBox();
			this.phoneLabel = new System.Windows.Forms.Label();
			this.phoneTextBox = new System.Windows.Forms.TextBox();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.okMenuItem = new System.Windows.Forms.MenuItem();
			this.skipMenuItem = new System.Windows.Forms.MenuItem();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Size = new System.Drawing.Size(224, 48);
			this.label1.Text = "Enter your Velmetor account to see your buddies and to be seen by them.";
			// 
			// userLabel
			// 
			this.userLabel.Location = new System.Drawing.Point(8, 60);
			this.userLabel.Size = new System.Drawing.Size(224, 20);
			this.userLabel.Text = "User name:";
			// 
			// userTextBox
			// 
			this.userTextBox.Location = new System.Drawing.Point(8, 80);
			this.userTextBox.Size = new System.Drawing.Size(224, 21);
			this.userTextBox.TabIndex = 0;
			// 
			// passwordLabel
			// 
			this.passwordLabel.Location = new System.Drawing.Point(8, 110);
			this.passwordLabel.Size = new System.Drawing.Size(224, 20);
			this.passwordLabel.Text = "Password:";
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(8, 130);
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(224, 21);
			this.passwordTextBox.TabIndex = 1;
			// 
			// newAccountCheckBox
			// 
			this.newAccountCheckBox.Checked = true;
			this.newAccountCheckBox.Location = new System.Drawing.Point(8, 156);
			this.newAccountCheckBox.Size = new System.Drawing.Size(224, 20);
			this.newAccountCheckBox.TabIndex = 2;
			this.newAccountCheckBox.Text = "Create a new account";
			this.newAccountCheckBox.CheckStateChanged += new System.EventHandler(this.newAccountCheckBox_CheckStateChanged);
			// 
			// newAccountPanel
			// 
			this.newAccountPanel.Controls.Add(this.emailLabel);
			this.newAccountPanel.Controls.Add(this.emailTextBox);
			this.newAccountPanel.Controls.Add(this.phoneLabel);
			this.newAccountPanel.Controls.Add(this.phoneTextBox);
			this.newAccountPanel.Location = new System.Drawing.Point(0, 176);
			this.newAccountPanel.Size = new System.Drawing.Size(240, 56);
			// 
			// emailLabel
			// 
			this.emailLabel.Location = new System.Drawing.Point(8, 4);
			this.emailLabel.Size = new System.Drawing.Size(80, 20);
			this.emailLabel.Text = "E-mail:";
			// 
			// emailTextBox
			// 
			this.emailTextBox.Location = new System.Drawing.Point(88, 2);
			this.emailTextBox.Size = new System.Drawing.Size(144, 21);
			this.emailTextBox.TabIndex = 3;
			// 
			// phoneLabel
			// 
			this.phoneLabel.Location = new System.Drawing.Point(8, 30);
			this.phoneLabel.Size = new System.Drawing.Size(80, 20);
			this.phoneLabel.Text = "Phone:";
			// 
			// phoneTextBox
			// 
			this.phoneTextBox.Location = new System.Drawing.Point(88, 28);
			this.phoneTextBox.Size = new System.Drawing.Size(144, 21);
			this.phoneTextBox.TabIndex = 4;
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.skipMenuItem);
			this.mainMenu1.MenuItems.Add(this.okMenuItem);
			// 
			// skipMenuItem
			// 
			this.skipMenuItem.Text = "Skip";
			this.skipMenuItem.Click += new System.EventHandler(this.skipMenuItem_Click);
			// 
			// okMenuItem
			// 
			this.okMenuItem.Text = "OK";
			this.okMenuItem.Click += new System.EventHandler(this.okMenuItem_Click);
			// 
			// AccountSetupForm
			// 
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.userLabel);
			this.Controls.Add(this.userTextBox);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.passwordTextBox);
			this.Controls.Add(this.newAccountCheckBox);
			this.Controls.Add(this.newAccountPanel);
			this.Menu = this.mainMenu1;
			this.Text = "Account Setup";

		}
		#endregion

		private void okMenuItem_Click(object sender, System.EventArgs e)
		{
			// The e-mail and phone boxes are read only in the create branch. The choice follows
			// the check box alone, not whether the panel is enabled.
			AuthenticateResponse response = newAccountCheckBox.Checked
				? api.CreateAccount(userTextBox.Text, passwordTextBox.Text, emailTextBox.Text, phoneTextBox.Text)
				: api.Authenticate(userTextBox.Text, passwordTextBox.Text);
			api.ProcessAuthenticationGUIHelper(response);
			if (response.Authenticated)
				DialogResult = DialogResult.OK;
		}

		private void newAccountCheckBox_CheckStateChanged(object sender, System.EventArgs e)
		{
			// Disabling the panel turns off the e-mail and phone boxes together. The panel starts
			// enabled, which matches the check box's initial checked state, because Checked is set
			// before this handler is attached.
			newAccountPanel.Enabled = newAccountCheckBox.Checked;
		}

		private void skipMenuItem_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}
	}
}
