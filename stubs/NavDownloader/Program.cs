// STAND-IN for NavDownloader.exe, the separate program of the suite that downloads and installs a new
// Velmetor (started by DashForm.launchUpdateProcess from beside Velmetor.exe). It is not here, so this
// one records that it was started, with its path and arguments, as a line in
// $STUB_LOG_DIR/navdownloader.log (default /tmp/stubs-log).
using System;
using System.IO;

namespace Stubs.NavDownloader
{
	public static class Program
	{
		public static int Main(string[] args)
		{
			string dir = Environment.GetEnvironmentVariable("STUB_LOG_DIR");
			if (string.IsNullOrEmpty(dir))
				dir = "/tmp/stubs-log";
			Directory.CreateDirectory(dir);
			File.AppendAllText(Path.Combine(dir, "navdownloader.log"), DateTime.Now.ToString("s") + " started as "
				+ typeof(Program).Assembly.Location.Replace('\\', '/') + " with arguments: " + string.Join(" ", args) + Environment.NewLine);
			return 0;
		}
	}
}
