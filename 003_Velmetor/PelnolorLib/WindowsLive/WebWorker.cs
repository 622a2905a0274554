using System;
using System.Globalization;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using System.Xml;

namespace PelnolorLib.WindowsLive
{
	/// <summary>
	/// Base of the library's web look-ups (LiveSearcher, GeoCoderRequest, RouteSearcher). Start fetches
	/// Url() as XML on a worker thread; then exactly one of Completed, Failed or Cancelled is raised on
	/// the UI thread (the owner control's, else that of the thread that called Start). Start while a
	/// look-up runs drops that one and starts over; Cancel ends a running one in Cancelled.
	/// </summary>
	public abstract class WebWorker
	{
		internal static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;
		private readonly Control owner;
		private SynchronizationContext context;
		private HttpWebRequest request;
		private int run;
		private bool busy, done;

		public event EventHandler Completed;
		public event EventHandler Cancelled;
		public event ThreadExceptionEventHandler Failed;

		protected WebWorker(Control owner)
		{
			this.owner = owner;
		}

		/// <summary>True once the last look-up has completed.</summary>
		public bool IsDone
		{
			get { return done; }
		}

		/// <summary>The request for the current parameters (an absolute http URL; the proxy setting applies).</summary>
		protected abstract string Url();

		/// <summary>Takes the answer in; runs on the UI thread just before Completed.</summary>
		protected abstract void Read(XmlDocument answer);

		public void Start()
		{
			Abort();
			int thisRun = ++run;
			busy = true;
			done = false;
			context = SynchronizationContext.Current;
			HttpWebRequest req = request = (HttpWebRequest)WebRequest.Create(Url());
			req.Timeout = 15000;
			Thread thread = new Thread(delegate()
			{
				XmlDocument answer = new XmlDocument();
				Exception error = null;
				try
				{
					using (WebResponse response = req.GetResponse())
						answer.Load(response.GetResponseStream());
				}
				catch (Exception e)
				{
					error = e;
				}
				Post(delegate { Finish(thisRun, answer, error); });
			});
			thread.IsBackground = true;
			thread.Start();
		}

		public void Cancel()
		{
			if (!busy)
				return;
			++run;
			Abort();
			Post(delegate { if (Cancelled != null) Cancelled(this, EventArgs.Empty); });
		}

		private void Abort()
		{
			busy = false;
			if (request != null)
				request.Abort();
			request = null;
		}

		private void Finish(int thisRun, XmlDocument answer, Exception error)
		{
			if (thisRun != run)
				return;
			busy = false;
			request = null;
			if (error == null)
			{
				try { Read(answer); }
				catch (Exception e) { error = e; }
			}
			if (error != null)
			{
				if (Failed != null)
					Failed(this, new ThreadExceptionEventArgs(error));
				return;
			}
			done = true;
			if (Completed != null)
				Completed(this, EventArgs.Empty);
		}

		private void Post(MethodInvoker method)
		{
			try
			{
				if (owner != null && owner.IsHandleCreated)
					owner.BeginInvoke(method);
				else if (context != null)
					context.Post(delegate { method(); }, null);
				else
					method();
			}
			catch (InvalidOperationException)
			{
				// The owner was closed meanwhile: nobody is left to tell.
			}
		}
	}
}
