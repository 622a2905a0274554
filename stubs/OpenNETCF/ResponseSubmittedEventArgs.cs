// STAND-IN for OpenNETCF.WindowsCE.Forms.ResponseSubmittedEventArgs (the notification bubble's
// answer), and the OpenNETCF namespaces Velmetor imports without using anything from them.
using System;

namespace OpenNETCF.WindowsCE.Forms
{
	public class ResponseSubmittedEventArgs : EventArgs
	{
		public ResponseSubmittedEventArgs(string response)
		{
			Response = response;
		}

		/// <summary>"dismiss", "switch" or the link that was followed.</summary>
		public string Response { get; private set; }
	}
}

namespace OpenNETCF.IO.Serial
{
	internal class Namespace { }
}

namespace OpenNETCF.Security.Authentication
{
	internal class Namespace { }
}
