/*
 * Asks for a route's start and end places, geocodes what was typed and runs a route search. Each
 * keystroke shows "Searching..." in that field's combo box, clears its location array and restarts
 * a 500 ms timer. When the timer fires, each field whose text differs from its last searched text
 * starts its own GeoCoderRequest, and Completed fills the combo box and a parallel GeoLocation
 * array. Search is enabled only while both arrays are set and no route search runs. A completed
 * route is stored in Route, the typed texts are saved, and the form closes.
 */
#region Using Directives

using System;
using System.Windows.Forms;
using System.Drawing;
using PelnolorLib;
using PelnolorLib.Directions;
using PelnolorLib.Helpers;

#endregion

namespace Velmetor
{
   public class DirectionsSearchForm : Form
   {
      private MenuItem cancelMenuItem;
      private MenuItem searchMenuItem;

      private Label fromLabel;
      private Label toLabel;
      private ComboBox fromComboBox;
      private ComboBox toComboBox;
      private MainMenu mainMenu1;
      private TextBox fromTextBox;
      private TextBox toTextBox;

      private VelmetorAPI api;
      private GeoCoderRequest fromGeoCoder = null;
      private GeoCoderRequest toGeoCoder = null;
      /// <summary>
      /// These start equal to the text boxes' initial text, so a box the user never edits is never
      /// geocoded.
      /// </summary>
      private string lastFromSearchText = "<From>";
      private string lastToSearchText = "<To>";
      /// <summary>
      /// Set by a geocoder's Failed handler; SetErrorText reads them and clears them again.
      /// </summary>
      private bool fromFail = false;
      private bool toFail = false;

      /// <summary>
      /// Read by the caller after the form closes. Cancelled is true only after the Cancel menu,
      /// and Route is set only when a route search completes.
      /// </summary>
      public bool Cancelled = false;
      public Route Route = null;

      /// <summary>
      /// searchTimer waits out typing before geocoding. searchDisplayTimer animates the dots in
      /// toLabel while a route search runs.
      /// </summary>
      private Timer searchTimer = null;
      private Timer searchDisplayTimer = null;

      private bool locationSearching
      {
         get
         {
            return toSearching || fromSearching;
         }
      }

      /// <summary>
      /// Entry i matches combo box item i. The array stays null while its field is being searched
      /// or when the search found nothing.
      /// </summary>
      private GeoLocation[] fromLocations;
      private GeoLocation[] toLocations;
      private RouteSearcher routeSearcher;

      /// <summary>
      /// Only when this is true does the Closing handler let the form close; otherwise a close
      /// attempt becomes a search.
      /// </summary>
      private bool reallyClosing = false;

      private bool toSearching = false;
      private bool fromSearching = false;

      /// <summary>
      /// Set only when the form opened with a valid location; while it is null, "Current" is
      /// geocoded like any other text.
      /// </summary>
      private Location lastloc = null;

      /// <summary>
      /// Goes 0 to 4 and wraps, giving 1 to 5 dots.
      /// </summary>
      private int searchDisplayTimerCounter = 0;

      public DirectionsSearchForm(VelmetorAPI api)
      {
         this.api = api;

         //Initialize forward and reverse coders
         initGeoCoders();

         routeSearcher = RouteSearcher.FromVelmetorAPI(api);
         routeSearcher.Completed += new EventHandler(routeSearcher_Completed);
         routeSearcher.Failed += new System.Threading.ThreadExceptionEventHandler(routeSearcher_Failed);

         //Search timer
         searchTimer = new Timer();
         searchTimer.Interval = 500;
         searchTimer.Tick += new EventHandler(searchTimer_Tick);

         //Search display timer
         searchDisplayTimer = new Timer();
         searchDisplayTimer.Interval = 500;
         searchDisplayTimer.Tick += new EventHandler(searchDisplayTimer_Tick);

         InitializeComponent();

         // Fills the from field with the current location; the TextChanged handler turns "Current"
         // into a one-entry fromLocations at once.
         if (api.LastLocation.IsValid)
         {
            lastloc = api.LastLocation;

            this.fromTextBox.Text = "Current";
            this.fromTextBox_TextChanged(this, new EventArgs());
            this.setPageItems();
         }
         else if (Settings.LastDirectionFromSearch.Length > 0)
         {
            // A saved "current" is not offered here because there is no location now. "<From>"
            // matches lastFromSearchText, so it is not searched.
            this.fromTextBox.Text = (Settings.LastDirectionFromSearch.ToLower() == "current") ? "<From>" : Settings.LastDirectionFromSearch;
         }

         if (Settings.LastDirectionToSearch.Length > 0)
         {
            this.toTextBox.Text = Settings.LastDirectionToSearch;
         }

         toTextBox.Focus();
         toTextBox.SelectAll();
      }

      void routeSearcher_Failed(object sender, System.Threading.ThreadExceptionEventArgs e)
      {
         searchDisplayTimer.Enabled = false;
         // Runs the UI reset and message on the form's thread and blocks this handler until it is
         // done.
         Invoke(new EventHandler(RouteSearcherFail));
      }

      private void RouteSearcherFail(Object source, EventArgs ea)
      {
         searchDisplayTimer.Enabled = false;
         searchMode(false);
         MessageBox.Show("Unable to find route. Check Internet connection.", "Route Failure");
      }

      void routeSearcher_Completed(object sender, EventArgs e)
      {
         Route = routeSearcher.Route;
         searchDisplayTimer.Enabled = false;

         // "Current" is not saved as a past from-search.
         if (fromTextBox.Text.ToLower() != "current")
         {
            Settings.LastDirectionFromSearch = fromTextBox.Text;
         }

         Settings.LastDirectionToSearch = toTextBox.Text;

         // Set before Close so that DirectionsSearchForm_Closing lets the close through.
         reallyClosing = true;
         this.Close();
      }

      private void searchDisplayTimer_Tick(Object source, EventArgs e)
      {
         toLabel.Text = "Searching";

         for (int cc = 0; cc <= searchDisplayTimerCounter; cc++)
         {
            toLabel.Text += ".";
         }
         // Trace: 0 shows one dot and moves to 1; after 4 shows five dots, the test 4 > 3 sets it
         // back to 0.
         searchDisplayTimerCounter = (searchDisplayTimerCounter++ > 3) ? 0 : searchDisplayTimerCounter;
      }

      private bool searching;

      private void searchMode(bool searchMode)
      {
         searching = searchMode;
         // Hides the inputs while the route search runs; toLabel is reused as the progress text.
         this.fromLabel.Visible = this.fromTextBox.Visible = this.fromComboBox.Visible = this.toComboBox.Visible = this.toTextBox.Visible = !searchMode;
         this.toLabel.Text = (searchMode) ? "Searching" : "To:";
         this.searchMenuItem.Enabled = !searchMode;
      }

      /// <summary>
      /// New request objects replace the old ones. resetTimer calls this after cancelling, so a
      /// look-up it cut short cannot fill a combo box later.
      /// </summary>
      private void initGeoCoders()
      {
         fromGeoCoder = GeoCoderRequest.FromVelmetorAPI(api);
         fromGeoCoder.Completed += new EventHandler(fromGeoCoder_Completed);
         fromGeoCoder.Failed += new System.Threading.ThreadExceptionEventHandler(fromGeoCoder_Failed);

         toGeoCoder = GeoCoderRequest.FromVelmetorAPI(api);
         toGeoCoder.Completed += new EventHandler(toGeoCoder_Completed);
         toGeoCoder.Failed += new System.Threading.ThreadExceptionEventHandler(toGeoCoder_Failed);
      }

      private void searchTimer_Tick(Object source, EventArgs e)
      {
         // One shot: a tick searches once, and the next keystroke starts the timer again.
         searchTimer.Enabled = false;

         //Forward geocoding
         if (fromTextBox.Text != lastFromSearchText)
         {
            // The current location needs no look-up. lastFromSearchText is left alone, so a later
            // change away from "Current" is still searched.
            if (fromTextBox.Text.ToLower() == "current" && lastloc != null)
            {
               fromLocations = new GeoLocation[] { new GeoLocation("Current Location", lastloc.Latitude, lastloc.Longitude) };
               setPageItems();
            }
            else
            {
               // Recorded before starting, so the next tick does not repeat this search.
               lastFromSearchText = fromTextBox.Text;
               fromGeoCoder.Initialize(null, lastFromSearchText, 10, false);
               fromSearching = true;
               fromGeoCoder.Start();
            }
         }

         //Reverse geocoding
         if (toTextBox.Text != lastToSearchText)
         {
            lastToSearchText = toTextBox.Text;
            toGeoCoder.Initialize(null, lastToSearchText, 10, false);
            toSearching = true;
            toGeoCoder.Start();
         }
      }

      private void doSetErrorText()
      {
         // Invoke runs SetErrorText on the form's thread and waits for it.
         Invoke(new EventHandler(SetErrorText));
      }

      private void SetErrorText(Object source, EventArgs ea)
      {
         if (toFail)
         {
            toComboBox.Items.Clear();
            toComboBox.Items.Add("Error searching");
            toComboBox.SelectedIndex = 0;
            toComboBox.Enabled = false;
            toComboBox.Refresh();
         }

         if (fromFail)
         {
            fromComboBox.Items.Clear();
            fromComboBox.Items.Add("Error searching");
            fromComboBox.SelectedIndex = 0;
            fromComboBox.Enabled = false;
            fromComboBox.Refresh();
         }

         // Clears both flags so that a later failure of one field does not also mark the other.
         toFail = fromFail = false;
      }

      private void fromGeoCoder_Failed(object sender, System.Threading.ThreadExceptionEventArgs e)
      {
         fromFail = true;
         doSetErrorText();
         setPageItems();
      }

      private void toGeoCoder_Failed(object sender, System.Threading.ThreadExceptionEventArgs e)
      {
         toFail = true;
         doSetErrorText();
         setPageItems();
      }

      private void toGeoCoder_Completed(object sender, EventArgs e)
      {
         toSearching = false;

         toComboBox.Items.Clear();
         GeoLocation[] locs = toGeoCoder.Locations;

         // With no results the combo box stays empty and toLocations stays null from TextChanged,
         // so Search remains disabled.
         if (locs.Length > 0)
         {
            foreach (GeoLocation loc in locs)
            {
               toComboBox.Items.Add(loc.Title);
            }
            toComboBox.SelectedIndex = 0;
            toComboBox.Enabled = true;
            toComboBox.Refresh();

            this.toLocations = locs;
         }
         else
         {
            locs = null;
         }

         setPageItems();
      }

      private void fromGeoCoder_Completed(object sender, EventArgs e)
      {
         fromSearching = false;

         fromComboBox.Items.Clear();
         GeoLocation[] locs = fromGeoCoder.Locations;

         if (locs.Length > 0)
         {
            foreach (GeoLocation loc in locs)
            {
               fromComboBox.Items.Add(loc.Title);
            }
            fromComboBox.SelectedIndex = 0;
            fromComboBox.Enabled = true;
            fromComboBox.Refresh();

            this.fromLocations = locs;
         }
         else
         {
            locs = null;
         }

         setPageItems();
      }

      private void setPageItems()
      {
         // Called after every change to the arrays or to the search state, so the menu item always
         // follows checkCompleted.
         searchMenuItem.Enabled = checkCompleted();
      }

      private bool checkCompleted()
      {
         if (searching)
         {
            return false;
         }

         // Both ends must have a geocoded list before a route can be asked for.
         if (fromLocations == null || toLocations == null)
         {
            return false;
         }

         return true;
      }

      protected override void Dispose(bool disposing)
      {
         base.Dispose(disposing);
      }

      private void InitializeComponent()
      {
         this.mainMenu1 = new MainMenu();
         this.cancelMenuItem = new MenuItem();
         this.searchMenuItem = new MenuItem();
         this.fromLabel = new Label();
         this.toLabel = new Label();
         this.fromComboBox = new ComboBox();
         this.toComboBox = new ComboBox();
         this.fromTextBox = new TextBox();
         this.toTextBox = new TextBox();

         this.SuspendLayout();

         // mainMenu1
         this.mainMenu1.MenuItems.Add(cancelMenuItem);
         this.mainMenu1.MenuItems.Add(searchMenuItem);

         //
         // cancelMenuItem
         //
         this.cancelMenuItem.Text = "Cancel";
         this.cancelMenuItem.Click += new EventHandler(cancelMenuItem_Click);

         // 
         // searchMenuItem
         // 
         this.searchMenuItem.Enabled = false;
         this.searchMenuItem.Text = "Search";
         this.searchMenuItem.Click += new EventHandler(searchMenuItem_Click);

         //
         // fromLabel
         //
         this.fromLabel.Location = new Point(3, 0);
         this.fromLabel.Name = "fromLabel";
         this.fromLabel.Size = new Size(44, 22);
         this.fromLabel.Text = "From:";

         //
         // toLabel
         //
         this.toLabel.Location = new Point(3, 82);
         this.toLabel.Name = "toLabel";
         this.toLabel.Size = new Size(152, 22);
         this.toLabel.Text = "To:";

         //
         // fromComboBox
         //
         this.fromComboBox.Enabled = false;
         this.fromComboBox.Items.Add("<From>");
         this.fromComboBox.Location = new Point(3, 55);
         this.fromComboBox.Name = "fromComboBox";
         this.fromComboBox.Size = new Size(170, 24);
         this.fromComboBox.TabIndex = 4;

         //
         // toComboBox
         //
         this.toComboBox.Enabled = false;
         this.toComboBox.Items.Add("<To>");
         this.toComboBox.Location = new Point(3, 137);
         this.toComboBox.Name = "toComboBox";
         this.toComboBox.Size = new Size(170, 24);
         this.toComboBox.TabIndex = 5;

         //
         // fromTxtBox
         //
         this.fromTextBox.Location = new Point(3, 25);
         this.fromTextBox.Name = "fromTextBox";
         this.fromTextBox.Size = new Size(170, 22);
         this.fromTextBox.TabIndex = 2;
         this.fromTextBox.Text = "<From>";
         this.fromTextBox.TextChanged += new EventHandler(fromTextBox_TextChanged);
         this.fromTextBox.GotFocus += new EventHandler(fromTextBox_GotFocus);

         //
         // toTxtBox
         //
         this.toTextBox.Location = new Point(3, 107);
         this.toTextBox.Name = "toTextBox";
         this.toTextBox.Size = new Size(170, 22);
         this.toTextBox.TabIndex = 1;
         this.toTextBox.Text = "<To>";
         this.toTextBox.TextChanged += new EventHandler(toTextBox_TextChanged);
         this.toTextBox.GotFocus += new EventHandler(toTextBox_GotFocus);

         //
         // DirectionsSearchForm
         //
         this.AutoScaleDimensions = new SizeF(96F, 96F);
         this.AutoScaleMode = AutoScaleMode.Dpi;
         this.ClientSize = new Size(176, 180);
         this.Controls.Add(this.fromLabel);
         this.Controls.Add(this.toTextBox);
         this.Controls.Add(this.fromTextBox);
         this.Controls.Add(this.toLabel);
         this.Controls.Add(this.fromComboBox);
         this.Controls.Add(this.toComboBox);
         this.Menu = mainMenu1;
         this.Name = "DirectionsSearchForm";
         this.Text = "Velmetor";
         this.Closing += new System.ComponentModel.CancelEventHandler(DirectionsSearchForm_Closing);

         this.ResumeLayout(false);
      }

      private void searchMenuItem_Click(object sender, EventArgs e)
      {
         // A geocoder may still be filling a list; the arrays could change under the selection.
         if (locationSearching)
         {
            MessageBox.Show("Please wait until both to and from locations are detected");
            return;
         }

         searchMode(true);

         GeoLocation fromLoc;

         // The newest valid location is preferred; the snapshot from opening is the fallback.
         if (fromTextBox.Text.ToLower() == "current" && lastloc != null)
         {
            if (api.LastLocation.IsValid)
            {
               fromLoc = new GeoLocation("Current Location", api.LastLocation.Latitude, api.LastLocation.Longitude);
            }
            else
            {
               fromLoc = new GeoLocation("Current Location", lastloc.Latitude, lastloc.Longitude);
            }
         }
         else
         {
            // Works because fromComboBox items were added in fromLocations order. For "Current",
            // the single entry is index 0.
            fromLoc = this.fromLocations[fromComboBox.SelectedIndex];
         }

         GeoLocation toLoc = this.toLocations[toComboBox.SelectedIndex];

         routeSearcher.SetRoute(fromLoc, toLoc);
         // Disabled before Start so a second click cannot start a second route search.
         searchMenuItem.Enabled = false;
         routeSearcher.Start();

         //Enable search timer
         searchDisplayTimer.Enabled = true;
      }

      /// <summary>
      /// Restarting the timer (off, then on) makes the search begin 500 ms after the last
      /// keystroke.
      /// </summary>
      private void resetTimer()
      {
         //Cancel any previous geocoder cause we're on a new field
         try
         {
            // Both look-ups are cancelled even when only one field changed. A search cut short
            // this way is repeated, because its last text is cleared below.
            toGeoCoder.Cancel();
            fromGeoCoder.Cancel();
            // A look-up cut short here is started again at the next tick.
            if (toSearching) lastToSearchText = null;
            if (fromSearching) lastFromSearchText = null;
            initGeoCoders();
         }
         catch (NullReferenceException)
         {
         }

         //Stop the search timer
         searchTimer.Enabled = false;

         //Start the search timer
         searchTimer.Enabled = true;
      }

      private void fromTextBox_TextChanged(object sender, EventArgs e)
      {
         // "Current" is the current location only when the form opened with one; otherwise it is
         // looked up as a place.
         if (fromTextBox.Text.ToLower() == "current" && lastloc != null)
         {
            fromSearching = false;
            this.fromLocations = new GeoLocation[] { new GeoLocation("Current Location", lastloc.Latitude, lastloc.Longitude)};

            fromComboBox.Items.Clear();
            fromComboBox.Items.Add("Current Location");
            fromComboBox.SelectedIndex = 0;
            fromComboBox.Enabled = false;
            setPageItems();
         }
         else
         {
            // Skips rebuilding the list when it already shows "Searching...", so a run of
            // keystrokes does not redraw it each time.
            if (fromComboBox.Items.Count != 1 || (string)fromComboBox.Items[0] != "Searching...")
            {
               fromLocations = null;
               fromComboBox.Items.Clear();
               fromComboBox.Items.Add("Searching...");
               fromComboBox.SelectedIndex = 0;
               fromComboBox.Enabled = false;
               fromComboBox.Refresh();
               setPageItems();
            }
         }
         // Runs in both branches, so the other field's pending look-up is also restarted.
         resetTimer();
      }

      private void toTextBox_TextChanged(object sender, EventArgs e)
      {
         if (toComboBox.Items.Count != 1 || (string)toComboBox.Items[0] != "Searching...")
         {
            toLocations = null;
            toComboBox.Items.Clear();
            toComboBox.Items.Add("Searching...");
            toComboBox.SelectedIndex = 0;
            toComboBox.Enabled = false;
            toComboBox.Refresh();
            setPageItems();
         }
         resetTimer();
      }

      private void fromTextBox_GotFocus(object sender, EventArgs e)
      {
      }

      private void toTextBox_GotFocus(object sender, EventArgs e)
      {
      }

      private void cancelMenuItem_Click(object sender, EventArgs e)
      {
         // Marks the result as cancelled and permits the close; any running route search is
         // stopped first.
         this.Cancelled = true;
         this.reallyClosing = true;
         routeSearcher.Cancel();
         this.Close();
      }

      private void DirectionsSearchForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
      {
         if (reallyClosing)
         {
            e.Cancel = false;
         }
         else
         {
            // Any other close attempt is refused. If both ends are ready it starts the route
            // search instead, and the form closes later from routeSearcher_Completed.
            e.Cancel = true;
            if (searchMenuItem.Enabled)
            {
               searchMenuItem_Click(sender, new EventArgs());
            }
            else
            {
               MessageBox.Show("Please make sure all fields are filled in order to search");
            }
         }
      }
   }
}
