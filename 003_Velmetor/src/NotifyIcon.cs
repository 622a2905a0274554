using System;
using System.Drawing;

namespace Velmetor
{
	/// <summary>
	/// Velmetor's icon in the notification area: Add shows it, Remove takes it away, and tapping it
	/// raises Click.
	/// </summary>
	public class NotifyIcon
	{
		private System.Windows.Forms.NotifyIcon icon;

		public event EventHandler Click;

		/// <summary>
		/// Shows the icon. hIcon is the native handle of the icon the dash loads, the application
		/// icon (resource #32512, IDI_APPLICATION); Windows Forms shows that icon itself, as
		/// SystemIcons.Application, since a native handle cannot be made an Icon under Mono.
		/// </summary>
		public void Add(IntPtr hIcon)
		{
			if (icon == null)
			{
				icon = new System.Windows.Forms.NotifyIcon();
				icon.Text = "Velmetor";
				icon.Icon = SystemIcons.Application;
				icon.Click += new EventHandler(icon_Click);
			}
			icon.Visible = true;
		}

		public void Remove()
		{
			if (icon != null)
			{
				icon.Visible = false;
				icon.Dispose();
				icon = null;
			}
		}

		private void icon_Click(object sender, EventArgs e)
		{
			if (Click != null)
				Click(this, e);
		}
	}
}
