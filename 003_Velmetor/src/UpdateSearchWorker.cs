/*
 * Checks in the background whether a newer installer is available on the update server, without
 * downloading it. DoWork sends an HTTP HEAD request that is conditional on the local file's write
 * time plus ignoreHours. When the installer has changed, it sets UpdateAvailable and Size from the
 * response. Cancel aborts the pending request so that the blocked wait ends.
 */
using System;
using System.Windows.Forms;

using System.ComponentModel;
using System.Net;
using System.IO;
using System.Globalization; using System.Threading;
using System.Drawing;
using System.Security.Cryptography;

using PelnolorLib.Helpers;

namespace Velmetor
{	
	public class UpdateSearchWorker : AsyncOperation
	{
		HttpWebRequest req;

		public static string url = "http://www.updates.example/downloads/appcab.cab";

		string filePath;
		
		public bool UpdateAvailable = false;
		public long Size = 0;

		public UpdateSearchWorker(Control control, string filePath) : base(control)
		{
			this.filePath = filePath;
		}

		protected override void DoWork()
		{
			DoUpdateSearch();

			if (this.CancelRequested)
			{
				this.AcknowledgeCancel();
			}
		}
	
		public static DateTime LastModFromDisk(string filePath)
		{
			FileInfo info = new FileInfo(filePath);
			return info.LastWriteTime;
		}

		private void DoUpdateSearch()
		{
			
			
			// Systems with a major version of 4 or lower are pointed at a different installer.
			// Because url is static, the change stays in place for later instances.
			if (System.Environment.OSVersion.Version.Major <= 4)
			{
				url = "http://www.updates.example/downloads/AppCab2003.CAB";
			}
		
			req = (HttpWebRequest) System.Net.HttpWebRequest.Create(url);
			req.Method = "HEAD";

			// With no local file to compare with, any installer on the server is an update.
			DateTime ignoreTime = DateTime.MinValue;


			if (File.Exists(filePath))
			{
				// conditional updating
				ignoreTime = LastModFromDisk(filePath) + new TimeSpan(ignoreHours, 0, 0);

				// Worked example: a local file written at 08:00 on one day, with ignoreHours 30,
				// gives 14:00 the next day. The server then answers 304 unless it has something
				// newer than that.
				req.IfModifiedSince = ignoreTime;
			}

			IAsyncResult r = req.BeginGetResponse(null, null);
			r.AsyncWaitHandle.WaitOne();

			HttpWebResponse res=null;
			try
			{
				res = (HttpWebResponse) req.EndGetResponse(r);
			}
			catch (WebException ex)
			{
				// After Cancel aborts the request, the resulting exception ends the search
				// quietly.
				if (CancelRequested == true)
					return;
				
				if (ex.Response == null)
				{
					throw;
				}
				else
				{
					HttpWebResponse hres = (HttpWebResponse)ex.Response;

					// A 304 Not Modified answer means there is no update. Any other status is
					// rethrown after its response is closed.
					if (hres.StatusCode == HttpStatusCode.NotModified)
					{
						ex.Response.Close();
						return;
					}
					
					ex.Response.Close();
					throw;

				}
			}

			// Covers a full response whose Last-Modified is still before ignoreTime; it counts as
			// no update.
			if (res.LastModified < ignoreTime)
			{
				// not modified.
				res.Close();				
				return;
			}

			// it has been modified!
			WebHeaderCollection headers = res.Headers;


			string fileSize = headers["Content-Length"];
			// Size is the installer's byte length, taken from the Content-Length header.
			this.Size = long.Parse(fileSize);

			res.Close();

			this.UpdateAvailable = true;

			return;




		}



		public int ignoreHours = 30;

		public override void Cancel()
		{
			base.Cancel ();

			if (req != null)
				req.Abort();
		}

		public override bool CancelAndWait()
		{
			Cancel ();
			return base.CancelAndWait ();
		}
	}

	
}
