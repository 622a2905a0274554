using System.Collections.Generic;

namespace PelnolorLib.PluginLib
{
	/// <summary>
	/// A plug-in that the host (Velmetor) loads beside its program and names in its Tools menu.
	/// Input hands it a location, Output asks for its reading, Output(info) first sets its values
	/// from the dictionary.
	/// </summary>
	public interface IPlugin
	{
		string GetName();
		void Input(object loc);
		object Output();
		object Output(Dictionary<string, object> info);
		void ShowSettingsDialog();
	}
}
