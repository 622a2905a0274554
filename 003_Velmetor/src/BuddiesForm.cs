/*
 * Shows the buddies held in the map form's buddyResults as a two-column list of distance and user
 * name, with each row also carrying its UserInfo. UpdateList rebuilds the rows from buddyResults
 * and selects the first one. Each selection change switches the Call and Find contact menu items
 * on or off from that buddy's phone number and email. Show on Map passes the selected user name to
 * the map form and closes this form, and Call dials the selected buddy's phone number.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Net.Sockets;
using OpenNETCF.WindowsCE.Forms;
using OpenNETCF.Win32;

using PelnolorLib;
using PelnolorLib.Mapping;

namespace Velmetor
{
	public class BuddiesForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private MapForm mapForm;
		private System.Windows.Forms.MenuItem backMenuItem;
		private System.Windows.Forms.MenuItem menuItem1;
		private PelnolorLib.VelmetorAPI velmetorAPI;
		private System.Windows.Forms.ListView resultsListView;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.MenuItem showOnMapMenuItem;
		private System.Windows.Forms.Form owner;
		private IntPtr HWND;
		private System.Windows.Forms.MenuItem callMenuItem;
		private System.Windows.Forms.MenuItem findContactMenuItem;

		public BuddiesForm(MapForm mapForm, VelmetorAPI velmetorAPI)
		{
			//
			// Required for Windows Form Designer support
			//
			this.Capture = true;
			// Giving the form mouse capture for a moment lets GetCapture return the form's native
			// window handle, and the capture is released straight away.
			HWND = Win32Window.GetCapture();
			this.Capture = false;
			this.mapForm = mapForm;
			this.velmetorAPI = velmetorAPI;
			InitializeComponent();
			// This must run after InitializeComponent, because that is where the list view and its
			// columns are created.
			resize();
			resultsListView.Font = new Font(FontFamily.GenericSansSerif, 9, FontStyle.Regular);
		}

		private void resize()
		{
			resultsListView.Width = Width;
			resultsListView.Height = Height;
			if (VelmetorAPI.Platform == PelnolorLib.Platform.SP)
			{
				// On the SP platform each column gets a third of the form width, so a 176-pixel
				// form gives 58 per column and 116 for the two columns.
				int width = Width / 3;
				foreach(ColumnHeader ch in resultsListView.Columns)
				{
					ch.Width = width;
				}
			}
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			resize();
		}

		public Form Owner
		{
			get { return owner; }
			set { this.owner = value; }
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.backMenuItem = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.showOnMapMenuItem = new System.Windows.Forms.MenuItem();
			this.callMenuItem = new System.Windows.Forms.MenuItem();
			this.findContactMenuItem = new System.Windows.Forms.MenuItem();
			this.resultsListView = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.backMenuItem);
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			// 
			// backMenuItem
			// 
			this.backMenuItem.Text = "Back";
			this.backMenuItem.Click += new System.EventHandler(this.backMenuItem_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.MenuItems.Add(this.showOnMapMenuItem);
			this.menuItem1.MenuItems.Add(this.callMenuItem);
			this.menuItem1.MenuItems.Add(this.findContactMenuItem);
			this.menuItem1.Text = "Menu";
			// 
			// showOnMapMenuItem
			// 
			this.showOnMapMenuItem.Text = "Show on Map";
			this.showOnMapMenuItem.Click += new System.EventHandler(this.showOnMapMenuItem_Click);
			// 
			// callMenuItem
			// 
			this.callMenuItem.Enabled = false;
			this.callMenuItem.Text = "Call";
			this.callMenuItem.Click += new System.EventHandler(this.callMenuItem_Click);
			// 
			// findContactMenuItem
			// 
			this.findContactMenuItem.Enabled = false;
			this.findContactMenuItem.Text = "Find contact";
			// 
			// resultsListView
			// 
			this.resultsListView.Columns.Add(this.columnHeader1);
			this.resultsListView.Columns.Add(this.columnHeader2);
			this.resultsListView.FullRowSelect = true;
			this.resultsListView.Location = new System.Drawing.Point(-2, 0);
			this.resultsListView.Name = "resultsListView";
			this.resultsListView.Size = new System.Drawing.Size(239, 265);
			this.resultsListView.TabIndex = 0;
			this.resultsListView.View = System.Windows.Forms.View.Details;
			this.resultsListView.SelectedIndexChanged += new System.EventHandler(this.resultsListView_SelectedIndexChanged);
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Distance";
			this.columnHeader1.Width = 71;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "User";
			this.columnHeader2.Width = 120;
			// 
			// BuddiesForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.resultsListView);
			this.Menu = this.mainMenu1;
			this.Name = "BuddiesForm";
			this.Text = "Velmetor";
			this.Activated += new System.EventHandler(this.TrackerForm_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.TrackerForm_Closing);
			this.ResumeLayout(false);

		}
		#endregion

		private void TrackerForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
		}

		private void TrackerForm_Activated(object sender, System.EventArgs e)
		{
		}

		private void submitMenuItem_Click(object sender, System.EventArgs e)
		{
		}

		public void UpdateList()
		{
			resultsListView.Items.Clear();
			// The rows appear in whatever order buddyResults.Values enumerates them, and every
			// earlier row is cleared first.
			ArrayList list = new ArrayList(mapForm.buddyResults.Values);
			if (list.Count > 0)
			{
				foreach(PelnolorLib.BusinessObjects.UserInfo info in list)
				{
					// The N format uses group separators and two decimals in the current culture,
					// so a radius of 1234.5 shows as "1,234.50M".
					string radius = string.Format("{0:N}", info.Radius);
					resultsListView.Items.Add(new BuddyListViewItem(new string[] { radius + "M", info.UserName }, info));
				}
				if (resultsListView.Items.Count > 0)
				{
					// Selecting the first row gives the menu commands a target and raises
					// SelectedIndexChanged, which sets the Call and Find contact items.
					resultsListView.Items[0].Selected = true;
					resultsListView.Items[0].Focused = true;
				}
			}
		}

		/// <summary>
		/// Returns null when nothing is selected or when the selected row has no UserInfo.
		/// </summary>
		private BuddyListViewItem SelectedItem()
		{
			if (resultsListView.SelectedIndices.Count > 0)
			{
				BuddyListViewItem item = (BuddyListViewItem)resultsListView.Items[resultsListView.SelectedIndices[0]];
				if (item.userInfo == null)
				{
					return null;
				}
				return item;
			}
			else
			{
				return null;
			}
		}
		
		private void reset()
		{
			this.Text = "Velmetor";
		}

		private void backMenuItem_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void showOnMapMenuItem_Click(object sender, System.EventArgs e)
		{
			if (mapForm.buddyResults.Count > 0 && resultsListView.SelectedIndices.Count > 0)
			{
				mapForm.HighlightBuddy(SelectedItem().userInfo.UserName);
			}
			// The form closes whether or not a buddy was highlighted.
			Close();
		}

		private void callMenuItem_Click(object sender, System.EventArgs e)
		{
			BuddyListViewItem item = SelectedItem();
			if (item == null)
				return;
			// Phone.Talk dials the number through the device's phone.
			Microsoft.WindowsMobile.Telephony.Phone ph = new Microsoft.WindowsMobile.Telephony.Phone();
			ph.Talk(item.userInfo.PhoneNumber);
		}

		private void resultsListView_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			BuddyListViewItem item = SelectedItem();
			if (item != null)
			{
				// Call needs a non-empty phone number, while Find contact also turns on for any
				// non-null email, even an empty one. When the selection is cleared, both items
				// keep the state they had before.
				callMenuItem.Enabled = (item.userInfo.PhoneNumber != null && item.userInfo.PhoneNumber != "");
				findContactMenuItem.Enabled = ((item.userInfo.PhoneNumber != null && item.userInfo.PhoneNumber != "") || item.userInfo.Email != null);
			}
		}
	}

	/// <summary>
	/// Ties each list row to the UserInfo it shows, so the handlers can reach the buddy's name,
	/// phone and email from the selection.
	/// </summary>
	public class BuddyListViewItem : ListViewItem
	{
		public BuddyListViewItem(string[] s, PelnolorLib.BusinessObjects.UserInfo u) : base(s)
		{
			userInfo = u;
		}
		public PelnolorLib.BusinessObjects.UserInfo userInfo;
	}
}
