// STAND-IN for the device program \Windows\setHSDPA.exe, which switches the radio's HSDPA on
// (/Enable) or off (/Disable). It records the state asked for in $STUB_LOG_DIR/hsdpa.log
// (default /tmp/stubs-log), one line per call.
using System;
using System.IO;

namespace Stubs
{
	static class SetHSDPA
	{
		static int Main(string[] args)
		{
			string state = args.Length == 1 && args[0].Equals("/Enable", StringComparison.OrdinalIgnoreCase) ? "on"
				: args.Length == 1 && args[0].Equals("/Disable", StringComparison.OrdinalIgnoreCase) ? "off" : null;
			if (state == null)
			{
				Console.Error.WriteLine("usage: setHSDPA /Enable | /Disable");
				return 1;
			}
			string dir = Environment.GetEnvironmentVariable("STUB_LOG_DIR");
			dir = string.IsNullOrEmpty(dir) ? "/tmp/stubs-log" : dir;
			Directory.CreateDirectory(dir);
			File.AppendAllText(Path.Combine(dir, "hsdpa.log"), "HSDPA " + state + Environment.NewLine);
			return 0;
		}
	}
}
