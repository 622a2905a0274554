using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Velmetor.Wizard;

namespace Velmetor.Forms
{
	/// <summary>
	/// Base of the setup wizard's steps: the "Setup Wizard (n/6)" heading, a title, and the Back
	/// and Next menu. The step closes only through that menu, with WizardOption telling which.
	/// </summary>
	public class WizardForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// What Wizard.Run compares a step's WizardOption with: Cancel goes one step back.
		/// </summary>
		public static class WizardResult
		{
			public const WizardOption Cancel = WizardOption.Back;
		}

		protected System.Windows.Forms.Label stepLabel;
		protected System.Windows.Forms.Label titleLabel;
		private System.Windows.Forms.MainMenu mainMenu1;
		protected System.Windows.Forms.MenuItem backMenuItem;
		protected System.Windows.Forms.MenuItem nextMenuItem;
		public WizardOption WizardOption = WizardOption.Back;
		private bool reallyClose = false;

		public WizardForm()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.stepLabel = new System.Windows.Forms.Label();
			this.titleLabel = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.backMenuItem = new System.Windows.Forms.MenuItem();
			this.nextMenuItem = new System.Windows.Forms.MenuItem();
			// 
			// stepLabel
			// 
			this.stepLabel.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
			this.stepLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption;
			this.stepLabel.Location = new System.Drawing.Point(16, 4);
			this.stepLabel.Size = new System.Drawing.Size(208, 20);
			this.stepLabel.Text = "Setup Wizard";
			// 
			// titleLabel
			// 
			this.titleLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.titleLabel.Location = new System.Drawing.Point(3, 30);
			this.titleLabel.Size = new System.Drawing.Size(221, 20);
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.backMenuItem);
			this.mainMenu1.MenuItems.Add(this.nextMenuItem);
			// 
			// backMenuItem
			// 
			this.backMenuItem.Text = "Back";
			this.backMenuItem.Click += new System.EventHandler(this.backMenuItem_Click);
			// 
			// nextMenuItem
			// 
			this.nextMenuItem.Text = "Next";
			this.nextMenuItem.Click += new System.EventHandler(this.nextMenuItem_Click);
			// 
			// WizardForm
			// 
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.ControlBox = false;
			this.Controls.Add(this.titleLabel);
			this.Controls.Add(this.stepLabel);
			this.Menu = this.mainMenu1;
			this.Text = "Velmetor";

		}
		#endregion

		/// <summary>
		/// Called before the step closes with Next; a step keeps its values here, or returns false
		/// to stay open.
		/// </summary>
		protected virtual bool OnNext()
		{
			return true;
		}

		private void backMenuItem_Click(object sender, System.EventArgs e)
		{
			WizardOption = WizardOption.Back;
			reallyClose = true;
			Close();
		}

		private void nextMenuItem_Click(object sender, System.EventArgs e)
		{
			if (!OnNext())
				return;
			WizardOption = WizardOption.Next;
			reallyClose = true;
			Close();
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			// Closing is blocked unless Back or Next set reallyClose first.
			e.Cancel = !reallyClose;
			base.OnClosing(e);
		}
	}
}
