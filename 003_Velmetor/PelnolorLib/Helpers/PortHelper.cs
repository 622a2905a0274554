using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace PelnolorLib.Helpers
{
	/// <summary>The device's serial ports, as the device manager lists them.</summary>
	public class PortHelper
	{
		private const int DeviceSearchByLegacyName = 0;

		[DllImport("coredll.dll", CharSet = CharSet.Unicode)]
		private static extern IntPtr FindFirstDevice(int searchType, string searchParam, byte[] info);
		[DllImport("coredll.dll")]
		private static extern bool FindNextDevice(IntPtr h, byte[] info);
		[DllImport("coredll.dll")]
		private static extern bool FindClose(IntPtr h);

		/// <summary>
		/// ComPortDetails of every active "COMn:" device, by name; the description is the last part
		/// of its driver key.
		/// </summary>
		public static ArrayList ListPorts()
		{
			SortedList found = new SortedList();
			// DEVMGR_DEVICE_INFORMATION: dwSize, hDevice, hParentDevice, szLegacyName[6],
			// szDeviceKey[MAX_PATH], szDeviceName[MAX_PATH], szBusName[MAX_PATH].
			int legacy = 3 * IntPtr.Size, key = legacy + 12;
			byte[] info = new byte[key + 3 * 520 + 8];
			BitConverter.GetBytes(info.Length).CopyTo(info, 0);
			IntPtr h = FindFirstDevice(DeviceSearchByLegacyName, "COM*", info);
			if (h == new IntPtr(-1))
				return new ArrayList();
			do
			{
				string name = Text(info, legacy, 6);
				string driver = Text(info, key, 260);
				found[name] = new ComPortDetails(name, driver.Substring(driver.LastIndexOf('\\') + 1));
			}
			while (FindNextDevice(h, info));
			FindClose(h);
			return new ArrayList(found.Values);
		}

		/// <summary>The text of a zero-terminated UTF-16 buffer of length characters at the offset.</summary>
		internal static string Text(byte[] b, int at, int length)
		{
			string s = Encoding.Unicode.GetString(b, at, length * 2);
			return s.IndexOf('\0') < 0 ? s : s.Substring(0, s.IndexOf('\0'));
		}

		/// <summary>
		/// Sets up the output port choice: the physical ports, or the free port numbers a virtual
		/// port can take; the saved VirtualPort is selected.
		/// </summary>
		public static void ChangeOutputType(VelmetorAPI api, bool usePhysical, Label label, ComboBox portComboBox, ArrayList ports)
		{
			label.Text = usePhysical ? "Output COM Port:" : "Virtual COM Port:";
			portComboBox.Items.Clear();
			if (usePhysical)
			{
				foreach (ComPortDetails p in ports)
					portComboBox.Items.Add(p);
			}
			else
			{
				Hashtable used = new Hashtable();
				foreach (ComPortDetails p in ports)
					used[p.Name] = p;
				for (int i = 0; i < 10; i++)
				{
					if (!used.Contains("COM" + i + ":"))
						portComboBox.Items.Add(new ComPortDetails("COM" + i + ":", "Virtual"));
				}
			}
			foreach (ComPortDetails p in portComboBox.Items)
			{
				if (p.Name == api.Settings.VirtualPort)
				{
					portComboBox.SelectedItem = p;
					break;
				}
			}
		}
	}
}
