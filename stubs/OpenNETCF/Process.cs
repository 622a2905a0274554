// STAND-IN for OpenNETCF.Diagnostics.Process/ProcessStartInfo (ShellExecuteEx on Windows CE): hands
// on to System.Diagnostics.Process. As the Windows CE shell does, a URL opens in the device's
// browser, iexplore (found on PATH: the browser stand-in stubs/bin/iexplore).
using System;

namespace OpenNETCF.Diagnostics
{
	public class ProcessStartInfo
	{
		public string FileName { get; set; }
		public bool UseShellExecute { get; set; }

		public ProcessStartInfo()
		{
			UseShellExecute = true;
		}
	}

	public class Process
	{
		public ProcessStartInfo StartInfo { get; set; }

		public Process()
		{
			StartInfo = new ProcessStartInfo();
		}

		public bool Start()
		{
			System.Diagnostics.ProcessStartInfo psi = new System.Diagnostics.ProcessStartInfo(StartInfo.FileName);
			psi.UseShellExecute = StartInfo.UseShellExecute;
			if (StartInfo.UseShellExecute && StartInfo.FileName.Contains("://"))
			{
				psi = new System.Diagnostics.ProcessStartInfo("iexplore", "\"" + StartInfo.FileName + "\"");
				psi.UseShellExecute = false;
			}
			System.Diagnostics.Process.Start(psi);
			return true;
		}

		public static Process Start(string fileName)
		{
			Process p = new Process();
			p.StartInfo.FileName = fileName;
			p.Start();
			return p;
		}
	}
}
