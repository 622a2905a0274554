using System;
using System.Windows.Forms;
using Velmetor.Forms;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Setup wizard step 4: the virtual COM port through which other GPS programs share Velmetor's
	/// GPS; Next keeps it in the API settings.
	/// </summary>
	public class VirtualWizardForm : WizardForm
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ComboBox vportComboBox;
		private PelnolorLib.VelmetorAPI api;

		public VirtualWizardForm(PelnolorLib.VelmetorAPI api)
		{
			this.api = api;
			InitializeComponent();
			for (int i = 1; i <= 9; i++)
				vportComboBox.Items.Add("COM" + i + ":");
			vportComboBox.Text = api.Settings.VirtualPort;
		}

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.vportComboBox = new System.Windows.Forms.ComboBox();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 60);
			this.label1.Size = new System.Drawing.Size(208, 50);
			this.label1.Text = "Other GPS programs can use Velmetor's GPS through this port:";
			// 
			// vportComboBox
			// 
			this.vportComboBox.Location = new System.Drawing.Point(16, 112);
			this.vportComboBox.Size = new System.Drawing.Size(208, 22);
			// 
			// VirtualWizardForm
			// 
			this.stepLabel.Text = "Setup Wizard (4/6)";
			this.titleLabel.Text = "Virtual GPS port";
			this.Controls.Add(this.label1);
			this.Controls.Add(this.vportComboBox);
		}

		protected override void OnNext()
		{
			api.Settings.VirtualPort = vportComboBox.Text;
		}
	}
}
