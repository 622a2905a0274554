using System;
using System.IO;
using System.Reflection;

namespace PelnolorLib
{
	public partial class VelmetorAPI
	{
		/// <summary>
		/// The altimeter plug-in, or null when AltimeterPlugin.dll does not ship beside the program.
		/// The dash names it in its Tools menu and opens its settings dialog from there.
		/// </summary>
		public PluginLib.IPlugin altimeterPlugin;

		/// <summary>
		/// Loads the plug-in assembly from the folder the library and Velmetor.exe ship in, and
		/// creates the first class in it that implements IPlugin.
		/// </summary>
		partial void OnCreated()
		{
			string dir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
			string file = Path.Combine(dir, "AltimeterPlugin.dll");
			if (!File.Exists(file))
				return;

			foreach (Type type in Assembly.LoadFrom(file).GetTypes())
			{
				if (!type.IsAbstract && typeof(PluginLib.IPlugin).IsAssignableFrom(type))
				{
					altimeterPlugin = (PluginLib.IPlugin)Activator.CreateInstance(type);
					return;
				}
			}
		}
	}
}
