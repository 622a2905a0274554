using System;
using System.Collections;
using System.Windows.Forms;
using PelnolorLib.Helpers;
using Velmetor.Forms;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Setup wizard step 4: the virtual COM port through which other GPS programs share Velmetor's
	/// GPS, chosen as in the port settings (PortHelper); Next keeps it in the API settings.
	/// </summary>
	public class VirtualWizardForm : WizardForm
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label outputCOMPortLabel;
		private System.Windows.Forms.ComboBox vportComboBox;
		private PelnolorLib.VelmetorAPI api;

		public VirtualWizardForm(PelnolorLib.VelmetorAPI api)
		{
			this.api = api;
			InitializeComponent();
			// The free port numbers (or the physical ports, when output goes to one); the saved
			// VirtualPort is selected.
			ArrayList ports = PortHelper.ListPorts();
			PortHelper.ChangeOutputType(api, api.Settings.UsePhysicalOutputPort, outputCOMPortLabel, vportComboBox, ports);
		}

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.outputCOMPortLabel = new System.Windows.Forms.Label();
			this.vportComboBox = new System.Windows.Forms.ComboBox();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 60);
			this.label1.Size = new System.Drawing.Size(208, 50);
			this.label1.Text = "Other GPS programs can use Velmetor's GPS through this port:";
			// 
			// outputCOMPortLabel
			// 
			this.outputCOMPortLabel.Location = new System.Drawing.Point(16, 112);
			this.outputCOMPortLabel.Size = new System.Drawing.Size(208, 20);
			// 
			// vportComboBox
			// 
			this.vportComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.vportComboBox.Location = new System.Drawing.Point(16, 132);
			this.vportComboBox.Size = new System.Drawing.Size(208, 22);
			// 
			// VirtualWizardForm
			// 
			this.stepLabel.Text = "Setup Wizard (4/6)";
			this.titleLabel.Text = "Virtual GPS port";
			this.Controls.Add(this.label1);
			this.Controls.Add(this.outputCOMPortLabel);
			this.Controls.Add(this.vportComboBox);
		}

		protected override bool OnNext()
		{
			// With no selection the previous port is kept.
			ComPortDetails pd = (ComPortDetails)vportComboBox.SelectedItem;
			if (pd != null)
				api.Settings.VirtualPort = pd.Name;
			return true;
		}
	}
}
