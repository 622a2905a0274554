// STAND-IN for OpenNETCF.Win32.Notify.Notify (CeRunAppAtTime, the Windows CE scheduler): records
// each scheduled launch as a line "time<TAB>program" in $STUB_LOG_DIR/notify.log (default
// /tmp/stubs-log); DateTime.MinValue, which cancels, is written as "cancel".
using System;
using System.IO;

namespace OpenNETCF.Win32.Notify
{
	public class Notify
	{
		public static void RunAppAtTime(string appName, DateTime time)
		{
			string dir = Environment.GetEnvironmentVariable("STUB_LOG_DIR");
			if (string.IsNullOrEmpty(dir))
				dir = "/tmp/stubs-log";
			Directory.CreateDirectory(dir);
			string when = time == DateTime.MinValue ? "cancel" : time.ToString("yyyy-MM-dd HH:mm:ss");
			File.AppendAllText(Path.Combine(dir, "notify.log"), when + "\t" + appName + "\n");
		}
	}
}
