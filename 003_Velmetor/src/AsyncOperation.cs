using System;
using System.Threading;
using System.Windows.Forms;

namespace Velmetor
{
	/// <summary>
	/// Base of a piece of work that runs on a worker thread. Start runs DoWork there; when it ends,
	/// exactly one of Completed, Cancelled (DoWork called AcknowledgeCancel) or Failed (DoWork threw)
	/// is raised on the thread of the target control.
	/// </summary>
	public abstract class AsyncOperation
	{
		private readonly Control target;
		private volatile bool cancelRequested;
		private volatile bool cancelAcknowledged;
		private volatile bool completed;
		private readonly ManualResetEvent done = new ManualResetEvent(true);

		public event EventHandler Completed;
		public event EventHandler Cancelled;
		public event ThreadExceptionEventHandler Failed;

		protected AsyncOperation(Control target)
		{
			this.target = target;
		}

		public void Start()
		{
			cancelRequested = false;
			cancelAcknowledged = false;
			completed = false;
			done.Reset();
			Thread thread = new Thread(new ThreadStart(Run));
			thread.IsBackground = true;
			thread.Start();
		}

		/// <summary>The work itself, on the worker thread; it looks at CancelRequested now and then.</summary>
		protected abstract void DoWork();

		/// <summary>Asks the work to stop; DoWork answers with AcknowledgeCancel.</summary>
		public virtual void Cancel()
		{
			cancelRequested = true;
		}

		/// <summary>Cancels and waits until the work has ended; true unless it had completed.</summary>
		public virtual bool CancelAndWait()
		{
			Cancel();
			done.WaitOne();
			return !completed;
		}

		protected bool CancelRequested
		{
			get { return cancelRequested; }
		}

		protected void AcknowledgeCancel()
		{
			cancelAcknowledged = true;
		}

		private void Run()
		{
			Exception error = null;
			try
			{
				DoWork();
			}
			catch (Exception e)
			{
				error = e;
			}
			completed = error == null && !cancelAcknowledged;
			done.Set();

			if (error != null)
				Raise(Failed, new ThreadExceptionEventArgs(error));
			else if (cancelAcknowledged)
				Raise(Cancelled, EventArgs.Empty);
			else
				Raise(Completed, EventArgs.Empty);
		}

		/// <summary>Raises the event on the target's thread; dropped when the target is gone.</summary>
		private void Raise(Delegate handler, EventArgs e)
		{
			if (handler == null)
				return;
			try
			{
				target.BeginInvoke(handler, new object[] { this, e });
			}
			catch (InvalidOperationException)
			{
			}
		}
	}
}
