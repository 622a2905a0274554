// STAND-IN for Microsoft.WindowsCE.Forms.MessageWindow/Message (a hidden native window that gets
// window messages): a hidden window of this process's Windows Forms whose messages are handed to
// WndProc.
using System;
using System.Windows.Forms;

namespace Microsoft.WindowsCE.Forms
{
	public struct Message
	{
		public IntPtr HWnd;
		public int Msg;
		public IntPtr WParam;
		public IntPtr LParam;
	}

	public class MessageWindow
	{
		private readonly Window window;

		public MessageWindow()
		{
			window = new Window(this);
			CreateParams cp = new CreateParams();
			cp.Caption = "";
			window.CreateHandle(cp);
		}

		public IntPtr Hwnd
		{
			get { return window.Handle; }
		}

		protected virtual void WndProc(ref Message m)
		{
		}

		private class Window : NativeWindow
		{
			private readonly MessageWindow owner;

			public Window(MessageWindow owner)
			{
				this.owner = owner;
			}

			protected override void WndProc(ref System.Windows.Forms.Message m)
			{
				Message message = new Message();
				message.HWnd = m.HWnd;
				message.Msg = m.Msg;
				message.WParam = m.WParam;
				message.LParam = m.LParam;
				owner.WndProc(ref message);
				base.WndProc(ref m);
			}
		}
	}
}
