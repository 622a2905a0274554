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
		/// Shows the icon. hIcon is the native icon handle; where the platform cannot make an Icon
		/// of it, the application icon is shown.
		/// </summary>
		public void Add(IntPtr hIcon)
		{
			if (icon == null)
			{
				icon = new System.Windows.Forms.NotifyIcon();
				icon.Text = "Velmetor";
				icon.Click += new EventHandler(icon_Click);
			}
			try
			{
				icon.Icon = Icon.FromHandle(hIcon);
			}
			catch (Exception)
			{
				icon.Icon = SystemIcons.Application;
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
