/*
 * Lets the user type a query or pick one from a history stored in hist.hst under
 * DashForm.startDir. It runs the query through a LiveSearcher centred on the map form's current
 * centre point and lists the results. The searcher's Completed, Failed and Cancelled events fill
 * or annotate the list and then call reset. While a search runs, searchMenuItem reads Cancel
 * Search, and that caption is the flag search and localSearchButton_Click check to cancel instead
 * of starting again. A selected result can be dialled, or shown on the map form, which also closes
 * this form.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using Microsoft.WindowsMobile.Telephony;
using Velmetor;
using PelnolorLib;
using PelnolorLib.Mapping;
using PelnolorLib.WindowsLive;

namespace Velmetor.PPC
{
	public class SearchForm : Form
	{
		MenuItem backMenuItem;
		MenuItem menuItem;
		MapForm mapForm;
		bool keyPress;
		IntPtr hWndThis;
		TextBox searchTextBox;
		ComboBox searchCombBox;
		MenuItem mapMenuItem;
		MenuItem callMenuItem;
		MenuItem contactsMenuItem;

		LiveSearcher liveSearcher;
		bool showOnMap = false;
		Form owner;
		MenuItem helpMenuItem;
		MenuItem searchMenuItem;
		Button searchButton;
		ListView resultsListBox;
		ColumnHeader columnHeader1;
		bool loaded = false;
		MainMenu mainMenu1;

		/// <summary>
		/// Builds the controls, then lays them out per platform: on desktop a Search button is
		/// added, while elsewhere the text box, combo box and list are stacked in a column.
		/// </summary>
		public SearchForm(Form owner, MapForm mapForm)
		{
			this.owner = owner;
			this.mapForm = mapForm;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			bool desktop = (VelmetorAPI.Platform == Platform.Desktop);
			if (desktop)
			{
				searchButton = new Button();
				searchButton.Location = new System.Drawing.Point(174, 3);
				searchButton.Size = new System.Drawing.Size(63, 20);
				searchButton.Text = "Search";
				searchButton.Click += new EventHandler(this.localSearchButton_Click);
				this.Controls.Add(searchButton);

				resultsListBox.Width = this.Width;
				int dropDownButtonWidth = 14;
				// The text box takes the combo's bounds less 14 pixels, so it covers the combo's
				// edit area but leaves the combo's drop-down arrow uncovered.
				searchTextBox.Bounds = searchCombBox.Bounds;
				searchTextBox.Width =  searchTextBox.Width - dropDownButtonWidth;
			}
			else
			{
				searchTextBox.Width = this.Width - 6;
				searchTextBox.Location = new Point(3, 3);

				searchCombBox.Width = searchTextBox.Width;
				// Each stacked control starts 3 pixels below the bottom edge of the one above it,
				// and the list then takes the remaining height.
				searchCombBox.Location = new Point(3, searchTextBox.Location.Y + searchTextBox.Height + 3);

				resultsListBox.Location = new Point(0, searchCombBox.Location.Y + searchCombBox.Height + 3);
				resultsListBox.Height = this.Height - resultsListBox.Location.Y;		
				resultsListBox.Width = this.Width;

				searchTextBox.Font = new Font(FontFamily.GenericSansSerif, 9.0f, FontStyle.Regular);
				searchCombBox.Font = new Font(FontFamily.GenericSansSerif, 9.0f, FontStyle.Regular);
				resultsListBox.Font = new Font(FontFamily.GenericSansSerif, 9.0f, FontStyle.Regular);
			}

			// Any code that uses Forms/Controls must be put after InitializeComponent()
			StreamReader sr = new StreamReader(DashForm.startDir + "\\" + "hist.hst");
			// Each line of hist.hst becomes one history entry, in the newest-first order that
			// localSearchButton_Click writes.
			string line;
			while ((line = sr.ReadLine()) != null)
				searchCombBox.Items.Add(line);

			// Pre-fills the query with the most recent entry; the file must exist and hold at
			// least one line, since item 0 is read.
			searchTextBox.Text = (string)searchCombBox.Items[0];
			sr.Close();

			resize();

			// The handlers are attached once; every search outcome ends in reset, so the captions
			// return to Search after completion, failure or cancellation.
			liveSearcher = new LiveSearcher(this);
			liveSearcher.Cancelled += new EventHandler(liveSearcher_Cancelled);
			liveSearcher.Completed += new EventHandler(liveSearcher_Completed);
			liveSearcher.Failed += new System.Threading.ThreadExceptionEventHandler(liveSearcher_Failed);
		}

		/// <summary>
		/// The null checks cover calls made before the controls exist; the single column is sized 2
		/// pixels narrower than the form.
		/// </summary>
		private void resize()
		{
			if (resultsListBox != null)
			{
				resultsListBox.Width = this.Width;
				resultsListBox.Height = this.Height - resultsListBox.Location.Y;
				this.columnHeader1.Width = this.Width - 2;
			}
			if (searchTextBox != null)
			{
				searchTextBox.Focus();
				searchTextBox.SelectAll();
			}
		}

		public Form Owner
		{
			get { return owner; }
			set { owner = value; }
		}

		/// <summary>
		/// Ignores empty queries and cancels a running search. Otherwise it searches around the
		/// map's current centre with a fixed radius of 10, switches the captions to their cancel
		/// state and starts the searcher; results arrive through the event handlers.
		/// </summary>
		void search()
		{
			if (searchTextBox.Text.Length == 0)
				return;

			if (searchMenuItem.Text == "Cancel Search")
			{
				liveSearcher.Cancel();
				return;
			}

			string what = searchTextBox.Text;
			PelnolorLib.Mapping.GeoPoint gp = mapForm.Map.CenterGeoPoint;
			double lat = gp.Latitude;
			double lon = gp.Longitude;

			double radius = 10;

			if (searchButton != null)
				searchButton.Text = "Cancel";
			searchMenuItem.Text = "Cancel Search";
			this.Text = "Velmetor - Searching...";

			liveSearcher.SetSearch(what, lat, lon, radius);
			liveSearcher.Start();
		}

		/// <summary>
		/// Rebuilds the list in Results order, so row index equals result index. A radius of 1234.5
		/// formats with N as 1,234.50 in an en-US culture, giving the row "1,234.50M , Title -
		/// Phone". The first row is selected and focused.
		/// </summary>
		public void updateList()
		{        
			resultsListBox.Items.Clear();

			if (liveSearcher.Results.Count > 0)
			{
				string radius;
				foreach (Result result in liveSearcher.Results)
				{                
					radius = String.Format("{0:N}", result.Location.Radius);
					resultsListBox.Items.Add(new SearchListViewItem(radius + "M , " + result.Title + " - " + result.Phone, result));
				}

				resultsListBox.Items[0].Selected = true;
				resultsListBox.Items[0].Focused = true;

				resultsListBox.Focus();
			}
			else
			{
				// This row's null Result makes SelectedItem and ListViewHasResults treat the list
				// as holding no results.
				resultsListBox.Items.Add(new SearchListViewItem("No results", null));
			}
		}

		/// <summary>
		/// Leaves a single message row with a null Result, so the menu disables Call and Show on
		/// Map.
		/// </summary>
		void liveSearcher_Failed(object sender, System.Threading.ThreadExceptionEventArgs e)
		{
			resultsListBox.Items.Clear();
			resultsListBox.Items.Add(new SearchListViewItem("Failed, check Internet connection", null));
			reset();
		}

		void liveSearcher_Completed(object sender, EventArgs e)
		{
			updateList();
			reset();
		}

		/// <summary>
		/// Restores the idle captions. search and localSearchButton_Click read searchMenuItem's
		/// caption to choose between starting and cancelling, so this must run whenever a search
		/// ends.
		/// </summary>
		void reset()
		{
			if (searchButton != null)
				searchButton.Text = "Search";
			searchMenuItem.Text = "Search";
			this.Text = "Velmetor";
		}

		void liveSearcher_Cancelled(object sender, EventArgs e)
		{
			reset();
		}

		public bool ShowOnMap
		{
			get { return showOnMap; }
		}

		/// <summary>
		/// Does nothing unless a row with a Result is selected, then dials that result's phone
		/// number.
		/// </summary>
		void callMenuItem_Click(object sender, EventArgs e)
		{		
			SearchListViewItem selectedItem = this.SelectedItem();
			if (selectedItem == null)
				return;

			Phone phone = new Phone();
			phone.Talk(selectedItem.Result.Phone);
		}


		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			this.resize();
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			loaded = true;
		}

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
			this.menuItem = new System.Windows.Forms.MenuItem();
			this.searchMenuItem = new System.Windows.Forms.MenuItem();
			this.callMenuItem = new System.Windows.Forms.MenuItem();
			this.mapMenuItem = new System.Windows.Forms.MenuItem();
			this.contactsMenuItem = new System.Windows.Forms.MenuItem();
			this.helpMenuItem = new System.Windows.Forms.MenuItem();
			this.searchTextBox = new System.Windows.Forms.TextBox();
			this.searchCombBox = new System.Windows.Forms.ComboBox();
			this.resultsListBox = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.backMenuItem);
			this.mainMenu1.MenuItems.Add(this.menuItem);
			// 
			// backMenuItem
			// 
			this.backMenuItem.Text = "Back";
			this.backMenuItem.Click += new System.EventHandler(this.backMenuItem_Click);
			// 
			// menuItem
			// 
			this.menuItem.MenuItems.Add(this.searchMenuItem);
			this.menuItem.MenuItems.Add(this.callMenuItem);
			this.menuItem.MenuItems.Add(this.mapMenuItem);
			this.menuItem.MenuItems.Add(this.contactsMenuItem);
			this.menuItem.MenuItems.Add(this.helpMenuItem);
			this.menuItem.Text = "Menu";
			this.menuItem.Popup += new System.EventHandler(this.menuItem_Popup);
			this.menuItem.Click += new System.EventHandler(this.selectMenuItem_Click);
			// 
			// searchMenuItem
			// 
			this.searchMenuItem.Text = "Search";
			this.searchMenuItem.Click += new System.EventHandler(this.localSearchButton_Click);
			// 
			// callMenuItem
			// 
			this.callMenuItem.Text = "Call";
			this.callMenuItem.Click += new System.EventHandler(this.callMenuItem_Click);
			// 
			// mapMenuItem
			// 
			this.mapMenuItem.Text = "Show on Map";
			this.mapMenuItem.Click += new System.EventHandler(this.mapMenuItem_Click);
			// 
			// contactsMenuItem
			// 
			this.contactsMenuItem.Text = "Add to Contacts";
			// 
			// helpMenuItem
			// 
			this.helpMenuItem.Text = "Help";
			this.helpMenuItem.Click += new System.EventHandler(this.helpMenuItem_Click);
			// 
			// searchTextBox
			// 
			this.searchTextBox.Location = new System.Drawing.Point(64, 87);
			this.searchTextBox.Name = "searchTextBox";
			this.searchTextBox.Size = new System.Drawing.Size(104, 30);
			this.searchTextBox.TabIndex = 0;
			this.searchTextBox.Text = "moves over combo";
			this.searchTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.searchTextBox_KeyDown);
			// 
			// searchCombBox
			// 
			this.searchCombBox.Location = new System.Drawing.Point(3, 3);
			this.searchCombBox.Name = "searchCombBox";
			this.searchCombBox.Size = new System.Drawing.Size(165, 22);
			this.searchCombBox.TabIndex = 1;
			this.searchCombBox.SelectedIndexChanged += new EventHandler(this.searchCombBox_SelectedIndexChanged);

			// 
			// resultsListBox
			// 
			this.resultsListBox.Columns.Add(this.columnHeader1);
			this.resultsListBox.FullRowSelect = true;
			this.resultsListBox.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.resultsListBox.Location = new System.Drawing.Point(0, 31);
			this.resultsListBox.Name = "resultsListBox";
			this.resultsListBox.Size = new System.Drawing.Size(240, 237);
			this.resultsListBox.TabIndex = 2;
			this.resultsListBox.View = System.Windows.Forms.View.Details;
			this.resultsListBox.GotFocus += new EventHandler(this.resultsListBox_GotFocus);
			this.resultsListBox.KeyDown += new KeyEventHandler(this.resultsListBox_KeyDown);
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "ColumnHeader";
			this.columnHeader1.Width = 60;
			// 
			// SearchForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(240, 266);
			this.Controls.Add(this.searchTextBox);
			this.Controls.Add(this.searchCombBox);
			this.Controls.Add(this.resultsListBox);
			this.Menu = this.mainMenu1;
			this.Name = "SearchForm";
			this.Text = "Velmetor";
			this.Activated += new EventHandler(SearchForm_Activated);
			this.Closing += new CancelEventHandler(SearchForm_Closing);
			this.ResumeLayout(false);

		}
		#endregion

		private void backMenuItem_Click(object sender, EventArgs e)
		{
			Close();
		}

		/// <summary>
		/// The Menu item's Click starts a search directly, without the history update that
		/// localSearchButton_Click performs.
		/// </summary>
		private void selectMenuItem_Click(object sender, EventArgs e)
		{
			this.search();
		}

		void SearchForm_Closing(object sender, CancelEventArgs e)
		{                        
		}

		void SearchForm_Activated(object sender, EventArgs e)
		{
		
		}

		/// <summary>
		/// Serves both the desktop Search button and the Search menu item: a running search is
		/// cancelled, otherwise the query moves to the top of the history, the history is saved and
		/// the search starts.
		/// </summary>
		private void localSearchButton_Click(object sender, EventArgs e)
		{
			if (searchMenuItem.Text == "Cancel Search")
			{
				liveSearcher.Cancel();
				return;
			}

			// An empty query is neither kept in the history nor searched.
			if (searchTextBox.Text.Length == 0)
				return;

			// Only the first case-insensitive match is removed; breaking right away also stops the
			// foreach from continuing over the collection it just changed.
			foreach (string entry in searchCombBox.Items)
			{
				if (entry.ToLower() == searchTextBox.Text.ToLower())
				{
					searchCombBox.Items.Remove(entry);
					break;
				}
			}
			searchCombBox.Items.Insert(0, searchTextBox.Text);

			// Removes only the entry at index 10, so a history of ten grows back to ten after an
			// insert; a longer file is trimmed by one per search.
			if (this.searchCombBox.Items.Count > 10)
				searchCombBox.Items.RemoveAt(10);
			
			// Rewrites hist.hst completely (append is false) in list order, newest first, which is
			// what the constructor reads back.
			StreamWriter sw = new StreamWriter(DashForm.startDir + "\\hist.hst", false);
			foreach (string entry in searchCombBox.Items)
			{
				sw.WriteLine(entry);
			}
			sw.Close();

			this.search();
			
		}

		/// <summary>
		/// Copies the chosen history entry into the text box that overlays the combo.
		/// </summary>
		private void searchCombBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.searchTextBox.Text = this.searchCombBox.Text;
		}

		// show result on map
		private void mapMenuItem_Click(object sender, EventArgs e)
		{          
			// Passes all results and the selected row's index, which matches its Results index;
			// the form closes even when nothing is selected.
			SearchListViewItem selectedItem = this.SelectedItem();
			if (selectedItem != null)
			{
				mapForm.ShowSearchResults(this.liveSearcher.Results, selectedItem.Index);
			}
			Close();
		}

		/// <summary>
		/// Recomputes the items each time the menu opens: Show on Map needs results, Call and Add
		/// to Contacts also need a selected result, and Call's caption names it.
		/// </summary>
		private void menuItem_Popup(object sender, EventArgs e)
		{
			if (ListViewHasResults())
			{
				mapMenuItem.Enabled = true;                
				SearchListViewItem selectedItem = this.SelectedItem();
				if (selectedItem != null)
				{
					callMenuItem.Text = "Call - " + selectedItem.Result.Title;
					callMenuItem.Enabled = true;                    
					contactsMenuItem.Enabled = true;
				}
				else
				{
					callMenuItem.Enabled = false;
					callMenuItem.Text = "Call";
					contactsMenuItem.Enabled = false;
				}
				
			}
			else
			{
				mapMenuItem.Enabled = false;
				callMenuItem.Enabled = false;
				contactsMenuItem.Enabled = false;
			}
		}

		/// <summary>
		/// Returns the first selected row, or null when nothing is selected or the row is a message
		/// row with no Result.
		/// </summary>
		private SearchListViewItem SelectedItem()
		{
			if (resultsListBox.SelectedIndices.Count <= 0)
			{
				return null;
			}
			SearchListViewItem selectedItem = (SearchListViewItem)resultsListBox.Items[resultsListBox.SelectedIndices[0]];
			if (selectedItem.Result == null)
			{
				return null;
			}
			return selectedItem;
		}

		/// <summary>
		/// Only the first row is checked, because message rows are always the sole row in the list.
		/// </summary>
		private bool ListViewHasResults()
		{
			if (resultsListBox.Items.Count > 0)
			{
				SearchListViewItem selectedItem = (SearchListViewItem)resultsListBox.Items[0];
				if (selectedItem.Result != null)
				{
					return true;
				}
			}
			return false;
		}

		private void helpMenuItem_Click(object sender, System.EventArgs e)
		{
			MessageBox.Show("You can either type a search or choose from the history in the box. You can press enter on the text box, or choose search from the menu to start the search.");
		}

		/// <summary>
		/// Up on the first row leaves the list, going to the combo on Smartphone (after deselecting
		/// the row) and to the text box elsewhere; with no selection, Up goes to the combo and Down
		/// to the text box.
		/// </summary>
		private void resultsListBox_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (resultsListBox.SelectedIndices.Count > 0)
			{
				//if going up and still have results go to text box
				if (resultsListBox.Items[0].Focused && e.KeyCode == Keys.Up)
				{
					if (VelmetorAPI.Platform == Platform.Smartphone)
					{
						resultsListBox.Items[0].Selected = false;
						searchCombBox.Focus();
					}
					else
					{                    
						searchTextBox.Focus();
						searchTextBox.SelectAll();
					}

				}
			}
			else
			{
				if (e.KeyCode == Keys.Up)
				{
					searchCombBox.Focus();
				}
				else if (e.KeyCode == Keys.Down)
				{
					searchTextBox.Focus();
					searchTextBox.SelectAll();
				}
			}
		}

		/// <summary>
		/// Enter starts a search directly, without adding the query to the history.
		/// </summary>
		private void searchTextBox_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == System.Windows.Forms.Keys.Enter)
			{
				search();
			}
		}

		private void resultsListBox_GotFocus(object sender, System.EventArgs e)
		{
			// smartphone list box in search form lose focus so we gotto force things
			if (VelmetorAPI.Platform == Platform.Smartphone)
				if (resultsListBox.Items.Count > 0 && resultsListBox.Items[0].Focused && !resultsListBox.Items[0].Selected)
					resultsListBox.Items[0].Selected = true;
		}
	}
}
