// STAND-IN for the Windows Mobile configuration service (Microsoft.WindowsMobile.Configuration):
// applies a provisioning document's Registry characteristics to the registry (Mono's registry here)
// and throws on a document it can't apply.
using System;
using System.Xml;
using Microsoft.Win32;

namespace Microsoft.WindowsMobile.Configuration
{
	/// <summary>
	/// Accepts only Registry characteristics, maps HKLM, HKCU and HKCR paths to the registry, and
	/// writes each parm as a DWORD or a string. It ignores metabase and returns nothing, unlike the
	/// Windows Mobile method, which handles other configuration providers and returns a result
	/// document.
	/// </summary>
	public static class ConfigurationManager
	{
		// <wap-provisioningdoc><characteristic type="Registry"><characteristic type="HKLM\Key\Path">
		// <parm name="Value" value="1" datatype="integer"/> (datatype string when left out).
		// The whole document is checked before anything is written.
		public static void ProcessConfiguration(XmlDocument configDoc, bool metabase)
		{
			XmlElement root = configDoc.DocumentElement;
			if (root == null || root.Name != "wap-provisioningdoc")
				throw new ArgumentException("The document is not a wap-provisioningdoc.");
			foreach (bool apply in new[] { false, true })
				foreach (XmlNode csp in root.ChildNodes)
				{
					if (csp.NodeType != XmlNodeType.Element)
						continue;
					if (csp.Name != "characteristic" || Attr(csp, "type") != "Registry")
						throw new ArgumentException("Unsupported configuration: <" + csp.Name + " type=\"" + Attr(csp, "type") + "\">.");
					foreach (XmlNode key in csp.SelectNodes("characteristic"))
						ApplyKey(Attr(key, "type"), key, apply);
				}
		}

		static void ApplyKey(string path, XmlNode key, bool apply)
		{
			int slash = path.IndexOf('\\');
			string hive = slash < 0 ? path : path.Substring(0, slash);
			RegistryKey root = hive == "HKLM" ? Registry.LocalMachine : hive == "HKCU" ? Registry.CurrentUser
				: hive == "HKCR" ? Registry.ClassesRoot : null;
			if (root == null || slash < 0)
				throw new ArgumentException("Unknown registry key \"" + path + "\".");
			RegistryKey k = apply ? root.CreateSubKey(path.Substring(slash + 1)) : null;
			foreach (XmlNode parm in key.SelectNodes("parm"))
			{
				string name = Attr(parm, "name"), value = Attr(parm, "value"), type = Attr(parm, "datatype");
				int number;
				if (type == "integer" && !int.TryParse(value, out number))
					throw new ArgumentException("Parm \"" + name + "\" of " + path + ": \"" + value + "\" is not an integer.");
				if (type != "" && type != "integer" && type != "string")
					throw new ArgumentException("Parm \"" + name + "\" of " + path + ": unknown datatype \"" + type + "\".");
				if (apply && type == "integer")
					k.SetValue(name, int.Parse(value), RegistryValueKind.DWord);
				else if (apply)
					k.SetValue(name, value, RegistryValueKind.String);
			}
			if (k != null)
				k.Close();
		}

		static string Attr(XmlNode n, string name)
		{
			XmlAttribute a = n.Attributes[name];
			return a == null ? "" : a.Value;
		}
	}
}
