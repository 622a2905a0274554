// STAND-IN for OpenNETCF.Win32.Win32Window (window calls of Windows CE): works on this process's
// Windows Forms windows.
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace OpenNETCF.Win32
{
	public class Win32Window
	{
		/// <summary>The handle of the window that has the mouse capture, or IntPtr.Zero. Mono's
		/// Windows Forms keeps the capture (its "grab") in XplatUI.GrabInfo.</summary>
		public static IntPtr GetCapture()
		{
			MethodInfo grabInfo = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
				.GetMethod("GrabInfo", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
			object[] args = { IntPtr.Zero, false, Rectangle.Empty };
			grabInfo.Invoke(null, args);
			return (IntPtr)args[0];
		}

		/// <summary>Brings the form with this handle to the front; false when there is none.</summary>
		public static bool SetForegroundWindow(IntPtr hWnd)
		{
			Form form = Control.FromHandle(hWnd) as Form;
			if (form == null)
				return false;
			form.Activate();
			return true;
		}
	}
}
