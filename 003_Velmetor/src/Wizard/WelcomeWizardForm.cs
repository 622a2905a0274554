/*
 * Shows the first wizard page: a welcome text, labelled step 1 of 6, with the back menu item
 * relabelled Cancel.
 */
using System;
using System.Windows.Forms;
using Velmetor.Forms;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Setup wizard step 1: welcome. Back here leaves the wizard.
	/// </summary>
	public class WelcomeWizardForm : WizardForm
	{
		private System.Windows.Forms.Label label1;

		public WelcomeWizardForm()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 60);
			this.label1.Size = new System.Drawing.Size(216, 120);
			this.label1.Text = "Welcome to Velmetor.\r\n\r\nThis wizard sets up your GPS, the virtual GPS port for " +
				"other programs and your Velmetor account.";
			// 
			// WelcomeWizardForm
			// 
			this.stepLabel.Text = "Setup Wizard (1/6)";
			this.titleLabel.Text = "Welcome";
			this.backMenuItem.Text = "Cancel";
			this.Controls.Add(this.label1);
		}
	}
}
