// STAND-IN for Microsoft.WindowsMobile.Telephony.Phone (the device's phone): each number dialled is
// recorded as a line in $STUB_LOG_DIR/phone.log (default /tmp/stubs-log).
using System;
using System.IO;

namespace Microsoft.WindowsMobile.Telephony
{
	public class Phone
	{
		public void Talk(string number)
		{
			string dir = Environment.GetEnvironmentVariable("STUB_LOG_DIR");
			if (string.IsNullOrEmpty(dir))
				dir = "/tmp/stubs-log";
			Directory.CreateDirectory(dir);
			File.AppendAllText(Path.Combine(dir, "phone.log"), number + "\n");
		}
	}
}
