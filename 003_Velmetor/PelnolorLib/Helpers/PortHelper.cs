using System.Collections;
using System.Windows.Forms;
using Microsoft.Win32;

namespace PelnolorLib.Helpers
{
	/// <summary>The device's serial ports, from the active drivers in the device registry.</summary>
	public class PortHelper
	{
		/// <summary>ComPortDetails of every active "COMn:" driver, by name.</summary>
		public static ArrayList ListPorts()
		{
			SortedList found = new SortedList();
			using (RegistryKey active = Registry.LocalMachine.OpenSubKey("Drivers\\Active"))
			{
				if (active == null)
					return new ArrayList();
				foreach (string sub in active.GetSubKeyNames())
				{
					using (RegistryKey k = active.OpenSubKey(sub))
					{
						string name = k.GetValue("Name") as string;
						if (name == null || !name.StartsWith("COM"))
							continue;
						string driver = k.GetValue("Key") as string ?? "";
						string description = driver.Substring(driver.LastIndexOf('\\') + 1);
						using (RegistryKey d = Registry.LocalMachine.OpenSubKey(driver))
						{
							if (d != null && d.GetValue("FriendlyName") is string)
								description = (string)d.GetValue("FriendlyName");
						}
						found[name] = new ComPortDetails(name, description);
					}
				}
			}
			return new ArrayList(found.Values);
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
