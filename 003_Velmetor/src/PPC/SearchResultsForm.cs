/*
 * Runs a search around a point through LiveSearcher and lists what it finds. Show On Map hands the
 * results and the selected row to the MapForm, then closes. The constructor shows a placeholder
 * row, subscribes to the searcher's Cancelled, Completed and Failed events, and then starts it.
 * Closing the form cancels the search.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;
using PelnolorLib;
using PelnolorLib.Helpers;
using Microsoft.WindowsMobile.Telephony;

using PelnolorLib.WindowsLive;

namespace Velmetor.PPC
{
    public class SearchResultsForm : System.Windows.Forms.Form
    {

        private MenuItem backMenuItem;
        private MenuItem menuItem;
        private MenuItem callMenuItem;
        private MenuItem showOnMapMenuItem;
        private MenuItem menuItem3;
        private MainMenu mainMenu1;
        private LiveSearcher liveSearcher;
        private MapForm mapForm;
        private ListBox resultsListBox;
        private bool showOnMap = false;

        public SearchResultsForm(string query, double lat, double lon, double radius, MapForm mapForm)
        {

            InitializeComponent();
            
            this.mapForm = mapForm;
            
            // The list fills the whole form. OnResize repeats this sizing whenever the form
            // changes size.
            resultsListBox.Width = this.Width;
            resultsListBox.Height = this.Height;
            resultsListBox.Items.Add("Searching...");
            liveSearcher = new LiveSearcher(this);
            liveSearcher.SetSearch(query,lat,lon,radius);
            
            // The handlers are attached before Start, so events raised during the search reach
            // this form.
            liveSearcher.Cancelled += new EventHandler(liveSearcher_Cancelled);
            liveSearcher.Completed += new EventHandler(liveSearcher_Completed);
            liveSearcher.Failed += new ThreadExceptionEventHandler(liveSearcher_Failed);
            
            liveSearcher.Start();
        }

        /// <summary>
        /// Replaces the placeholder with one row per result: Radius formatted with "N", then "M ,
        /// ", then the title, " - " and the phone. For example, a Radius of 1234.5 shows as
        /// "1,234.50M , " followed by the title in a typical culture. An empty result set shows "No
        /// results".
        /// </summary>
        public void updateList()
        {
            resultsListBox.Items.Clear();
            if (liveSearcher.Results.Count > 0)
            {
                string distanceString;
                foreach (Result result in liveSearcher.Results)
                {
                    distanceString = String.Format("{0:N}", result.Location.Radius);

                    resultsListBox.Items.Add(distanceString + "M , " + result.Title + " - " + result.Phone);
                }
            }
            else
            {
                resultsListBox.Items.Add("No results");
            }
        }

        private void liveSearcher_Failed(object sender, ThreadExceptionEventArgs e)
        {
            MessageBox.Show("Lookup failed... check Internet connection.");
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            // The search is cancelled before the base close logic runs, so it stops whether the
            // form closes via Back or via Show On Map.
            this.liveSearcher.Cancel();
            base.OnClosing (e);
        }


        private void liveSearcher_Completed(object sender, EventArgs e)
        {
            updateList();
        }

        private void liveSearcher_Cancelled(object sender, EventArgs e)
        {
            MessageBox.Show("Search cancelled");
        }

        public bool ShowOnMap
        {
            get
            {
                return showOnMap;
            }
        }

protected override void OnResize(EventArgs e)
{
    base.OnResize (e);
    resultsListBox.Width = Width;
    resultsListBox.Height = Height;
}

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.backMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.callMenuItem = new System.Windows.Forms.MenuItem();
            this.showOnMapMenuItem = new System.Windows.Forms.MenuItem();
            this.resultsListBox = new System.Windows.Forms.ListBox();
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
            this.menuItem.MenuItems.Add(this.menuItem3);
            this.menuItem.MenuItems.Add(this.callMenuItem);
            this.menuItem.MenuItems.Add(this.showOnMapMenuItem);
            this.menuItem.Text = "Menu";
            // 
            // menuItem3
            // 
            this.menuItem3.Text = "Add to Address Book";
            // 
            // callMenuItem
            // 
            this.callMenuItem.Text = "Call";
            this.callMenuItem.Click += new System.EventHandler(this.callMenuItem_Click);
            // 
            // showOnMapMenuItem
            // 
            this.showOnMapMenuItem.Text = "Show On Map";
            this.showOnMapMenuItem.Click += new System.EventHandler(this.showOnMapMenuItem_Click);
            // 
            // resultsListBox
            // 
            this.resultsListBox.BackColor = System.Drawing.Color.White;
            this.resultsListBox.Enabled = true;
            this.resultsListBox.Location = new System.Drawing.Point(0, 0);
            this.resultsListBox.Name = "resultsListBox";
            this.resultsListBox.Size = new System.Drawing.Size(200, 193);
            this.resultsListBox.TabIndex = 0;
            // 
            // SearchResultsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 266);
            this.Controls.Add(this.resultsListBox);
            this.Menu = this.mainMenu1;
            this.Name = "SearchResultsForm";
            this.Text = "Velmetor";
            this.ResumeLayout(false);

        }

        private void backMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void showOnMapMenuItem_Click(object sender, EventArgs e)
        {
            // Does nothing until the searcher reports it is done. SelectedIndex is passed as it
            // is, so it is -1 when no row is selected.
            if (!liveSearcher.IsDone)
                return;
            mapForm.ShowSearchResults(liveSearcher.Results, resultsListBox.SelectedIndex);
            this.Close();
        }

        private void callMenuItem_Click(object sender, EventArgs e)
        {
            
        }
    }
}
