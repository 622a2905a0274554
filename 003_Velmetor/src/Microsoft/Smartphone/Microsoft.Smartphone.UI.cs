using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Microsoft.Smartphone
{
	public class UI
	{
		const uint EM_SETINPUTMODE = 0x00DE;

		const uint EIM_SPELL = 0x0000; // Configures the text box to accept multitap and spell input. 
		const uint EIM_AMBIG = 0x0001; // Configures the text box to accept multitap and T9 input. 
		const uint EIM_NUMBERS = 0x0002; // Configures the text box to accept number input only. 
		const uint EIM_TEXT = 0x0003; // Configures the text box to accept multitap, spell, T9, symbols, and mbStar input. 

		const int GW_CHILD = 5;

		const uint LB_SETCURSEL = 0x0186;

		[DllImport("coredll.dll")]
		extern private static System.IntPtr GetCapture();

		[DllImport("coredll.dll")]
		extern private static System.IntPtr GetWindow(System.IntPtr hWnd, int uCmd);

		[DllImport("coredll.dll")]
		extern private static uint SendMessage(System.IntPtr hWnd, uint msg, uint wParam, uint lParam);

		public static void SetInputMode(Control ctrl, InputMode mode)
		{
			// Capture is taken briefly so GetCapture returns the control's native handle.
			ctrl.Capture = true;
			IntPtr hWnd = GetCapture();
			ctrl.Capture = false;
			// The message is sent to the first child window of that handle, not to the control's
			// own window.
			IntPtr hWndChild = GetWindow(hWnd, GW_CHILD);
			// mode is passed as the message's lParam.
			SendMessage(hWndChild, EM_SETINPUTMODE, 0, (uint)mode);
		}
	}
}
