using System;
using System.Collections.Generic;
using PelnolorLib.PluginLib;

namespace Plugins.Example
{
    /// <summary>
    /// Usage: AltimeterExample [deviceAddr(hex) [comPort [airportCode [getPref(true|false)]]]]
    /// Sets the plug-in's values through Output(info) and prints the altitude, then asks again with
    /// the kept values through Output().
    /// </summary>
    public class AltimeterExample
    {
        public static int Main(string[] args)
        {
            Dictionary<string, object> info = new Dictionary<string, object>();
            info["addr"] = args.Length > 0 ? args[0] : "1A";
            info["com"] = args.Length > 1 ? args[1] : "3";
            info["airport"] = args.Length > 2 ? args[2] : "KSEA";
            info["pref"] = args.Length > 3 ? bool.Parse(args[3]) : true;

            IPlugin plugin = new AltimeterPlugin();
            Console.WriteLine(plugin.GetName());
            try
            {
                Console.WriteLine("Output(info): altitude {0} m", plugin.Output(info));
                Console.WriteLine("Output(): altitude {0} m", plugin.Output());
                return 0;
            }
            catch (Exception e)
            {
                Console.WriteLine("Error: " + e.Message);
                return 1;
            }
        }
    }
}
