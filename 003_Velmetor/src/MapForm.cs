/*
 * Shows the tile map and its layers: the user's own arrow, search results, geotags, buddies, route
 * directions, a screen crosshair and an info panel for the selected point. The constructor builds
 * the map from saved Settings, adds the layers, wires map, API and debug-reporter events, and
 * trims menus and buttons by platform and Bluetooth support. Location and map events can arrive
 * off the UI thread; each such handler re-invokes itself on the UI thread, and while `locked` is
 * set each fix recentres the map on the arrow. Keypad navigation searches a triangle from the
 * centre for the next point, and Selected fills the info panel from whichever layer owns that
 * point. Closing is cancelled unless ReallyClose was called, but every close attempt saves zoom
 * and centre to Settings.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

using PelnolorLib;
using PelnolorLib.Mapping;
using PelnolorLib.UI;
using PelnolorLib.BusinessObjects;
using PelnolorLib.Helpers;
using PelnolorLib.Directions;

using OpenNETCF.Win32;

using InTheHand.Net.Bluetooth;

namespace Velmetor
{
    /// <summary>
    /// Summary description for MapForm.
    /// </summary>
    public class MapForm : System.Windows.Forms.Form
    {
        #region ControlInvokeDelegates

        /// <summary>
        /// Lets map_MapMoved and Deselected call themselves again through Invoke when they are
        /// reached from a non-UI thread.
        /// </summary>
        private delegate void ControlInvokeDelegate();
        private delegate void ControlUpdate();

        #endregion

        #region Enums
        /// <summary>
        /// Setting the mode also restyles the crosshair: Browse shows it black, Locked shows it
        /// red, and any other mode hides it. Because the setter touches crosshairLayer, it must not
        /// run before the constructor has created that layer.
        /// </summary>
        public MapMode MapMode
        {
            get { return currMode; }
            set {
                currMode = value;
                switch(currMode)
                {
                    case MapMode.Browse:
                        crosshairLayer.Visible = true;
                        crosshairLayer.Marker.Color = Color.Black;
                        break;
                    case MapMode.Locked:
                        crosshairLayer.Visible = true;
                        crosshairLayer.Marker.Color = Color.Red;
                        break;
                    default:
                        crosshairLayer.Visible = false;
                        break;
                }
            }
        }

        #endregion

        #region Constants
        const int ARROW_TRACK_SIZE = 5;
        #endregion

        #region Components
        private System.Windows.Forms.MainMenu mainMenu1;
        #endregion

        #region Variables
        /// <summary>
        /// Starts as Normal, so the crosshair stays hidden until a search or buddy result switches
        /// the mode to Browse.
        /// </summary>
        private MapMode currMode = MapMode.Normal;

        private PelnolorLib.Mapping.Map map;
        private PelnolorLib.Mapping.Arrow myArrow;

        private PelnolorLib.Mapping.ArrowLayer arrowLayer;
        private PelnolorLib.Mapping.MarkerLayer searchLayer;
        private PelnolorLib.Mapping.MarkerLayer geotagLayer;
        private PelnolorLib.Mapping.MarkerLayer buddyLayer;
        private PelnolorLib.Mapping.DirectionLayer directionLayer;

        /// <summary>
        /// While true, each location update recentres the map on the arrow and clears the
        /// selection. Dragging the map or moving with the direction keys clears it. Key 0 and the
        /// lock-on button set it again.
        /// </summary>
        private bool locked;
        private MenuItem geoTagMenuItem;
        /// <summary>
        /// OnClosing cancels every close while this is false. Only ReallyClose sets it.
        /// </summary>
        private bool reallyClose = false;
        private MenuItem viewTagsMenuItem;
        private MenuItem geoTagOptionsMenuItem;
        /// <summary>
        /// Native handle of this form, read once in the constructor. It is used as the client
        /// window for gesture recognition and for hiding the window at auto-start.
        /// </summary>
        public IntPtr HWND;
        private MenuItem menuItem11;
        private MenuItem registerMenuItem;
        private PelnolorLib.Mapping.ScreenMarkerLayer crosshairLayer;
        /// <summary>
        /// Holds screen pixels, not a latitude and longitude. It is the crosshair's only point, and
        /// resize updates its X and Y in place so the crosshair follows the centre of the form.
        /// </summary>
        private PelnolorLib.Mapping.GeoPoint centerPixels;
        private PelnolorLib.Mapping.InfoLayer infoLayer;
        private ContextMenu contextMenu1;
        private MenuItem menuItem6;
        private MenuItem menuItem7;
        private MenuItem menuItem8;
        private Panel infoPanel;
        private Label secondLabel;
        private Label firstLabel;
        private Label thirdLabel;
        private Label topRightSecondLabel;
        private Label topRightLabel;
        private PelnolorLib.Mapping.SearchPolyLayer searchPolyLayer;
        private PelnolorLib.Mapping.GeoPoint lastPos = new GeoPoint(0,0);
        /// <summary>
        /// The last search's results in list order. ShowSearchResults gives point i the ID i, and
        /// Selected uses a point's ID as the index into this list.
        /// </summary>
        private ArrayList searchResults;

        #endregion

        #region Hashes
        /// <summary>
        /// Username to UserInfo for every buddy shown. Its Count is the total shown in the info
        /// panel.
        /// </summary>
        public Hashtable buddyResults = new Hashtable();
        /// <summary>
        /// Username to point ID on buddyLayer. Selected looks a username up from an ID by scanning
        /// this table.
        /// </summary>
        public Hashtable geoPointHashtable = new Hashtable();
        #endregion
        private PelnolorLib.VelmetorAPI api;
        private PelnolorLib.Helpers.ControlInvoker controlInvoker;
        /// <summary>
        /// Set while a mapInvalidate call is queued, so repeated recentring queues at most one
        /// repaint. mapInvalidate clears it.
        /// </summary>
        private bool invokingMap;
        private PelnolorLib.Directions.Route route;
        private ImageButton zoomInButton;
        private ImageButton zoomOutButton;
        private MenuItem mainMenuItem;
        private MenuItem dashMenuItem;
        private MenuItem zoomInMenuItem;
        private MenuItem sendLocationMenuItem;
        private MenuItem menuItem3;
        private MenuItem menuItem10;
        private MenuItem viewBuddiesMenuItem;
        private MenuItem trackerMenuItem;
        private MenuItem menuItem12;
        private ImageButton lockOnButton;
        private MenuItem viewSearchMenuItem;
        private MenuItem searchMenuItem;
        private MenuItem menuItem4;
        private MenuItem directionsSearchMenuItem;
        private MenuItem viewDirectionsMenuItem;
        private MenuItem listDirectionsMenuItem;
        private MenuItem menuItem9;
        private MenuItem optionsSPMenuItem;
        private MenuItem gpsMenuItem;
        private MenuItem accountMenuItem;
        private MenuItem dataMenuItem;
        private MenuItem powerMenuItem;
        private MenuItem updateMenuItem;
        private MenuItem scanningMenuItem;
        private MenuItem mapOptionsMenuItem;
        private MenuItem aboutMenuItem;
        private MenuItem optionsPPCMenuItem;
        private MenuItem menuItem1;
        private MenuItem bluetoothGPSMenuItem;
        private MenuItem exitMenuItem;
        private MenuItem debugMenuItem;
        private MenuItem debugAlwaysOnMenuItem;
        private MenuItem debugMarkLocationMenuItem;
        private MenuItem zoomOutMenuItem;
        private DashForm dashForm;

        /// <summary>
        /// The point currently picked by keypad navigation or HighlightBuddy. map.Search receives
        /// it as the previous hit, and Deselected clears it.
        /// </summary>
        PelnolorLib.Mapping.MapSearchResult closestDetails = null;
        /// <summary>
        /// Last client size handled by OnResize, so layout reruns only when the size actually
        /// changes.
        /// </summary>
        Size size;
        private PelnolorLib.DebugReporter debugReporter;
        private MenuItem menuItem5;
        private MenuItem menuItem13;
        private MenuItem roadMenuItem;
        private MenuItem satelliteMenuItem;
        private MenuItem hybridMenuItem;

        /// <summary>
        /// InitializeComponent must run first, because everything after it uses the menu items, the
        /// info panel and the buttons it creates.
        /// </summary>
        public MapForm(DashForm velmetorForm, PelnolorLib.VelmetorAPI api)
        {
            this.api = api;
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // when a View changes the capture, this will get the true handle
            // of your window can always be used until the window is destroyed.
            // this also requires Windows.Forms
            base.Capture = true;
            // Taking mouse capture for a moment makes this window the capture owner, so GetCapture
            // returns its handle. Capture is then released.
            HWND = Win32Window.GetCapture();
            base.Capture = false;

            controlInvoker = new ControlInvoker(this);
            dashForm = velmetorForm;


            #region New Map
            int zoom = Settings.Zoom;
            double latitude = Settings.Latitude;
            double longitude = Settings.Longitude;

            // Turns the megabyte setting into a file count at 100 files per megabyte, so a 5 MB
            // setting allows 500 cached files.
            int maxCachedFiles = Settings.TileCacheMB*100;
            string cachePath = Settings.TileCacheLocation;
            bool drawTopTiles = Settings.SaveTopTiles;

            // The map takes the form's size at this moment. resize() at the end of the constructor
            // sets its size again from the final form width and height.
            map = new PelnolorLib.Mapping.Map(this.Size.Width,this.Size.Height,latitude, longitude, zoom, maxCachedFiles, cachePath, drawTopTiles, PelnolorLib.Mapping.Map.GetMapStyleFromIndex(Settings.MapStyle));
            map.pin = new PelnolorLib.Mapping.PushPin("", "", "", 55.865674380489, -4.28421871171383);
            this.Controls.Add(this.map);
            #endregion

            #region New Layers
            // map_MapClicked stops at the first layer in map.Layers that has a point under the
            // tap, so the order in which layers are added can decide which of two overlapping
            // points is picked.
            arrowLayer = new PelnolorLib.Mapping.ArrowLayer(map);
            searchLayer = new PelnolorLib.Mapping.MarkerLayer(map);
            geotagLayer = new PelnolorLib.Mapping.MarkerLayer(map);
            directionLayer = new PelnolorLib.Mapping.DirectionLayer(map);

            geotagLayer.PointColor = Color.Yellow;

            buddyLayer = new PelnolorLib.Mapping.MarkerLayer(map);
            buddyLayer.PointColor = Color.Blue;

            map.AddLayer(searchLayer);
            map.AddLayer(arrowLayer);
            map.AddLayer(geotagLayer);
            map.AddLayer(buddyLayer);
            map.AddLayer(directionLayer);
            #endregion

            #region API Events
            // These events come from the dashboard's API object. Both handlers switch to the UI
            // thread before touching controls.
            velmetorForm.VelmetorAPI.LocationUpdated+=new LocationUpdated(VelmetorAPI_LocationUpdated);
            velmetorForm.VelmetorAPI.GPSStatusChanged+=new GPSStatusChanged(VelmetorAPI_GPSStatusChanged);
            #endregion

            #region Crosshair
            // Screen centre in pixels. A 240-pixel-wide form gives X = 120.
            centerPixels = new GeoPoint(base.Width / 2, base.Height / 2);

            crosshairLayer = new ScreenMarkerLayer(map);
            crosshairLayer.Marker = new TargetMarker();
            crosshairLayer.AddPoint(centerPixels);
            map.AddLayer(crosshairLayer);
            // Stays hidden until the MapMode setter shows it for Browse or Locked.
            crosshairLayer.Visible = false;
            #endregion

            infoLayer = new InfoLayer(map, this.infoPanel);
            map.AddLayer(infoLayer);
            // Shown only when Selected fills the info panel, and hidden again by Deselected.
            infoLayer.Visible = false;

            searchPolyLayer = new SearchPolyLayer(map);
            map.AddLayer(searchPolyLayer);
            searchPolyLayer.Visible = false;

            #region Event Handlers
            map.MapClicked += new MouseEventHandler(map_MapClicked);
            map.KeyDown += new KeyEventHandler(map_KeyDown);
            map.MouseMove += new MouseEventHandler(map_MouseMove);
            map.MapMoved+=new PelnolorLib.Mapping.MapMoved(map_MapMoved);
            map.MouseDown+=new MouseEventHandler(map_MouseDown);
            map.MouseUp+=new MouseEventHandler(map_MouseUp);
            #endregion

            map.CheckMove();



            // The dashboard form handles these three items, not this form.
            searchMenuItem.Click += new EventHandler(velmetorForm.searchMenuItem_Click);
            exitMenuItem.Click += new EventHandler(velmetorForm.exitMenuItem_Click);
            trackerMenuItem.Click+=new EventHandler(velmetorForm.trackerMenuItem_Click);

            // Replace the designer's default check marks with the saved API settings.
            viewBuddiesMenuItem.Checked = api.Settings.BuddyCheckingEnabled;
            viewTagsMenuItem.Checked = api.Settings.GeoTagCheckingEnabled;
            sendLocationMenuItem.Checked = api.Settings.LocationTrackingEnabled;

            // The designer checks all three map styles; this leaves a check only on the saved one
            // and applies that style to the map.
            updateMapStyleMenuItem();

            debugReporter = api.DebugReporter;
            debugReporter.Completed+=new EventHandler(debugReporter_Completed);
            debugReporter.Cancelled+=new EventHandler(debugReporter_Cancelled);
            debugReporter.Failed+=new ThreadExceptionEventHandler(debugReporter_Failed);

            // Without a supported Bluetooth radio the Bluetooth GPS entry is taken off the main
            // menu.
            if(!BluetoothRadio.IsSupported)
            {
                mainMenuItem.MenuItems.Remove(bluetoothGPSMenuItem);
            }

            // Only one options entry is kept: Pocket PC keeps the single Options item, and other
            // platforms keep the Options submenu.
            if(VelmetorAPI.Platform == Platform.PPC)
            {
                mainMenuItem.MenuItems.Remove(optionsSPMenuItem);
            }
            else
            {
                mainMenuItem.MenuItems.Remove(optionsPPCMenuItem);
            }

            // The on-screen zoom and lock buttons exist only on Pocket PC. The lock button starts
            // hidden because the form starts locked.
            if(VelmetorAPI.Platform == Platform.PPC)
            {
                zoomInButton.Image = Images.ZoomIn;
                zoomOutButton.Image = Images.ZoomOut;
                lockOnButton.Image = Images.LockOn;

                lockOnButton.Visible = false;
            }
            else
            {
                this.Controls.Remove(zoomInButton);
                this.Controls.Remove(zoomOutButton);
                this.Controls.Remove(lockOnButton);
            }

            locked = true;

            // Needed here because the resize() that OnResize triggers during InitializeComponent
            // returns early while map is still null.
            resize();
        }

        /// <summary>
        /// Passes the GPS flag to invokeToggleBluetoothGPSButton on the UI thread. Without
        /// Bluetooth support the flag is forced to false, which that method reads as unavailable,
        /// so it enables the item and sets its text.
        /// </summary>
        private void VelmetorAPI_GPSStatusChanged(bool available)
        {
            if (InTheHand.Net.Bluetooth.BluetoothRadio.IsSupported)
            {
                controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(invokeToggleBluetoothGPSButton), available); 
            }
            else
            {
                controlInvoker.Invoke(new PelnolorLib.Helpers.MethodCallInvoker(invokeToggleBluetoothGPSButton), false);
            }
        }

        #region Directional

        /// <summary>
        /// Ends the drag state that map_MouseDown set on the direction layer.
        /// </summary>
        private void map_MouseUp(object sender, MouseEventArgs e)
        {
            directionLayer.Moving = false;
        }

        /// <summary>
        /// Marks the direction layer as moving for as long as a button is held on the map.
        /// </summary>
        private void map_MouseDown(object sender, MouseEventArgs e)
        {
            directionLayer.Moving = true;
        }

        #endregion

        #region Form Events
        /// <summary>
        /// The null check matters because setting ClientSize in InitializeComponent raises OnResize
        /// before the map exists. At 240 wide, the 220-wide panel is centred at x = 10, and the
        /// 32-wide zoom buttons go to 240 - 3 - 32 = 205.
        /// </summary>
        private void resize()
        {
            if (map != null)
            {
                map.Size = new Size(Width, Height);

                centerPixels.X = Width / 2;
                centerPixels.Y = Height / 2;
                infoPanel.Location = new Point((Width - infoPanel.Width) / 2, infoPanel.Location.Y);
                zoomOutButton.Location = new Point(Width - 3 - zoomOutButton.Width, zoomOutButton.Location.Y);
                zoomInButton.Location = new Point(Width - 3 - zoomInButton.Width, zoomInButton.Location.Y);
            }
        }
        #endregion

        #region Map Events; Delegates
        /// <summary>
        /// Sends the visible corners to the API as its request area. Off the UI thread it calls
        /// itself synchronously through Invoke, and an ObjectDisposedException is ignored so a form
        /// that is already gone does not throw.
        /// </summary>
        private void map_MapMoved()
        {
            if(!this.InvokeRequired)
            {
                double TopLeftlatitude = 0;
                double TopLeftlongitude = 0;
                double BottomRightlatitude = 0;
                double BottomRightlongitude = 0;

                map.GetViewport(ref TopLeftlatitude, ref TopLeftlongitude, ref BottomRightlatitude, ref BottomRightlongitude);

                api.SetRequestRect(TopLeftlatitude, TopLeftlongitude, BottomRightlatitude, BottomRightlongitude);

            }
            else
            {
                try
                {
                    Invoke(new ControlInvokeDelegate(map_MapMoved));
                }
                catch (ObjectDisposedException)
                {
                }
            }
        }

        /// <summary>
        /// Write-only. It replaces the list that Selected indexes without changing any points on
        /// the map.
        /// </summary>
        public ArrayList SearchResults
        {
            set
            {
                this.searchResults = value;
            }
        }
        #endregion


        /// <summary>
        /// Only a move with a button held counts as a drag. A drag drops the selection, unlocks the
        /// map from the GPS position and shows the lock-on button.
        /// </summary>
        private void map_MouseMove(object sender, MouseEventArgs e)
        {
            if(e.Button == MouseButtons.None)
            {
                // no button, so no dragging, so don't worry
                return;
            }

            Deselected();

            locked = false;
            lockOnButton.Visible = true;
        }

        #region Map Interaction, Select/Deselect
        /// <summary>
        /// The check compares exact runtime types, so only plain marker layers and the direction
        /// layer are hit-tested, and layers of any other type are skipped. A tap that hits nothing
        /// leaves the current selection as it is.
        /// </summary>
        private void map_MapClicked(object sender, MouseEventArgs e)
        {
            GeoPoint g = null;
            MarkerLayer l = null;

            foreach (Layer layer in this.map.Layers)
            {
                if(layer.GetType() == typeof(MarkerLayer) || layer.GetType() == typeof(DirectionLayer))
                {
                    l = (MarkerLayer)layer;
                    g = l.GetPoint(e.X, e.Y);

                    if(g != null)
                    {
                        break;
                    }
                }
            }

            if(g != null)
            {
                Selected(new MapSearchResult(l, g));
            }
        }

        /// <summary>
        /// Centres the map on the point and highlights it in its layer, then fills the info panel
        /// according to which layer the point belongs to. A layer that matches no case throws, but
        /// only after the map has been centred and the point selected.
        /// </summary>
        public void Selected(MapSearchResult msr)
        {
            GeoPoint g = msr.GeoPoint;

            map.CenterGeoPoint = g;

            MarkerLayer ml = (MarkerLayer)msr.Layer;
            ml.Select(msr.GeoPoint);

            infoLayer.Visible = true;

            // Clears and shows all five labels so nothing from the previous selection remains. The
            // directions case then hides three of them again.
            firstLabel.Text = secondLabel.Text = thirdLabel.Text = topRightLabel.Text = topRightSecondLabel.Text = "";
            firstLabel.Visible = secondLabel.Visible = thirdLabel.Visible = topRightLabel.Visible = topRightSecondLabel.Visible = true;

            if (msr.Layer == searchLayer)
            {
                // The point ID is the index into searchResults. ID 2 in a list of 10 shows "3/10".
                PelnolorLib.WindowsLive.Result res = (PelnolorLib.WindowsLive.Result)this.searchResults[g.getID()];
                this.firstLabel.Text = res.Title;
                this.secondLabel.Text = res.Phone;
                this.thirdLabel.Text = res.Address.AddressLine + ", " + res.Address.PostalCode;
                this.topRightLabel.Text = (g.getID() + 1) + "/" + this.searchResults.Count;
                // Radii under 10 use two decimals, so 7.5 becomes "7.50M". Larger ones are grouped
                // whole numbers, so 1234 becomes "1,234M". Separators follow the current culture.
                string radius = (res.Location.Radius < 10) ? string.Format("{0:f}", res.Location.Radius) + "M" : String.Format("{0:0,0}", res.Location.Radius) + "M";
                this.topRightSecondLabel.Text = radius;
            }
            else if (msr.Layer == buddyLayer)
            {
                int id = g.getID();
                UserInfo ui = null;

                // Reverse lookup from point ID to username by a linear scan. ui stays null if no
                // username has this ID.
                foreach (string s in geoPointHashtable.Keys)
                {
                    if ((int)geoPointHashtable[s] == id)
                    {
                        ui = (UserInfo)this.buddyResults[s];
                        break;
                    }
                }

                if (ui != null)
                {
                    this.firstLabel.Text = ui.UserName;
                    this.topRightLabel.Text = (g.getID() + 1) + "/" + this.buddyResults.Count;
                    string radius = (ui.Radius < 10) ? string.Format("{0:f}", ui.Radius) + "M" : 
String.Format("{0:0,0}", ui.Radius) + "M";
                    this.topRightSecondLabel.Text = radius;
                    // The location time is read as DateTime ticks and shown to the second.
                    this.secondLabel.Text = new DateTime(ui.Location.TimeTicks).ToString("yyyy-MM-dd HH:mm:ss");
                    this.thirdLabel.Text = ui.PhoneNumber;
                }

            }
            else if (msr.Layer == directionLayer)
            {
                // Only the instruction and the distance in miles stay visible. Towards is written
                // into thirdLabel even though that label has just been hidden.
                Direction d = directionLayer.GetDirectionForPoint(g);
                firstLabel.Text = d.Instruction;
                topRightLabel.Text = d.Distance + " miles";

                secondLabel.Visible = thirdLabel.Visible = topRightSecondLabel.Visible = false;
                thirdLabel.Text = d.Towards;
            }
            else
            {
                #region Unknown Layer Type
                throw new Exception("Unable to locate selected layer");
                #endregion
            }

            infoPanel.Visible = true;

            map.Invalidate();
        }

        /// <summary>
        /// Clears the selection in the search, buddy and geotag layers and hides the info layer and
        /// panel. The direction layer's selection is not cleared here. Off the UI thread it calls
        /// itself through Invoke.
        /// </summary>
        private void Deselected()
        {
            if(!this.InvokeRequired)
            {
                closestDetails = null;

                searchLayer.Select(null);
                buddyLayer.Select(null);
                geotagLayer.Select(null);

                infoLayer.Visible=false;

                infoPanel.Visible=false;
            }
            else
            {
                try
                {
                    Invoke(new ControlInvokeDelegate(Deselected));
                }
                catch (ObjectDisposedException)
                {
                }
            }
        }
        #endregion



        #region LiveCenter Stuff
        /// <summary>
        /// Moves only from Locked down to Browse, so it has no effect in any other mode.
        /// </summary>
        private void map_UnsnappedFromTarget()
        {
            if (MapMode == MapMode.Locked)
                MapMode = MapMode.Browse;
        }

        private void map_SnappedToTarget()
        {
            MapMode = MapMode.Locked;
        }
        #endregion

        /// <summary>
        /// Invalid fixes are dropped. The first valid fix creates the arrow and zooms to level 16.
        /// Later fixes only move and rotate the arrow. Off the UI thread the call is re-invoked
        /// synchronously with the same Location.
        /// </summary>
        void VelmetorAPI_LocationUpdated(Location loc)
        {
            
            if(!this.InvokeRequired)
            {
                if(!loc.IsValid)
                {
                    return;
                }

                if(myArrow == null)
                {
                    myArrow = new Arrow();
                    arrowLayer.AddArrow(myArrow);

                    // Runs only for the first fix, because myArrow is null only until then.
                    map.ZoomLevel = 16;// first time, move in closer

                }

                // The GeoPoint holds longitude in X and latitude in Y.
                myArrow.GeoPoint.X = loc.Longitude;
                myArrow.GeoPoint.Y = loc.Latitude;
                // The cast drops the fraction, so a heading of 271.9 becomes 271.
                myArrow.Angle = (int)api.Heading;

                if(locked)
                {
                    map.CenterGeoPoint = myArrow.GeoPoint;
                    Deselected();
                }

                map.Invalidate();
            }
            else
            {
                try
                {
                    Invoke(new LocationUpdated(this.VelmetorAPI_LocationUpdated), loc);
                }
                catch (ObjectDisposedException)
                {
                }
            }

        }

        /// <summary>
        /// The argument array is ignored. Clearing invokingMap after the repaint lets the next
        /// recentre queue another one.
        /// </summary>
        private void mapInvalidate(object[] os)
        {
            map.Invalidate();
            this.invokingMap = false;
        }

        /// <summary>
        /// The GeoPoint of the current keypad selection, or null when nothing is selected.
        /// </summary>
        private GeoPoint closest
        {

            get
            {
                if (closestDetails != null)
                    return closestDetails.GeoPoint;
                else
                    return null;

            }

        }

        /// <summary>
        /// Enter with a selection first asks the shell whether the press was a tap-and-hold at the
        /// centre of the map. If it was, the context menu opens and nothing else happens. Otherwise
        /// the direction keys move the selection, key 0 recentres on the user, and M simulates a
        /// fix.
        /// </summary>
        private void map_KeyDown(object sender, KeyEventArgs e)
        {
            #region Enter Keypress, PPC: Context menu
            if ((this.closest!=null) && (e.KeyCode == Keys.Enter))
            {
                // Context menu
                PelnolorLib.Helpers.Native.SHRGINFO s = new PelnolorLib.Helpers.Native.SHRGINFO();
                // The native structure must state its own size before the call.
                s.cbSize = (uint)Marshal.SizeOf(s);
                s.hwndClient = this.HWND;
                s.x = (map.Width) / 2;
                s.y = map.Height / 2;
                s.dwFlags = PelnolorLib.Helpers.Native.SHRG_RETURNCMD;

                // With SHRG_RETURNCMD the call returns the recognised gesture instead of sending
                // it on. GN_CONTEXTMENU means a tap-and-hold.
                int res = PelnolorLib.Helpers.Native.SHRecognizeGesture(s);

                    if (res == PelnolorLib.Helpers.Native.GN_CONTEXTMENU)
                    {
                        contextMenu1.Show(this, new Point(map.Width / 2, map.Height / 2));
                        e.Handled = true;
                        return;
                    }

            }
            #endregion

            GeoPoint center = map.CenterGeoPoint;
            int w = (map.Width) / 4;
            int h = map.Height / 4;
            // Pixel centre of the map, used as the starting point of the search triangle.
            Point p = map.CenterPoint;


            // Arrow keys, W/A/S/D and the keypad digits 2, 4, 6 and 8 all map to the four compass
            // directions.
            switch (e.KeyCode)
            {
                case Keys.Up:
                case Keys.W:
                case Keys.D2:

                    #region Top
                    locked = false;

                    dashForm.UpdateChangeStatus("Hit 0 to center on your position");
                    lockOnButton.Visible = true;

                    // Searches the triangle north of the centre, starting from the previous hit. A
                    // null result leads to Deselected after the switch.
                    closestDetails = this.map.Search(GetMapSearchPoly(CompassDirection.North, p.X, p.Y), center, closestDetails, CompassDirection.North);
                    break;
                         #endregion
                case Keys.Down:
                case Keys.S:
                case Keys.D8:

                    #region Bottom
                    locked = false;

                    dashForm.UpdateChangeStatus("Hit 0 to center on your position");
                    lockOnButton.Visible = true;

                    closestDetails = this.map.Search(GetMapSearchPoly(CompassDirection.South, p.X, p.Y), center, closestDetails, CompassDirection.South);
                    break;
                         #endregion
                case Keys.Left:
                case Keys.A:
                case Keys.D4:

                    #region Left
                    locked = false;

                    dashForm.UpdateChangeStatus("Hit 0 to center on your position");
                    lockOnButton.Visible = true;

                    closestDetails = this.map.Search(GetMapSearchPoly(CompassDirection.West, p.X, p.Y), center, closestDetails, CompassDirection.West);
                    break;
                         #endregion
                case Keys.Right:
                case Keys.D:
                case Keys.D6:

                    #region Right
                    locked = false;

                    dashForm.UpdateChangeStatus("Hit 0 to center on your position");
                    lockOnButton.Visible = true;

                    closestDetails = this.map.Search(GetMapSearchPoly(CompassDirection.East, p.X, p.Y), center, closestDetails, CompassDirection.East);
                    break;
                         #endregion
                case Keys.M:

                    // Simulates a GPS fix at the map centre.
                    fakePos();
                    break;

                // Locks to the GPS position again. If no fix has come yet, only the flag changes
                // and the map stays where it is.
                case Keys.D0:
                    #region Center On Me
                    locked = true;
                    if (myArrow != null)
                    {
                        map.CenterGeoPoint = myArrow.GeoPoint;
                        Deselected();

                        if (!invokingMap)
                        {
                            invokingMap = true;
                            // The repaint is queued rather than done here, and invokingMap keeps a
                            // second press from queuing another one.
                            controlInvoker.BeginInvoke(new MethodCallInvoker(this.mapInvalidate), new object[] { "" });
                        }

                    }
                    break;
                    #endregion


            }

            // Runs for every key, including keys the switch does not handle. Any selection is
            // shown again and centred, and with none the panel is hidden. Key 0 always ends here
            // with no selection, because Deselected has just cleared closestDetails.
            if (closest != null)
            {
                Selected(closestDetails);

                // Enter, F9 and keypad 5 are left unhandled so they still reach other key
                // handling.
                if (e.KeyCode != Keys.Enter && e.KeyCode != Keys.F9 && e.KeyCode != Keys.D5)
                {
                    e.Handled = true;
                }
            }
            else
            {
                Deselected();
            }

            lastPos = center;

        }

        /// <summary>
        /// Feeds the map centre through the normal location handler, so the arrow moves there and,
        /// while locked, the map recentres on it. The third argument is given as 1.0.
        /// </summary>
        private void fakePos()
        {
            GeoPoint g = this.map.CenterGeoPoint;
            double lat = g.Latitude;
            double lon = g.Longitude;

            Location l = new Location(lon, lat, 1.0D);
            VelmetorAPI_LocationUpdated(l);
        }

        /// <summary>
        /// Returns a closed ring of four points (the apex is repeated at the end) over one
        /// quarter-screen plus one pixel on the chosen side of (X, Y). The ring is converted from
        /// pixels to longitude and latitude using the current view.
        /// </summary>
        public GeoPolygon GetMapSearchPoly(CompassDirection dir, int X, int Y)
        {
            Point[] points = new Point[4];

            int dw = (map.Width) / 4 + 1;
            int dh = map.Height / 4 + 1;

            int xt = X, yt = Y;
            int ym = 0, yb = 0;
            int xl = 0, xr = 0;
            switch (dir)
            {
                // Each case builds a triangle with its apex one pixel from the centre towards the
                // chosen side. The other two corners sit a quarter-screen plus one pixel out on
                // that side. On the 240x266 designer size, dw = 61 and dh = 67. North from (120,133)
                // then gives (120,134), (59,66) and (181,66).
                case CompassDirection.North: yt++; ym = Y - dh; yb = Y - dh; xl = X - dw; xr = X + dw; break;
                // East from (120,133) on the 240x266 size: (119,133), (181,66) and (181,200).
                case CompassDirection.East: xt--; ym = Y - dh; yb = Y + dh; xl = X + dw; xr = xl; break;
                // South from (120,133): (120,132), (181,200) and (59,200).
                case CompassDirection.South: yt--; ym = Y + dh; yb = ym; xl = X + dw; xr = X - dw; break;
                // West from (120,133): (121,133), (59,200) and (59,66).
                case CompassDirection.West: xt++; ym = Y + dh; yb = Y - dh; xl = X - dw; xr = xl; break;
            }

            points[0] = new Point(xt, yt);
            points[1] = new Point(xl, ym);
            points[2] = new Point(xr, yb);
            // The first point is repeated so the ring is closed.
            points[3] = new Point(xt, yt);


            PelnolorLib.Mapping.GeoPolygon gp = new GeoPolygon();
            foreach (Point p in points)
            {
                gp.addPoint(this.map.XToLongitude(p.X), this.map.YToLatitude(p.Y));

            }
            return gp;

        }

        /// <summary>
        /// Exposes the map control to other forms, for example the map options dialog.
        /// </summary>
        public PelnolorLib.Mapping.Map Map
        {
            get { return this.map; }
        }

        #region Form Events
        /// <summary>
        /// Fix for pocket pc to handle repaint
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            // The first call comes from InitializeComponent, while size is still empty and map is
            // still null. size is stored, but resize() does nothing at that point.
            base.OnResize(e);

            if (size != this.ClientSize)
            {
                size = this.ClientSize;
                resize();
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.zoomOutMenuItem = new System.Windows.Forms.MenuItem();
            this.mainMenuItem = new System.Windows.Forms.MenuItem();
            this.dashMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem5 = new System.Windows.Forms.MenuItem();
            this.zoomInMenuItem = new System.Windows.Forms.MenuItem();
            this.sendLocationMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.menuItem10 = new System.Windows.Forms.MenuItem();
            this.viewBuddiesMenuItem = new System.Windows.Forms.MenuItem();
            this.trackerMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem13 = new System.Windows.Forms.MenuItem();
            this.roadMenuItem = new System.Windows.Forms.MenuItem();
            this.satelliteMenuItem = new System.Windows.Forms.MenuItem();
            this.hybridMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem12 = new System.Windows.Forms.MenuItem();
            this.viewSearchMenuItem = new System.Windows.Forms.MenuItem();
            this.searchMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.directionsSearchMenuItem = new System.Windows.Forms.MenuItem();
            this.viewDirectionsMenuItem = new System.Windows.Forms.MenuItem();
            this.listDirectionsMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem9 = new System.Windows.Forms.MenuItem();
            this.optionsSPMenuItem = new System.Windows.Forms.MenuItem();
            this.gpsMenuItem = new System.Windows.Forms.MenuItem();
            this.accountMenuItem = new System.Windows.Forms.MenuItem();
            this.dataMenuItem = new System.Windows.Forms.MenuItem();
            this.powerMenuItem = new System.Windows.Forms.MenuItem();
            this.updateMenuItem = new System.Windows.Forms.MenuItem();
            this.scanningMenuItem = new System.Windows.Forms.MenuItem();
            this.mapOptionsMenuItem = new System.Windows.Forms.MenuItem();
            this.aboutMenuItem = new System.Windows.Forms.MenuItem();
            this.optionsPPCMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.bluetoothGPSMenuItem = new System.Windows.Forms.MenuItem();
            this.exitMenuItem = new System.Windows.Forms.MenuItem();
            this.debugMenuItem = new System.Windows.Forms.MenuItem();
            this.debugAlwaysOnMenuItem = new System.Windows.Forms.MenuItem();
            MenuItem cancelDebugMenuItem = new System.Windows.Forms.MenuItem();
            this.debugMarkLocationMenuItem = new System.Windows.Forms.MenuItem();
            this.menuItem11 = new System.Windows.Forms.MenuItem();
            this.viewTagsMenuItem = new System.Windows.Forms.MenuItem();
            this.geoTagMenuItem = new System.Windows.Forms.MenuItem();
            this.geoTagOptionsMenuItem = new System.Windows.Forms.MenuItem();
            this.registerMenuItem = new System.Windows.Forms.MenuItem();
            this.contextMenu1 = new System.Windows.Forms.ContextMenu();
            this.menuItem6 = new System.Windows.Forms.MenuItem();
            this.menuItem7 = new System.Windows.Forms.MenuItem();
            this.menuItem8 = new System.Windows.Forms.MenuItem();
            this.infoPanel = new System.Windows.Forms.Panel();
            this.secondLabel = new System.Windows.Forms.Label();
            this.thirdLabel = new System.Windows.Forms.Label();
            this.topRightSecondLabel = new System.Windows.Forms.Label();
            this.firstLabel = new System.Windows.Forms.Label();
            this.topRightLabel = new System.Windows.Forms.Label();
            this.zoomInButton = new PelnolorLib.UI.ImageButton();
            this.zoomOutButton = new PelnolorLib.UI.ImageButton();
            this.lockOnButton = new PelnolorLib.UI.ImageButton();
            this.infoPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // cancelDebugMenuItem
            // 
            cancelDebugMenuItem.Text = "Cancel Debug";
            cancelDebugMenuItem.Click += new System.EventHandler(this.cancelDebugMenuItem_Click);
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.zoomOutMenuItem);
            this.mainMenu1.MenuItems.Add(this.mainMenuItem);
            // 
            // zoomOutMenuItem
            // 
            this.zoomOutMenuItem.Text = "Zoom Out";
            this.zoomOutMenuItem.Click += new System.EventHandler(this.zoomOutMenuItem_Click);
            // 
            // mainMenuItem
            // 
            this.mainMenuItem.MenuItems.Add(this.dashMenuItem);
            this.mainMenuItem.MenuItems.Add(this.menuItem5);
            this.mainMenuItem.MenuItems.Add(this.zoomInMenuItem);
            this.mainMenuItem.MenuItems.Add(this.sendLocationMenuItem);
            this.mainMenuItem.MenuItems.Add(this.menuItem3);
            this.mainMenuItem.MenuItems.Add(this.menuItem10);
            this.mainMenuItem.MenuItems.Add(this.menuItem13);
            this.mainMenuItem.MenuItems.Add(this.menuItem12);
            this.mainMenuItem.MenuItems.Add(this.menuItem4);
            this.mainMenuItem.MenuItems.Add(this.menuItem9);
            this.mainMenuItem.MenuItems.Add(this.optionsSPMenuItem);
            this.mainMenuItem.MenuItems.Add(this.optionsPPCMenuItem);
            this.mainMenuItem.MenuItems.Add(this.menuItem1);
            this.mainMenuItem.MenuItems.Add(this.bluetoothGPSMenuItem);
            this.mainMenuItem.MenuItems.Add(this.exitMenuItem);
            this.mainMenuItem.MenuItems.Add(this.debugMenuItem);
            this.mainMenuItem.Text = "Menu";
            this.mainMenuItem.Popup += new System.EventHandler(this.mainMenuItem_Popup);
            // 
            // dashMenuItem
            // 
            this.dashMenuItem.Text = "Go To Dashboard";
            this.dashMenuItem.Click += new System.EventHandler(this.dashMenuItem_Click);
            // 
            // menuItem5
            // 
            this.menuItem5.Text = "-";
            // 
            // zoomInMenuItem
            // 
            this.zoomInMenuItem.Text = "Zoom In";
            this.zoomInMenuItem.Click += new System.EventHandler(this.zoomInButton_Click);
            // 
            // sendLocationMenuItem
            // 
            this.sendLocationMenuItem.Text = "Appear visible";
            this.sendLocationMenuItem.Click += new System.EventHandler(this.sendLocationMenuItem_Click);
            // 
            // menuItem3
            // 
            this.menuItem3.Text = "-";
            // 
            // menuItem10
            // 
            this.menuItem10.MenuItems.Add(this.viewBuddiesMenuItem);
            this.menuItem10.MenuItems.Add(this.trackerMenuItem);
            this.menuItem10.Text = "Buddies";
            // 
            // viewBuddiesMenuItem
            // 
            this.viewBuddiesMenuItem.Checked = true;
            this.viewBuddiesMenuItem.Text = "Update Live";
            this.viewBuddiesMenuItem.Click += new System.EventHandler(this.viewBuddiesMenuItem_Click);
            // 
            // trackerMenuItem
            // 
            this.trackerMenuItem.Text = "List...";
            // 
            // menuItem13
            // 
            this.menuItem13.MenuItems.Add(this.roadMenuItem);
            this.menuItem13.MenuItems.Add(this.satelliteMenuItem);
            this.menuItem13.MenuItems.Add(this.hybridMenuItem);
            this.menuItem13.Text = "Map";
            // 
            // roadMenuItem
            // 
            this.roadMenuItem.Checked = true;
            this.roadMenuItem.Text = "Road";
            this.roadMenuItem.Click += new System.EventHandler(this.roadMenuItem_Click);
            // 
            // satelliteMenuItem
            // 
            this.satelliteMenuItem.Checked = true;
            this.satelliteMenuItem.Text = "Satellite";
            this.satelliteMenuItem.Click += new System.EventHandler(this.satelliteMenuItem_Click);
            // 
            // hybridMenuItem
            // 
            this.hybridMenuItem.Checked = true;
            this.hybridMenuItem.Text = "Hybrid";
            this.hybridMenuItem.Click += new System.EventHandler(this.hybridMenuItem_Click);
            // 
            // menuItem12
            // 
            this.menuItem12.MenuItems.Add(this.viewSearchMenuItem);
            this.menuItem12.MenuItems.Add(this.searchMenuItem);
            this.menuItem12.Text = "Search";
            // 
            // viewSearchMenuItem
            // 
            this.viewSearchMenuItem.Checked = true;
            this.viewSearchMenuItem.Text = "Show result on map";
            this.viewSearchMenuItem.Click += new System.EventHandler(this.viewSearchMenuItem_Click);
            // 
            // searchMenuItem
            // 
            this.searchMenuItem.Text = "Search...";
            // 
            // menuItem4
            // 
            this.menuItem4.MenuItems.Add(this.directionsSearchMenuItem);
            this.menuItem4.MenuItems.Add(this.viewDirectionsMenuItem);
            this.menuItem4.MenuItems.Add(this.listDirectionsMenuItem);
            this.menuItem4.Text = "Directions";
            // 
            // directionsSearchMenuItem
            // 
            this.directionsSearchMenuItem.Text = "Search...";
            this.directionsSearchMenuItem.Click += new System.EventHandler(this.directionsSearchMenuItem_Click);
            // 
            // viewDirectionsMenuItem
            // 
            this.viewDirectionsMenuItem.Enabled = false;
            this.viewDirectionsMenuItem.Text = "Show result on map";
            this.viewDirectionsMenuItem.Click += new System.EventHandler(this.viewDirectionsMenuItem_Click);
            // 
            // listDirectionsMenuItem
            // 
            this.listDirectionsMenuItem.Enabled = false;
            this.listDirectionsMenuItem.Text = "View List...";
            this.listDirectionsMenuItem.Click += new System.EventHandler(this.listDirectionsMenuItem_Click);
            // 
            // menuItem9
            // 
            this.menuItem9.Text = "-";
            // 
            // optionsSPMenuItem
            // 
            this.optionsSPMenuItem.MenuItems.Add(this.gpsMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.accountMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.dataMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.powerMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.updateMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.scanningMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.mapOptionsMenuItem);
            this.optionsSPMenuItem.MenuItems.Add(this.aboutMenuItem);
            this.optionsSPMenuItem.Text = "Options";
            this.optionsSPMenuItem.Click += new System.EventHandler(this.optionsSPMenuItem_Click);
            // 
            // gpsMenuItem
            // 
            this.gpsMenuItem.Text = "GPS...";
            this.gpsMenuItem.Click += new System.EventHandler(this.gpsMenuItem_Click);
            // 
            // accountMenuItem
            // 
            this.accountMenuItem.Text = "Account...";
            this.accountMenuItem.Click += new System.EventHandler(this.accountMenuItem_Click);
            // 
            // dataMenuItem
            // 
            this.dataMenuItem.Text = "Data...";
            this.dataMenuItem.Click += new System.EventHandler(this.dataMenuItem_Click);
            // 
            // powerMenuItem
            // 
            this.powerMenuItem.Text = "Power...";
            this.powerMenuItem.Click += new System.EventHandler(this.powerMenuItem_Click);
            // 
            // updateMenuItem
            // 
            this.updateMenuItem.Text = "Update...";
            this.updateMenuItem.Click += new System.EventHandler(this.updateMenuItem_Click);
            // 
            // scanningMenuItem
            // 
            this.scanningMenuItem.Text = "Scanning...";
            this.scanningMenuItem.Click += new System.EventHandler(this.scanningMenuItem_Click);
            // 
            // mapOptionsMenuItem
            // 
            this.mapOptionsMenuItem.Text = "Map...";
            this.mapOptionsMenuItem.Click += new System.EventHandler(this.mapOptionsMenuItem_Click);
            // 
            // aboutMenuItem
            // 
            this.aboutMenuItem.Text = "About...";
            this.aboutMenuItem.Click += new System.EventHandler(this.aboutMenuItem_Click);
            // 
            // optionsPPCMenuItem
            // 
            this.optionsPPCMenuItem.Text = "Options...";
            this.optionsPPCMenuItem.Click += new System.EventHandler(this.optionsPPCMenuItem_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.Text = "-";
            // 
            // bluetoothGPSMenuItem
            // 
            this.bluetoothGPSMenuItem.Text = "Bluetooth GPS";
            this.bluetoothGPSMenuItem.Click += new System.EventHandler(this.bluetoothGPSMenuItem_Click);
            // 
            // exitMenuItem
            // 
            this.exitMenuItem.Text = "Exit";
            // 
            // debugMenuItem
            // 
            this.debugMenuItem.MenuItems.Add(this.debugAlwaysOnMenuItem);
            this.debugMenuItem.MenuItems.Add(cancelDebugMenuItem);
            this.debugMenuItem.MenuItems.Add(this.debugMarkLocationMenuItem);
            this.debugMenuItem.Text = "Debug";
            this.debugMenuItem.Popup += new System.EventHandler(this.debugMenuItem_Popup);
            // 
            // debugAlwaysOnMenuItem
            // 
            this.debugAlwaysOnMenuItem.Text = "Always On";
            this.debugAlwaysOnMenuItem.Click += new System.EventHandler(this.debugAlwaysOnMenuItem_Click);
            // 
            // debugMarkLocationMenuItem
            // 
            this.debugMarkLocationMenuItem.Text = "Mark Location";
            this.debugMarkLocationMenuItem.Click += new System.EventHandler(this.debugMarkLocationMenuItem_Click);
            // 
            // menuItem11
            // 
            this.menuItem11.Text = "";
            // 
            // viewTagsMenuItem
            // 
            this.viewTagsMenuItem.Checked = true;
            this.viewTagsMenuItem.Text = "Update Live";
            this.viewTagsMenuItem.Click += new System.EventHandler(this.viewTagsMenuItem_Click);
            // 
            // geoTagMenuItem
            // 
            this.geoTagMenuItem.Text = "List...";
            // 
            // geoTagOptionsMenuItem
            // 
            this.geoTagOptionsMenuItem.Text = "";
            // 
            // registerMenuItem
            // 
            this.registerMenuItem.Text = "";
            // 
            // contextMenu1
            // 
            this.contextMenu1.MenuItems.Add(this.menuItem6);
            this.contextMenu1.MenuItems.Add(this.menuItem7);
            this.contextMenu1.MenuItems.Add(this.menuItem8);
            // 
            // menuItem6
            // 
            this.menuItem6.Text = "Call";
            // 
            // menuItem7
            // 
            this.menuItem7.Text = "Add to Contacts";
            // 
            // menuItem8
            // 
            this.menuItem8.Text = "Zoom to Markers";
            // 
            // infoPanel
            // 
            this.infoPanel.BackColor = System.Drawing.Color.Black;
            this.infoPanel.Controls.Add(this.secondLabel);
            this.infoPanel.Controls.Add(this.thirdLabel);
            this.infoPanel.Controls.Add(this.topRightSecondLabel);
            this.infoPanel.Controls.Add(this.firstLabel);
            this.infoPanel.Controls.Add(this.topRightLabel);
            this.infoPanel.Location = new System.Drawing.Point(10, 10);
            this.infoPanel.Name = "infoPanel";
            this.infoPanel.Size = new System.Drawing.Size(220, 51);
            this.infoPanel.Visible = false;
            // 
            // secondLabel
            // 
            this.secondLabel.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.secondLabel.ForeColor = System.Drawing.Color.LightGray;
            this.secondLabel.Location = new System.Drawing.Point(3, 18);
            this.secondLabel.Name = "secondLabel";
            this.secondLabel.Size = new System.Drawing.Size(169, 15);
            this.secondLabel.Text = "0141 123 1234";
            // 
            // thirdLabel
            // 
            this.thirdLabel.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.thirdLabel.ForeColor = System.Drawing.Color.LightGray;
            this.thirdLabel.Location = new System.Drawing.Point(3, 35);
            this.thirdLabel.Name = "thirdLabel";
            this.thirdLabel.Size = new System.Drawing.Size(214, 14);
            this.thirdLabel.Text = "12 Main Street\r\nGlasgow\r\nLanarkshire\r\nG12 832";
            // 
            // topRightSecondLabel
            // 
            this.topRightSecondLabel.BackColor = System.Drawing.Color.Black;
            this.topRightSecondLabel.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.topRightSecondLabel.ForeColor = System.Drawing.Color.LightGray;
            this.topRightSecondLabel.Location = new System.Drawing.Point(178, 18);
            this.topRightSecondLabel.Name = "topRightSecondLabel";
            this.topRightSecondLabel.Size = new System.Drawing.Size(39, 15);
            this.topRightSecondLabel.Text = "1.4M";
            this.topRightSecondLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // firstLabel
            // 
            this.firstLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.firstLabel.ForeColor = System.Drawing.Color.White;
            this.firstLabel.Location = new System.Drawing.Point(3, 0);
            this.firstLabel.Name = "firstLabel";
            this.firstLabel.Size = new System.Drawing.Size(169, 51);
            this.firstLabel.Text = "Papa Johns";
            // 
            // topRightLabel
            // 
            this.topRightLabel.BackColor = System.Drawing.Color.Black;
            this.topRightLabel.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.topRightLabel.ForeColor = System.Drawing.Color.LightGray;
            this.topRightLabel.Location = new System.Drawing.Point(178, 0);
            this.topRightLabel.Name = "topRightLabel";
            this.topRightLabel.Size = new System.Drawing.Size(39, 33);
            this.topRightLabel.Text = "1/10";
            this.topRightLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // zoomInButton
            // 
            this.zoomInButton.Location = new System.Drawing.Point(205, 115);
            this.zoomInButton.Name = "zoomInButton";
            this.zoomInButton.Size = new System.Drawing.Size(32, 32);
            this.zoomInButton.TabIndex = 1;
            this.zoomInButton.Text = "imageButton1";
            this.zoomInButton.Click += new System.EventHandler(this.zoomInButton_Click);
            // 
            // zoomOutButton
            // 
            this.zoomOutButton.Location = new System.Drawing.Point(205, 153);
            this.zoomOutButton.Name = "zoomOutButton";
            this.zoomOutButton.Size = new System.Drawing.Size(32, 32);
            this.zoomOutButton.TabIndex = 2;
            this.zoomOutButton.Text = "imageButton1";
            this.zoomOutButton.Click += new System.EventHandler(this.zoomOutButton_Click);
            // 
            // lockOnButton
            // 
            this.lockOnButton.Location = new System.Drawing.Point(205, 191);
            this.lockOnButton.Name = "lockOnButton";
            this.lockOnButton.Size = new System.Drawing.Size(32, 32);
            this.lockOnButton.TabIndex = 3;
            this.lockOnButton.Text = "imageButton1";
            this.lockOnButton.Click += new System.EventHandler(this.lockOnButton_Click);
            // 
            // MapForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 266);
            this.Controls.Add(this.lockOnButton);
            this.Controls.Add(this.infoPanel);
            this.Controls.Add(this.zoomInButton);
            this.Controls.Add(this.zoomOutButton);
            this.Menu = this.mainMenu1;
            this.Name = "MapForm";
            this.Text = "Velmetor";
            this.Load += new System.EventHandler(this.MapForm_Load);
            this.Activated += new System.EventHandler(this.MapForm_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.MapForm_Closing);
            this.infoPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Shows the dashboard and runs its activation by hand, then updates its appear-visible
        /// control from the saved setting.
        /// </summary>
        private void dashMenuItem_Click(object sender, System.EventArgs e)
        {
            this.dashForm.Show();
            // Run the dashboard's activation here too (it hides this form and takes back the
            // status line): under Mono, a dashboard hidden while still active, as after a start-up
            // dialog, raises no Activated when shown again.
            this.dashForm.Velmetor_Activated(this, e);
            this.dashForm.UpdateApearVisibleButton();
        }

        /// <summary>
        /// The dashboard is hidden whenever the map is active. Only on the first activation, and
        /// only when started with the auto-start setting, both native windows are hidden as well.
        /// </summary>
        private void MapForm_Activated(object sender, System.EventArgs e)
        {
            dashForm.Visible = false;

            if(PelnolorLib.Helpers.Tools.FirstAppear)
            {
                PelnolorLib.Helpers.Tools.FirstAppear = false;

                if(Settings.AutoStartArg)
                {
                    PelnolorLib.Helpers.Tools.HideWindow(this.HWND);
                    PelnolorLib.Helpers.Tools.HideWindow(this.dashForm.HWND);
                }
            }
        }

        private void MapForm_Load(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// The base call raises Closing, so MapForm_Closing saves the position on every attempt,
        /// even one that is cancelled here.
        /// </summary>
        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            e.Cancel = !this.reallyClose;

            base.OnClosing (e);
        }

        private void lockMenuItem_Click(object sender, System.EventArgs e)
        {
        }

        private void zoomOutMenuItem_Click(object sender, EventArgs e)
        {
            map.ZoomOut();
        }

        /// <summary>
        /// The flag must be set before Close, or OnClosing would cancel the close.
        /// </summary>
        public void ReallyClose()
        {
            reallyClose = true;
            this.Close();
        }

        #region Setting Up Points on Layers

        /// <summary>
        /// Highlight and open a buddy's info view
        /// </summary>
        /// <param name="username">The buddy's username</param>
        internal void HighlightBuddy(string username)
        {
            // An unknown username does nothing. Storing the result in closestDetails lets keypad
            // navigation continue from this buddy.
            if (this.geoPointHashtable.ContainsKey(username))
            {
                closestDetails = new MapSearchResult(this.buddyLayer,
                    this.buddyLayer.GetGeoPoint((int)this.geoPointHashtable[username]));
                this.Selected(closestDetails);

                this.Invalidate();
            }
        }

        /// <summary>
        /// Display the buddy location results on the map
        /// </summary>
        /// <param name="results"></param>
        internal void ShowBuddyResults(UserInfo[] results)
        {
            // New buddies' point IDs continue from the current number of buddies; a buddy already
            // shown keeps its ID. The ID is stored in geoPointHashtable and set on the point, so
            // selection can map back to a username.
            int nextId = this.buddyResults.Count;

            // Loop through the new results
            for (int i = 0; i < results.Length; i++)
            {
                // A buddy not yet shown gets the next free ID.
                int id = nextId;
                // If the results are for a buddy that is already on the map, firstly remove it..
                if (this.geoPointHashtable.ContainsKey(results[i].UserName))
                {
                    // A buddy already shown keeps its old ID. Its old point and table entries are
                    // removed first, because Hashtable.Add throws on a key that is already
                    // present.
                    id = (int)this.geoPointHashtable[results[i].UserName];
                    this.buddyLayer.removeGeoPoint(this.buddyLayer.GetGeoPoint((int)this.geoPointHashtable[results[i].UserName]));
                    this.geoPointHashtable.Remove(results[i].UserName);
                    this.buddyResults.Remove(results[i].UserName);
                }

                // Add them to the layer
                GeoPoint point = new GeoPoint(results[i].Location.Longitude,
                    results[i].Location.Latitude);

                this.geoPointHashtable.Add(results[i].UserName, id);

                this.buddyLayer.addGeoPoint(point);
                this.buddyResults.Add(results[i].UserName, results[i]);
                // The ID is set after the point is added; a new buddy advances nextId for the next one.
                point.setID(id);
                if (id == nextId)
                    nextId++;
            }

            // Browse mode shows the black crosshair.
            MapMode = MapMode.Browse;

            // nextId counts every buddy shown so far, not only this batch, so the layer is shown
            // as soon as any buddy exists.
            if (nextId > 0)
            {
                buddyLayer.Visible = true;
            }

            this.Invalidate();
        }
        #endregion

        /// <summary>
        /// Passes focus on to the map, because key handling is attached to map.KeyDown, not to the
        /// form.
        /// </summary>
        protected override void OnGotFocus(System.EventArgs e)
        {
            base.OnGotFocus (e);
            if (map != null)
                map.Focus();

        }

        /// <summary>
        /// Replaces the list, rebuilds the layer with IDs matching list positions, forces the layer
        /// and its menu check on, and selects one result. A selected value of 0 or less picks the
        /// first result. An empty list selects nothing.
        /// </summary>
        internal void ShowSearchResults(System.Collections.ArrayList results, int selected)
        {
            this.searchResults = results;

            this.searchLayer.Clear();

            searchLayer.Visible = viewSearchMenuItem.Checked = true;

            int index = 0;
            foreach (PelnolorLib.WindowsLive.Result r in results)
            {
                this.searchLayer.addGeoPoint(new GeoPoint(index, r.Location.Longitude, r.Location.Latitude));
                index++;
            }

            MapMode = MapMode.Browse;

            if (results.Count > 0)
            {
                if (selected > 0)
                {
                    this.Selected(new MapSearchResult(
                        this.searchLayer, this.searchLayer.GetGeoPoint(selected)));
                }
                else
                {
                    this.Selected(new MapSearchResult(
                        this.searchLayer, this.searchLayer.GetGeoPoint(0)));
                }
            }

        }

        /// <summary>
        /// Saves the zoom and the centre so the next start reopens the same view.
        /// </summary>
        private void MapForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Settings.Zoom = this.Map.ZoomLevel;
            GeoPoint g = this.Map.CenterGeoPoint;
            Settings.Latitude = g.Latitude;
            Settings.Longitude = g.Longitude;
        }

        /// <summary>
        /// Changes only the visibility of the search layer. Nothing is saved.
        /// </summary>
        private void viewSearchMenuItem_Click(object sender, System.EventArgs e)
        {
            viewSearchMenuItem.Checked = searchLayer.Visible =!viewSearchMenuItem.Checked;
        }

        /// <summary>
        /// Toggles the geotag layer and saves the choice as the geotag-checking setting.
        /// </summary>
        private void viewTagsMenuItem_Click(object sender, System.EventArgs e)
        {
            viewTagsMenuItem.Checked = geotagLayer.Visible = !viewTagsMenuItem.Checked;
            api.Settings.GeoTagCheckingEnabled = viewTagsMenuItem.Checked;
            api.Settings.Save();
        }
        
        /// <summary>
        /// Style index 0 is the Road entry. updateMapStyleMenuItem applies it to the map and to the
        /// check marks.
        /// </summary>
        private void roadMenuItem_Click(object sender, System.EventArgs e)
        {
            Settings.MapStyle = 0;
            updateMapStyleMenuItem();
        }

        private void satelliteMenuItem_Click(object sender, System.EventArgs e)
        {
            Settings.MapStyle = 1;
            updateMapStyleMenuItem();
        }

        private void hybridMenuItem_Click(object sender, System.EventArgs e)
        {
            Settings.MapStyle = 2;
            updateMapStyleMenuItem();
        }

        /// <summary>
        /// Leaves exactly one of the three items checked, matching index 0, 1 or 2, and converts
        /// the index into the map's style.
        /// </summary>
        private void updateMapStyleMenuItem()
        {
            roadMenuItem.Checked = Settings.MapStyle == 0;
            satelliteMenuItem.Checked = Settings.MapStyle == 1;
            hybridMenuItem.Checked = Settings.MapStyle == 2;
            map.MapStyle = PelnolorLib.Mapping.Map.GetMapStyleFromIndex(Settings.MapStyle);
        }

        /// <summary>
        /// Toggles the buddy layer and saves the choice as the buddy-checking setting.
        /// </summary>
        private void viewBuddiesMenuItem_Click(object sender, System.EventArgs e)
        {
            viewBuddiesMenuItem.Checked = buddyLayer.Visible = !viewBuddiesMenuItem.Checked;
            api.Settings.BuddyCheckingEnabled = viewBuddiesMenuItem.Checked;
            api.Settings.Save();

        }

        /// <summary>
        /// Syncs the check mark with the tracking setting after it has been changed elsewhere.
        /// </summary>
        public void UpdateApearVisibleButton()
        {
            sendLocationMenuItem.Checked = api.Settings.LocationTrackingEnabled;
        }

        /// <summary>
        /// Toggles location tracking, saves it, and mirrors the new state in this menu and in the
        /// dashboard's status label.
        /// </summary>
        private void sendLocationMenuItem_Click(object sender, System.EventArgs e)
        {
            api.Settings.LocationTrackingEnabled = !api.Settings.LocationTrackingEnabled;
            api.Settings.Save();
            sendLocationMenuItem.Checked = api.Settings.LocationTrackingEnabled;
            string status = api.Settings.LocationTrackingEnabled ? "Status: Enabled" : "Status: Disabled";
            dashForm.updateTrackerStatusLabel(status);
        }

        private void optionsPPCMenuItem_Click(object sender, System.EventArgs e)
        {
            dashForm.optionsPPCMenuItem_Click(this, e);
        }

        private void gpsMenuItem_Click(object sender, System.EventArgs e)
        {
            new Velmetor.SP.PortForm(api).ShowDialog();
        }

        private void accountMenuItem_Click(object sender, System.EventArgs e)
        {
            new Velmetor.SP.AccountForm(api).ShowDialog();
        }

        private void dataMenuItem_Click(object sender, System.EventArgs e)
        {
            new Velmetor.SP.DataAccessForm(api).ShowDialog();
        }

        private void powerMenuItem_Click(object sender, System.EventArgs e)
        {
            new Velmetor.SP.PowerForm(api).ShowDialog();
        }

        private void aboutMenuItem_Click(object sender, System.EventArgs e)
        {
            new Velmetor.SP.AboutForm(api).ShowDialog();
        }

        /// <summary>
        /// The dialog may change the cache location, so the live tile cache is pointed at the saved
        /// path once it closes.
        /// </summary>
        private void mapOptionsMenuItem_Click(object sender, System.EventArgs e)
        {
            new Velmetor.SP.MapOptionsForm(api, Map).ShowDialog();
            map.mapTiles.tileCache.CachePath = Settings.TileCacheLocation;
        }

        private void updateMenuItem_Click(object sender, System.EventArgs e)
        {
            // The form is stored on the dashboard before it is shown modally.
            dashForm.phoneUpdateForm = new Velmetor.SP.UpdateForm(api, dashForm);
            dashForm.phoneUpdateForm.ShowDialog();
        }

        private void scanningMenuItem_Click(object sender, System.EventArgs e)
        {
            new Velmetor.SP.ScanningOptionsFormSP(api).ShowDialog();
        }

        /// <summary>
        /// On Pocket PC, opening Options removes the scanning item from the Pocket PC options entry
        /// if that item is in it.
        /// </summary>
        private void optionsSPMenuItem_Click(object sender, System.EventArgs e)
        {
            // Scanning doesn't exist on pocketpc anymore
            if(VelmetorAPI.Platform == Platform.PPC)
            {
                if(optionsPPCMenuItem.MenuItems.Contains(scanningMenuItem))
                {
                    optionsPPCMenuItem.MenuItems.Remove(scanningMenuItem);

                }
            }
        }

        /// <summary>
        /// The Zoom In menu item and the on-screen button both use this handler. The hint appears
        /// once, the first time either is used, and then the setting is cleared.
        /// </summary>
        private void zoomInButton_Click(object sender, System.EventArgs e)
        {
            if (Settings.UsingMenuZoom == true)
            {
                MessageBox.Show("Instead of using the menu, it is quicker to zoom in by pressing the center joystick button", "How to Zoom",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Asterisk,
                    MessageBoxDefaultButton.Button1);
                Settings.UsingMenuZoom = false;
            }

            map.ZoomIn();
        }

        private void zoomOutButton_Click(object sender, System.EventArgs e)
        {
            map.ZoomOut();
        }

        private void viewDirectionsMenuItem_Click(object sender, System.EventArgs e)
        {
            // Flips the current check state, which shows or hides the route layer.
            routeEnabled(!viewDirectionsMenuItem.Checked);
        }

        private void listDirectionsMenuItem_Click(object sender, System.EventArgs e)
        {
            // Opens the step list with the current step marked. A picked index of zero or more
            // selects that route point through Selected.
            RouteDisplayForm display = new RouteDisplayForm(route);
            display.SetSelected(directionLayer.SelectedIndex);
            display.ShowDialog();

            if(display.SelectedRouteItem >= 0)
            {
                GeoPoint p = (GeoPoint)directionLayer.shapeList[display.SelectedRouteItem];
                Selected(new MapSearchResult(directionLayer, p));
            }

        }

        private void directionsSearchMenuItem_Click(object sender, System.EventArgs e)
        {
            DirectionsSearchForm form = new DirectionsSearchForm(api);
            // The form closes either cancelled or with its route, whatever ShowDialog returns.
            form.ShowDialog();
            
            if(form.Cancelled)
            {
                return;
            }

            // Kept so the step list can show it later.
            route = form.Route;
            directionLayer.SetRoute(route);

            routeEnabled(true);

            // The first and last route points set the viewport, from start to destination.
            GeoPoint start = (GeoPoint)directionLayer.shapeList[0];
            GeoPoint dest = (GeoPoint)directionLayer.shapeList[directionLayer.shapeList.Count - 1];

            map.SetViewport(start.Latitude, start.Longitude, dest.Latitude, dest.Longitude);

            map.Invalidate();

        }

        /// <summary>
        /// Enables both directions items on every call, so after the first route they stay enabled.
        /// The check mark and the layer's visibility follow the flag.
        /// </summary>
        private void routeEnabled(bool enabled)
        {
            viewDirectionsMenuItem.Enabled = true;
            listDirectionsMenuItem.Enabled = true;
            viewDirectionsMenuItem.Checked = enabled;
            directionLayer.Visible = enabled;
        }

        /// <summary>
        /// Adds or removes the Debug submenu each time the menu opens, so it appears only while
        /// Settings.Debug is on.
        /// </summary>
        private void mainMenuItem_Popup(object sender, System.EventArgs e)
        {
            if(!Settings.Debug && mainMenuItem.MenuItems.Contains(debugMenuItem))
            {
                mainMenuItem.MenuItems.Remove(debugMenuItem);
            }

            if(Settings.Debug && !mainMenuItem.MenuItems.Contains(debugMenuItem))
            {
                mainMenuItem.MenuItems.Add(debugMenuItem);
            }
        }

        private void debugAlwaysOnMenuItem_Click(object sender, System.EventArgs e)
        {
            // Toggles the setting and keeps the check mark equal to it.
            Settings.AlwaysDebug = debugAlwaysOnMenuItem.Checked = !Settings.AlwaysDebug;
        }

        private void cancelDebugMenuItem_Click(object sender, System.EventArgs e)
        {
            // The Debug submenu disappears the next time the main menu opens.
            Settings.Debug = false;
        }

        private void debugMenuItem_Popup(object sender, System.EventArgs e)
        {
            // Refreshes the check mark from the setting before the submenu is shown.
            debugAlwaysOnMenuItem.Checked = Settings.AlwaysDebug;
        }

        private void debugMarkLocationMenuItem_Click(object sender, System.EventArgs e)
        {
            // if we opt to mark our location we will first get the user to position it and then
            // click the mark button

            if(debugMarkLocationMenuItem.Text == "Mark Location")
            {
                // The item's text also records the state: the first click shows the crosshair and
                // asks the user to position the map, and the second click sends the report.
                debugMarkLocationMenuItem.Text = "Send Centred Location";
                map.CrosshairOn = true;
                map.Invalidate();

                MessageBox.Show(
                    "Please use the crosshair to centre the map at your current location and then select \"Send Centred Location\" from the Debug menu.", 
                    "Debug Mark Location",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.None,
                    MessageBoxDefaultButton.Button1);
            }
            else
            {
                debugMarkLocationMenuItem.Text = "Mark Location";
                map.CrosshairOn = false;
                map.Invalidate();

                // The map centre, placed under the crosshair by the user, is sent as the location
                // together with the merged scan results.
                GeoPoint mapPoint = map.CenterGeoPoint;

                Hashtable cellTowers=this.api.CellTowersFromScan;
                Hashtable accessPoints=this.api.AccessPointsFromScan;
                Hashtable mergedResults = PelnolorLib.Helpers.Tools.MergeNew(cellTowers,accessPoints);

                debugReporter.SetDebugInfo(mergedResults, new Location(mapPoint.Longitude, mapPoint.Latitude, 5));
                // The result comes back through the Completed, Cancelled or Failed handlers
                // attached in the constructor.
                debugReporter.Start();
            }
        }

        private void debugReporter_Failed(object sender, ThreadExceptionEventArgs e)
        {
            MessageBox.Show(
                "Unable to contact server to report debug information. Please check Internet connection.",
                "Error Sending Debug Info",
                MessageBoxButtons.OK, 
                MessageBoxIcon.Asterisk, 
                MessageBoxDefaultButton.Button1);
        }

        private void debugReporter_Cancelled(object sender, EventArgs e)
        {
            MessageBox.Show("Location debug report cancelled");
        }

        private void debugReporter_Completed(object sender, EventArgs e)
        {
            MessageBox.Show(
                "Location debug information sent to Velmetor server. Thank you.",
                "Debug Info Sent", 
                MessageBoxButtons.OK, 
                MessageBoxIcon.None, 
                MessageBoxDefaultButton.Button1);
        }

        private void bluetoothGPSMenuItem_Click(object sender, System.EventArgs e)
        {
            // The API is stopped while the dashboard reconfigures the GPS, and started again
            // afterwards.
            api.Stop();
            this.dashForm.velmetorAPI_ConfigureGPS();
            api.Start();
        }

        private void invokeToggleBluetoothGPSButton(params object[] obj)
        {
            // obj[0] is the available flag. When it is false, the item is created under menuItem1
            // if it is missing, then enabled with its text reset. When it is true, the item is
            // disabled and taken out of menuItem1 if it is there.
            bool unavailable = !(bool)obj[0];
            if (unavailable)
            {
                if (this.bluetoothGPSMenuItem == null)
                {
                    this.bluetoothGPSMenuItem = new MenuItem();
                    this.menuItem1.MenuItems.Add(this.bluetoothGPSMenuItem);
                }
                this.bluetoothGPSMenuItem.Enabled = true;
                this.bluetoothGPSMenuItem.Text = "Bluetooth GPS";
                return;
            }

            this.bluetoothGPSMenuItem.Enabled = false;
            if (this.bluetoothGPSMenuItem.Parent == this.menuItem1)  // .NET ignores removing a non-child; Mono throws
                this.menuItem1.MenuItems.Remove(this.bluetoothGPSMenuItem);
        }

        /// <summary>
        /// Does the same as key 0, and also hides the button, since the map is locked again.
        /// </summary>
        private void lockOnButton_Click(object sender, EventArgs e)
        {
            lockOnButton.Visible = false;

            locked = true;

            if (myArrow != null) 
            {
                map.CenterGeoPoint = myArrow.GeoPoint;
                Deselected();

                if (!invokingMap)
                {
                    invokingMap = true;
                    controlInvoker.BeginInvoke(new MethodCallInvoker(this.mapInvalidate), new object[] { "" });
                }                

            }
        }


    }
}
