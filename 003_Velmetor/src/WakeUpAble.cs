using System;

namespace Velmetor
{
	/// <summary>
	/// Implemented by objects that take power events and can run a delegate.
	/// </summary>
	public interface WakeUpAble
	{
		/// <summary>Method is called whenever a power event occurs.
		/// For eg, suspending and resuming from suspend, power saving states being entered aand exited.
		/// <param name="o">Sender of the object calling the method</param>
		/// <param name="e">Event Arg of the message</param>
		/// </summary>
		void WakeUp(Object o, EventArgs e);

		/// <summary>
		/// Runs the given delegate and returns its result.
		/// </summary>
		Object Invoke(Delegate method);
	}
}
