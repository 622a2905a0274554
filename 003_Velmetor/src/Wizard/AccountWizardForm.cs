using System;
using System.Windows.Forms;
using Velmetor.Forms;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Setup wizard step 5: the Velmetor account; Next keeps it in the API settings.
	/// </summary>
	public class AccountWizardForm : WizardForm
	{
		private System.Windows.Forms.Label userLabel;
		private System.Windows.Forms.TextBox userTextBox;
		private System.Windows.Forms.Label passwordLabel;
		private System.Windows.Forms.TextBox passwordTextBox;
		private PelnolorLib.VelmetorAPI api;

		public AccountWizardForm(PelnolorLib.VelmetorAPI api)
		{
			this.api = api;
			InitializeComponent();
			userTextBox.Text = api.Settings.User;
			passwordTextBox.Text = api.Settings.Password;
		}

		private void InitializeComponent()
		{
			this.userLabel = new System.Windows.Forms.Label();
			this.userTextBox = new System.Windows.Forms.TextBox();
			this.passwordLabel = new System.Windows.Forms.Label();
			this.passwordTextBox = new System.Windows.Forms.TextBox();
			// 
			// userLabel
			// 
			this.userLabel.Location = new System.Drawing.Point(16, 60);
			this.userLabel.Size = new System.Drawing.Size(208, 20);
			this.userLabel.Text = "User name:";
			// 
			// userTextBox
			// 
			this.userTextBox.Location = new System.Drawing.Point(16, 80);
			this.userTextBox.Size = new System.Drawing.Size(208, 21);
			// 
			// passwordLabel
			// 
			this.passwordLabel.Location = new System.Drawing.Point(16, 110);
			this.passwordLabel.Size = new System.Drawing.Size(208, 20);
			this.passwordLabel.Text = "Password:";
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(16, 130);
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(208, 21);
			// 
			// AccountWizardForm
			// 
			this.stepLabel.Text = "Setup Wizard (5/6)";
			this.titleLabel.Text = "Velmetor account";
			this.Controls.Add(this.userLabel);
			this.Controls.Add(this.userTextBox);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.passwordTextBox);
		}

		protected override void OnNext()
		{
			api.Settings.User = userTextBox.Text;
			api.Settings.Password = passwordTextBox.Text;
		}
	}
}
