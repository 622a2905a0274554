using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Shown at start-up while no account is set: the user name and password of the Velmetor
	/// account. OK keeps them in the API settings; Skip leaves them empty.
	/// </summary>
	public class AccountSetupForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label userLabel;
		private System.Windows.Forms.TextBox userTextBox;
		private System.Windows.Forms.Label passwordLabel;
		private System.Windows.Forms.TextBox passwordTextBox;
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
			this.Menu = this.mainMenu1;
			this.Text = "Account Setup";

		}
		#endregion

		private void okMenuItem_Click(object sender, System.EventArgs e)
		{
			api.Settings.User = userTextBox.Text;
			api.Settings.Password = passwordTextBox.Text;
			api.Settings.Save();
			DialogResult = DialogResult.OK;
		}

		private void skipMenuItem_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}
	}
}
