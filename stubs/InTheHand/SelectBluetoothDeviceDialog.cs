// STAND-IN for 32feet.NET's SelectBluetoothDeviceDialog (the device picker): lists the devices of
// the Bluetooth stand-in (see Bluetooth.cs) in a small dialog.
using System;
using System.Drawing;
using System.Windows.Forms;
using InTheHand.Net.Bluetooth;
using InTheHand.Net.Sockets;

namespace InTheHand.Windows.Forms
{
	/// <summary>
	/// Lists BluetoothRadio.Devices() in a modal form; SelectedDevice is the chosen entry after OK,
	/// and null after Cancel or closing.
	/// </summary>
	public class SelectBluetoothDeviceDialog
	{
		public BluetoothDeviceInfo SelectedDevice { get; private set; }

		public DialogResult ShowDialog()
		{
			using (Form form = new Form())
			{
				ListBox list = new ListBox();
				list.Dock = DockStyle.Fill;
				list.Items.AddRange(BluetoothRadio.Devices());
				MainMenu menu = new MainMenu();
				MenuItem select = new MenuItem("Select");
				select.Click += delegate { if (list.SelectedItem != null) form.DialogResult = DialogResult.OK; };
				list.DoubleClick += delegate { if (list.SelectedItem != null) form.DialogResult = DialogResult.OK; };
				menu.MenuItems.Add(select);
				menu.MenuItems.Add(new MenuItem("Cancel", delegate { form.DialogResult = DialogResult.Cancel; }));
				form.Text = "Select Bluetooth Device";
				form.ClientSize = new Size(240, 268);
				form.Menu = menu;
				form.Controls.Add(list);
				DialogResult result = form.ShowDialog();
				SelectedDevice = result == DialogResult.OK ? (BluetoothDeviceInfo)list.SelectedItem : null;
				return result;
			}
		}
	}
}
