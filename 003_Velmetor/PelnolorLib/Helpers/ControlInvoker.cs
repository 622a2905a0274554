using System.Threading;
using System.Windows.Forms;

namespace PelnolorLib.Helpers
{
	/// <summary>
	/// Runs MethodCallInvoker calls on the UI thread of a control: inline when the caller is
	/// already on that thread, through Control.Invoke/BeginInvoke otherwise.
	/// </summary>
	public class ControlInvoker
	{
		private readonly Control control;
		private readonly Thread uiThread;

		/// <summary>The UI thread is the one the control belongs to.</summary>
		public ControlInvoker(Control control)
		{
			this.control = control;
		}

		/// <summary>The UI thread is given (the thread the control was created on).</summary>
		public ControlInvoker(Control control, Thread uiThread)
		{
			this.control = control;
			this.uiThread = uiThread;
		}

		private bool OnUIThread
		{
			get { return uiThread != null ? Thread.CurrentThread == uiThread : !control.InvokeRequired; }
		}

		/// <summary>Runs the method on the UI thread and waits for it.</summary>
		public void Invoke(MethodCallInvoker method, params object[] args)
		{
			if (OnUIThread)
				method(args);
			else
				control.Invoke(method, new object[] { args });
		}

		/// <summary>Queues the method on the UI thread without waiting.</summary>
		public void BeginInvoke(MethodCallInvoker method, object[] args)
		{
			control.BeginInvoke(method, new object[] { args });
		}
	}
}
