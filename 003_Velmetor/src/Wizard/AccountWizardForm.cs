/*
 * A setup wizard step that checks or creates the account when the user moves on. The constructor
 * loads the stored user name and password and ticks "create" only when no user name is stored.
 * OnNext returns true at once for an empty user name. Otherwise it calls CreateAccount or
 * Authenticate, passes the response to ProcessAuthenticationGUIHelper, and returns the response's
 * Authenticated flag.
 */
using System;
using System.Windows.Forms;
using PelnolorLib;
using Velmetor.Forms;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Setup wizard step 5: the Velmetor account, an existing one or a new one with its e-mail and
	/// phone number, as in the account setup. Next creates or checks it with the server, which the
	/// API settings then keep; a refused account keeps the step open. Next with no user name goes on
	/// without an account.
	/// </summary>
	public class AccountWizardForm : WizardForm
	{
		private System.Windows.Forms.Label userLabel;
		private System.Windows.Forms.TextBox userTextBox;
		private System.Windows.Forms.Label passwordLabel;
		private System.Windows.Forms.TextBox passwordTextBox;
		private System.Windows.Forms.CheckBox newAccountCheckBox;
		private System.Windows.Forms.Label emailLabel;
		private System.Windows.Forms.TextBox emailTextBox;
		private System.Windows.Forms.Label phoneLabel;
		private System.Windows.Forms.TextBox phoneTextBox;
		private PelnolorLib.VelmetorAPI api;

		public AccountWizardForm(PelnolorLib.VelmetorAPI api)
		{
			this.api = api;
			InitializeComponent();
			userTextBox.Text = api.Settings.User;
			passwordTextBox.Text = api.Settings.Password;
			// A device that already has an account checks it rather than creating one.
			newAccountCheckBox.Checked = api.Settings.User == "";
		}

		private void InitializeComponent()
		{
			this.userLabel = new System.Windows.Forms.Label();
			this.userTextBox = new System.Windows.Forms.TextBox();
			this.passwordLabel = new System.Windows.Forms.Label();
			this.passwordTextBox = new System.Windows.Forms.TextBox();
			this.newAccountCheckBox = new System.Windows.Forms.CheckBox();
			this.emailLabel = new System.Windows.Forms.Label();
			this.emailTextBox = new System.Windows.Forms.TextBox();
			this.phoneLabel = new System.Windows.Forms.Label();
			this.phoneTextBox = new System.Windows.Forms.TextBox();
			// 
			// userLabel
			// 
			this.userLabel.Location = new System.Drawing.Point(16, 56);
			this.userLabel.Size = new System.Drawing.Size(208, 20);
			this.userLabel.Text = "User name:";
			// 
			// userTextBox
			// 
			this.userTextBox.Location = new System.Drawing.Point(16, 76);
			this.userTextBox.Size = new System.Drawing.Size(208, 21);
			this.userTextBox.TabIndex = 0;
			// 
			// passwordLabel
			// 
			this.passwordLabel.Location = new System.Drawing.Point(16, 102);
			this.passwordLabel.Size = new System.Drawing.Size(208, 20);
			this.passwordLabel.Text = "Password:";
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(16, 122);
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(208, 21);
			this.passwordTextBox.TabIndex = 1;
			// 
			// newAccountCheckBox
			// 
			this.newAccountCheckBox.Location = new System.Drawing.Point(16, 150);
			this.newAccountCheckBox.Size = new System.Drawing.Size(208, 20);
			this.newAccountCheckBox.TabIndex = 2;
			this.newAccountCheckBox.Text = "Create a new account";
			this.newAccountCheckBox.CheckedChanged += new System.EventHandler(this.newAccountCheckBox_CheckedChanged);
			// 
			// emailLabel
			// 
			this.emailLabel.Location = new System.Drawing.Point(16, 176);
			this.emailLabel.Size = new System.Drawing.Size(64, 20);
			this.emailLabel.Text = "E-mail:";
			// 
			// emailTextBox
			// 
			this.emailTextBox.Location = new System.Drawing.Point(80, 174);
			this.emailTextBox.Size = new System.Drawing.Size(144, 21);
			this.emailTextBox.TabIndex = 3;
			// 
			// phoneLabel
			// 
			this.phoneLabel.Location = new System.Drawing.Point(16, 202);
			this.phoneLabel.Size = new System.Drawing.Size(64, 20);
			this.phoneLabel.Text = "Phone:";
			// 
			// phoneTextBox
			// 
			this.phoneTextBox.Location = new System.Drawing.Point(80, 200);
			this.phoneTextBox.Size = new System.Drawing.Size(144, 21);
			this.phoneTextBox.TabIndex = 4;
			// 
			// AccountWizardForm
			// 
			this.stepLabel.Text = "Setup Wizard (5/6)";
			this.titleLabel.Text = "Velmetor account";
			this.Controls.Add(this.userLabel);
			this.Controls.Add(this.userTextBox);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.passwordTextBox);
			this.Controls.Add(this.newAccountCheckBox);
			this.Controls.Add(this.emailLabel);
			this.Controls.Add(this.emailTextBox);
			this.Controls.Add(this.phoneLabel);
			this.Controls.Add(this.phoneTextBox);
		}

		protected override bool OnNext()
		{
			// An empty user name makes no API call, so the password, e-mail and phone are ignored.
			if (userTextBox.Text == "")
				return true;
			AuthenticateResponse response = newAccountCheckBox.Checked
				? api.CreateAccount(userTextBox.Text, passwordTextBox.Text, emailTextBox.Text, phoneTextBox.Text)
				: api.Authenticate(userTextBox.Text, passwordTextBox.Text);
			// A refused account keeps the step open.
			api.ProcessAuthenticationGUIHelper(response);
			return response.Authenticated;
		}

		private void newAccountCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			// Both boxes follow the check box, and OnNext reads them only when it creates an
			// account.
			emailTextBox.Enabled = phoneTextBox.Enabled = newAccountCheckBox.Checked;
		}
	}
}
