/*
 * Lets the user pick the GPS serial port and baud rate by hand. The constructor lists the ports
 * from PortHelper.ListPorts, preselects the one whose Name equals api.Settings.GPSPort, and
 * preselects the stored baud rate. OnNext copies any selections back into api.Settings and returns
 * true.
 */
using System;
using System.Windows.Forms;
using PelnolorLib.Helpers;
using Velmetor.Forms;

namespace Velmetor.Wizard
{
	/// <summary>
	/// Setup wizard step 3: the GPS port and baud rate chosen by hand; Next keeps them in the API
	/// settings.
	/// </summary>
	public class ManualGPSWizardForm : WizardForm
	{
		private System.Windows.Forms.Label portLabel;
		private System.Windows.Forms.ComboBox portComboBox;
		private System.Windows.Forms.Label baudLabel;
		private System.Windows.Forms.ComboBox baudComboBox;
		private PelnolorLib.VelmetorAPI api;

		public ManualGPSWizardForm(PelnolorLib.VelmetorAPI api)
		{
			this.api = api;
			InitializeComponent();
			// The device's serial ports, as the port settings list them; the saved ones are selected.
			foreach (ComPortDetails p in PortHelper.ListPorts())
			{
				portComboBox.Items.Add(p);
				if (p.Name == api.Settings.GPSPort)
					portComboBox.SelectedItem = p;
			}
			// A match happens only when BaudRate equals one of the six listed strings, such as
			// "9600". Any other value leaves the box unselected, and OnNext then keeps the stored
			// rate.
			baudComboBox.SelectedItem = api.Settings.BaudRate;
		}

		private void InitializeComponent()
		{
			this.portLabel = new System.Windows.Forms.Label();
			this.portComboBox = new System.Windows.Forms.ComboBox();
			this.baudLabel = new System.Windows.Forms.Label();
			this.baudComboBox = new System.Windows.Forms.ComboBox();
			// 
			// portLabel
			// 
			this.portLabel.Location = new System.Drawing.Point(16, 60);
			this.portLabel.Size = new System.Drawing.Size(208, 20);
			this.portLabel.Text = "GPS port:";
			// 
			// portComboBox
			// 
			this.portComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.portComboBox.Location = new System.Drawing.Point(16, 80);
			this.portComboBox.Size = new System.Drawing.Size(208, 22);
			// 
			// baudLabel
			// 
			this.baudLabel.Location = new System.Drawing.Point(16, 110);
			this.baudLabel.Size = new System.Drawing.Size(208, 20);
			this.baudLabel.Text = "Baud rate:";
			// 
			// baudComboBox
			// 
			this.baudComboBox.Items.Add("4800");
			this.baudComboBox.Items.Add("9600");
			this.baudComboBox.Items.Add("19200");
			this.baudComboBox.Items.Add("38400");
			this.baudComboBox.Items.Add("57600");
			this.baudComboBox.Items.Add("115200");
			this.baudComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.baudComboBox.Location = new System.Drawing.Point(16, 130);
			this.baudComboBox.Size = new System.Drawing.Size(208, 22);
			// 
			// ManualGPSWizardForm
			// 
			this.stepLabel.Text = "Setup Wizard (3/6)";
			this.titleLabel.Text = "GPS manual configuration";
			this.Controls.Add(this.portLabel);
			this.Controls.Add(this.portComboBox);
			this.Controls.Add(this.baudLabel);
			this.Controls.Add(this.baudComboBox);
		}

		protected override bool OnNext()
		{
			// With no selection the previous values are kept.
			if (portComboBox.SelectedItem != null)
				api.Settings.GPSPort = ((ComPortDetails)portComboBox.SelectedItem).Name;
			if (baudComboBox.SelectedItem != null)
				api.Settings.BaudRate = baudComboBox.SelectedItem.ToString();
			return true;
		}
	}
}
