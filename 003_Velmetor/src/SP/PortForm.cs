/*
 * Edits the GPS input and output port settings held on the API object's Settings. OnLoad reads the
 * available serial ports, fills the GPS list behind two fixed entries, and shows the saved
 * choices. Most control and menu handlers write each change into api.Settings as soon as it is
 * made. Choosing the Bluetooth entry swaps the baud-rate box for a device label and a Choose link,
 * which opens a device picker. Done stops the API, stores the selected GPS port, saves the
 * settings and starts the API again before closing.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using PelnolorLib.Helpers;

namespace Velmetor.SP
{
	public class PortForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.Label outputCOMPortLabel;
		private System.Windows.Forms.ComboBox vportComboBox;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem usePhysicalMenuItem;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem loadAsDeviceMenuItem;
		/// <summary>
		/// Serial ports read once in OnLoad, then handed again to PortHelper.ChangeOutputType each
		/// time the physical-output item is toggled, so the list is not reread.
		/// </summary>
		private System.Collections.ArrayList ports;
		private System.Windows.Forms.ComboBox baudComboBox;
		private System.Windows.Forms.Label baudLabel;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ComboBox gpsPortComboBox;
		private System.Windows.Forms.MenuItem autoStartMenuItem;
		private System.Windows.Forms.Label btDeviceLabel;
		private PelnolorLib.LinkLabel btChooseLabel;
		private PelnolorLib.VelmetorAPI api;

		public PortForm(PelnolorLib.VelmetorAPI api)
		{
			this.api = api;
			InitializeComponent();

			Tools.SetFontsSP(this);

			// Any width other than 176 rescales the controls through Scaler; at 176 the designer
			// layout is used as it is.
			if (this.Width != 176)
			{
				Scaler.ResizeForVGA(this.Controls);

			}

		}

		
		protected override void OnLoad(EventArgs e)
		{
			ports = PortHelper.ListPorts();

			gpsPortComboBox.Items.Clear();
			// The two fixed entries sit at indices 0 and 1, ahead of the real ports; chooseBT
			// falls back to index 0 when no device is picked.
			gpsPortComboBox.Items.Add(new ComPortDetails("NO GPS", "Velmetor Virtual GPS"));
			gpsPortComboBox.Items.Add(new ComPortDetails("Bluetooth", "Direct connection"));

			foreach(ComPortDetails p in ports)
				gpsPortComboBox.Items.Add(p);

			// The saved rate is matched against the string items. Setting it raises
			// baudComboBox_SelectedIndexChanged, which writes the same value back.
			baudComboBox.SelectedItem = api.Settings.BaudRate;

			// Matches on Name only. When no entry equals the saved port, nothing is selected, and
			// Done then leaves GPSPort unchanged because SelectedItem is null. Selecting
			// "Bluetooth" here also raises gpsPortComboBox_SelectedIndexChanged, so the Bluetooth
			// controls already show on load.
			foreach(ComPortDetails p in gpsPortComboBox.Items)
			{
				if (p.Name == api.Settings.GPSPort)
				{
					gpsPortComboBox.SelectedItem = p;
					break;
				}
			}

			usePhysicalMenuItem.Checked = api.Settings.UsePhysicalOutputPort;
			PortHelper.ChangeOutputType(api, usePhysicalMenuItem.Checked, outputCOMPortLabel, vportComboBox, ports);
			loadAsDeviceMenuItem.Checked = api.Settings.LoadVPortAsDevice;
			autoStartMenuItem.Checked = Settings.AutoStart;
			btDeviceLabel.Text = api.Settings.BluetoothDeviceName;
	

			base.OnLoad (e);
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.usePhysicalMenuItem = new System.Windows.Forms.MenuItem();
			this.loadAsDeviceMenuItem = new System.Windows.Forms.MenuItem();
			this.autoStartMenuItem = new System.Windows.Forms.MenuItem();
			this.outputCOMPortLabel = new System.Windows.Forms.Label();
			this.vportComboBox = new System.Windows.Forms.ComboBox();
			this.baudComboBox = new System.Windows.Forms.ComboBox();
			this.baudLabel = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.gpsPortComboBox = new System.Windows.Forms.ComboBox();
			this.btDeviceLabel = new System.Windows.Forms.Label();
			this.btChooseLabel = new PelnolorLib.LinkLabel();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			this.mainMenu1.MenuItems.Add(this.menuItem2);
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "Done";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.MenuItems.Add(this.usePhysicalMenuItem);
			this.menuItem2.MenuItems.Add(this.loadAsDeviceMenuItem);
			this.menuItem2.MenuItems.Add(this.autoStartMenuItem);
			this.menuItem2.Text = "Advanced";
			// 
			// usePhysicalMenuItem
			// 
			this.usePhysicalMenuItem.Text = "Use Physical Output Port";
			this.usePhysicalMenuItem.Click += new System.EventHandler(this.usePhysicalMenuItem_Click);
			// 
			// loadAsDeviceMenuItem
			// 
			this.loadAsDeviceMenuItem.Text = "Load Output Port as Device";
			this.loadAsDeviceMenuItem.Click += new System.EventHandler(this.loadAsDeviceMenuItem_Click);
			// 
			// autoStartMenuItem
			// 
			this.autoStartMenuItem.Text = "Auto Start";
			this.autoStartMenuItem.Click += new System.EventHandler(this.autoStartMenuItem_Click);
			// 
			// outputCOMPortLabel
			// 
			this.outputCOMPortLabel.Location = new System.Drawing.Point(2, 92);
			this.outputCOMPortLabel.Name = "outputCOMPortLabel";
			this.outputCOMPortLabel.Size = new System.Drawing.Size(170, 18);
			this.outputCOMPortLabel.Text = "Output Virtual Port:";
			this.outputCOMPortLabel.ParentChanged += new System.EventHandler(this.outputCOMPortLabel_ParentChanged);
			// 
			// vportComboBox
			// 
			this.vportComboBox.Location = new System.Drawing.Point(2, 112);
			this.vportComboBox.Name = "vportComboBox";
			this.vportComboBox.Size = new System.Drawing.Size(170, 22);
			this.vportComboBox.TabIndex = 3;
			this.vportComboBox.SelectedIndexChanged += new System.EventHandler(this.vportComboBox_SelectedIndexChanged);
			// 
			// baudComboBox
			// 
			this.baudComboBox.Items.Add("2400");
			this.baudComboBox.Items.Add("4800");
			this.baudComboBox.Items.Add("9600");
			this.baudComboBox.Items.Add("14400");
			this.baudComboBox.Items.Add("19200");
			this.baudComboBox.Items.Add("38400");
			this.baudComboBox.Items.Add("56000");
			this.baudComboBox.Items.Add("57600");
			this.baudComboBox.Items.Add("115200");
			this.baudComboBox.Location = new System.Drawing.Point(2, 67);
			this.baudComboBox.Name = "baudComboBox";
			this.baudComboBox.Size = new System.Drawing.Size(170, 22);
			this.baudComboBox.TabIndex = 1;
			this.baudComboBox.SelectedIndexChanged += new System.EventHandler(this.baudComboBox_SelectedIndexChanged);
			// 
			// baudLabel
			// 
			this.baudLabel.Location = new System.Drawing.Point(2, 47);
			this.baudLabel.Name = "baudLabel";
			this.baudLabel.Size = new System.Drawing.Size(170, 18);
			this.baudLabel.Text = "GPS Baud Rate:";
			this.baudLabel.ParentChanged += new System.EventHandler(this.baudLabel_ParentChanged);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(2, 2);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(170, 18);
			this.label2.Text = "GPS:";
			this.label2.ParentChanged += new System.EventHandler(this.label2_ParentChanged);
			// 
			// gpsPortComboBox
			// 
			this.gpsPortComboBox.Location = new System.Drawing.Point(2, 22);
			this.gpsPortComboBox.Name = "gpsPortComboBox";
			this.gpsPortComboBox.Size = new System.Drawing.Size(170, 22);
			this.gpsPortComboBox.TabIndex = 0;
			this.gpsPortComboBox.SelectedIndexChanged += new System.EventHandler(this.gpsPortComboBox_SelectedIndexChanged);
			// 
			// btDeviceLabel
			// 
			this.btDeviceLabel.Location = new System.Drawing.Point(3, 69);
			this.btDeviceLabel.Name = "btDeviceLabel";
			this.btDeviceLabel.Size = new System.Drawing.Size(111, 20);
			this.btDeviceLabel.Text = "label1";
			this.btDeviceLabel.Visible = false;
			// 
			// btChooseLabel
			// 
			this.btChooseLabel.Location = new System.Drawing.Point(120, 69);
			this.btChooseLabel.Name = "btChooseLabel";
			this.btChooseLabel.Size = new System.Drawing.Size(52, 20);
			this.btChooseLabel.TabIndex = 2;
			this.btChooseLabel.Text = "Choose";
			this.btChooseLabel.Visible = false;
			this.btChooseLabel.Click += new System.EventHandler(this.btChooseLabel_Click);
			// 
			// PortForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(240, 266);
			this.Controls.Add(this.gpsPortComboBox);
			this.Controls.Add(this.baudComboBox);
			this.Controls.Add(this.btChooseLabel);
			this.Controls.Add(this.vportComboBox);
			this.Controls.Add(this.btDeviceLabel);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.baudLabel);
			this.Controls.Add(this.outputCOMPortLabel);
			this.Menu = this.mainMenu1;
			this.Name = "PortForm";
			this.Text = "Port Settings";
			this.ResumeLayout(false);

		}
		#endregion

		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;

			// The API is stopped before the settings are saved and started again afterwards, so
			// the save happens while it is not running.
			api.Stop();
			
			ComPortDetails pd = (ComPortDetails)gpsPortComboBox.SelectedItem;

			if (pd != null)
				api.Settings.GPSPort = pd.Name;

			api.Settings.Save();

			api.Start();

			Cursor.Current = Cursors.Default;

			Close();
		}
	

		private void baudComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			api.Settings.BaudRate = baudComboBox.SelectedItem.ToString();
		}

		private void gpsPortComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// For example, picking the second entry, named "Bluetooth", calls changeBT(true); any
			// other entry calls changeBT(false).
			changeBT(((ComPortDetails)gpsPortComboBox.SelectedItem).Name == "Bluetooth");
		}

		/// <summary>
		/// The baud box and the Bluetooth label and link share the same row, so only one of them is
		/// shown at a time; the label above them is relabelled to match.
		/// </summary>
		private void changeBT(bool visible)
		{
			baudLabel.Text = (visible ? "Bluetooth GPS:" : "GPS Baud Rate:");
			this.baudComboBox.Visible = !visible;
			this.btDeviceLabel.Visible = visible;
			btChooseLabel.Visible = visible;
		}

		private void chooseBT()
		{
			InTheHand.Windows.Forms.SelectBluetoothDeviceDialog dlg = new InTheHand.Windows.Forms.SelectBluetoothDeviceDialog();
			
			DialogResult res = dlg.ShowDialog();
			
			// The address and name are stored only for an OK result that has a device. Otherwise
			// the selection returns to "NO GPS", whose change event hides the Bluetooth controls
			// again.
			if ((res == DialogResult.OK) && (dlg.SelectedDevice != null))
			{
				api.Settings.BluetoothDeviceAddress = dlg.SelectedDevice.DeviceAddress.ToInt64();
				api.Settings.BluetoothDeviceName = dlg.SelectedDevice.DeviceName;
				btDeviceLabel.Text = dlg.SelectedDevice.DeviceName;
			}
			else
				gpsPortComboBox.SelectedIndex = 0;
		}

		private void btChooseLabel_Click(object sender, System.EventArgs e)
		{
			chooseBT();
		}

		private void vportComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			ComPortDetails pd = (ComPortDetails)vportComboBox.SelectedItem;
			api.Settings.VirtualPort = pd.Name;
		}

		private void usePhysicalMenuItem_Click(object sender, System.EventArgs e)
		{
			// Toggles the check and stores it, then has PortHelper.ChangeOutputType update the
			// output label and port box for the new state.
			usePhysicalMenuItem.Checked = !usePhysicalMenuItem.Checked;
			api.Settings.UsePhysicalOutputPort = usePhysicalMenuItem.Checked;

			PortHelper.ChangeOutputType(api, usePhysicalMenuItem.Checked, outputCOMPortLabel, vportComboBox, ports);
		}

		private void loadAsDeviceMenuItem_Click(object sender, System.EventArgs e)
		{
			loadAsDeviceMenuItem.Checked = !loadAsDeviceMenuItem.Checked;
			api.Settings.LoadVPortAsDevice = loadAsDeviceMenuItem.Checked;
		}		

		private void autoStartMenuItem_Click(object sender, System.EventArgs e)
		{
			autoStartMenuItem.Checked = !autoStartMenuItem.Checked;
			// AutoStart lives on the Settings type rather than on api.Settings, and it is applied
			// at once through EnableHomePlug with the new checked state.
			Settings.AutoStart = autoStartMenuItem.Checked;
			PelnolorLib.Helpers.Tools.EnableHomePlug(autoStartMenuItem.Checked);
		}

		private void label2_ParentChanged(object sender, System.EventArgs e)
		{
	
		}

		private void baudLabel_ParentChanged(object sender, System.EventArgs e)
		{
	
		}

		private void outputCOMPortLabel_ParentChanged(object sender, System.EventArgs e)
		{
	
		}
	}
}
