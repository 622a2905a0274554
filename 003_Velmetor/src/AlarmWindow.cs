/*
 * Receives a window message registered under a fixed name and passes it to a WakeUpAble object.
 * The constructor registers the message id and gives the window a caption equal to that same name.
 * When the message arrives, WakeUp is run through the object's Invoke.
 */
using System;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using System.Runtime.InteropServices;

namespace Velmetor
{
    public class AlarmWindow : MessageWindow
    {
        private string name = "VelmetorAlarmWindow";
        private int messageId;
        private WakeUpAble main;

        [DllImport("CoreDll")]
        public static extern int SetWindowText(IntPtr hWnd, string lpString);

        public string Name
        {
            get
            {
                return name;
            }
        }

        public AlarmWindow(WakeUpAble main)
        {
            this.main = main;
            messageId = PelnolorLib.Helpers.Native.RegisterWindowMessage(name);

            SetWindowText(this.Hwnd, name);
        }

        protected override void WndProc(ref Microsoft.WindowsCE.Forms.Message m)
        {
            if (m.Msg == messageId)
            {
                main.Invoke(new EventHandler(main.WakeUp));
            }

            // Every message, including the registered one, is then handed to the base handler.
            base.WndProc(ref m);
        }
    }
}
