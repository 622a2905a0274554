/*
 * Drives the map form through reflection, with no dash running. Each test builds a form from the
 * static Settings with its own cache folder, acts through mouse handlers, menu items and private
 * methods, then checks the map's viewport, markers and tile cache. Tile fetches are counted from
 * the server's tiles.log, which the whole run shares, so tests count only the lines added after
 * their own start. The tests restore MapStyle and SaveTopTiles where they change them, so later
 * tests start from road tiles.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using NUnit.Framework;
using PelnolorLib;
using PelnolorLib.BusinessObjects;
using PelnolorLib.Mapping;

namespace Velmetor.Tests
{
	/// <summary>The map form with its map, layers and tiles from the stand-in tile service.</summary>
	[TestFixture]
	public class MapTests
	{
		/// <summary>
		/// Every map form starts centred here, and the buddy and tap positions below are offsets
		/// from it.
		/// </summary>
		const double Lat = 55.8612, Lon = -4.2502;
		/// <summary>
		/// Set by each NewMapForm call; tests read private fields such as requestRect from it.
		/// </summary>
		VelmetorAPI api;

		/// <summary>
		/// Returns one line per tile request the server has logged. A missing log gives an empty
		/// array, so a first count is 0 rather than an error.
		/// </summary>
		static string[] Tiles()
		{
			string log = Path.Combine(ServerFixture.LogDir, "tiles.log");
			return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
		}

		/// <summary>Paints the map as a repaint would and tells whether tiles cover it (corners and centre).</summary>
		static bool Covered(Map map)
		{
			// Renders into a bitmap the size of the map. A sampled pixel still in BackColor means
			// no tile was drawn there; the corner samples sit one pixel inside the edge.
			using (Bitmap b = new Bitmap(map.Width, map.Height))
			{
				using (Graphics g = Graphics.FromImage(b))
					Ui.Call(map, "OnPaint", new PaintEventArgs(g, map.ClientRectangle));
				return new[] { b.GetPixel(1, 1), b.GetPixel(map.Width - 2, map.Height - 2), b.GetPixel(map.Width / 2, map.Height / 2) }
					.All(c => c.ToArgb() != map.BackColor.ToArgb());
			}
		}

		/// <summary>The map form as the dash builds it (the dash itself is not started), at the given settings.</summary>
		MapForm NewMapForm(string cache, int zoom)
		{
			// Each test passes its own folder, so tiles cached by one test cannot satisfy another
			// test's fetches.
			Settings.TileCacheLocation = Path.Combine(ServerFixture.TempDir, cache);
			Settings.Zoom = zoom;
			Settings.Latitude = Lat;
			Settings.Longitude = Lon;
			// The settings are written before the API and form are built, so the new form starts
			// from them.
			Settings.UsingMenuZoom = false;
			api = new VelmetorAPI(new VelmetorAPISettings(), Mode.NormalPhone);
			return new MapForm(Ui.Dash(api), api);
		}

		static void Drag(Map map, int dx, int dy)
		{
			// A single move between down and up: the map moves by dx, dy pixels, not a tap.
			Ui.Call(map, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0));
			Ui.Call(map, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, 100 + dx, 100 + dy, 0));
			Ui.Call(map, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, 100 + dx, 100 + dy, 0));
		}

		static void Tap(Map map, double lon, double lat)
		{
			// Scans every pixel column for the one whose longitude is nearest lon; the next line
			// does the same for rows. Down and up at the same point with no move make a tap.
			int x = Enumerable.Range(0, map.Width).OrderBy(i => Math.Abs(map.XToLongitude(i) - lon)).First();
			int y = Enumerable.Range(0, map.Height).OrderBy(i => Math.Abs(map.YToLatitude(i) - lat)).First();
			Ui.Call(map, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
			Ui.Call(map, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
		}

		[Test]
		public void TilesAreFetchedOnceThenDrawnFromTheCacheOnDisk()
		{
			Settings.MapStyle = 0;
			// Counted before the form exists, so every tile this form asks for falls after it.
			int before = Tiles().Length;
			MapForm form = NewMapForm("cache1", 14);
			Ui.Until(() => Covered(form.Map));
			string[] fetched = Tiles().Skip(before).ToArray();
			// The assertion expects each logged line to begin with "r 14 ": road style at zoom 14.
			Assert.IsTrue(fetched.Length > 0 && fetched.All(t => t.StartsWith("r 14 ")));
			Assert.AreEqual(fetched.Length, fetched.Distinct().Count(), "a tile fetched twice");
			// Each distinct tile fetched leaves one file in the cache folder.
			Assert.AreEqual(fetched.Length, Directory.GetFiles(Settings.TileCacheLocation).Length);

			// A second form on the same folder is covered without waiting, so its tiles came from
			// the disk.
			Assert.IsTrue(Covered(NewMapForm("cache1", 14).Map), "a new map draws from the disk at once");
			Assert.AreEqual(before + fetched.Length, Tiles().Length, "the service was asked again");
		}

		[Test]
		public void ZoomAndDragChangeTheViewportMapMovedReportsAndClosingKeepsIt()
		{
			MapForm form = NewMapForm("cache2", 14);
			// The same array is read again after each action, so the assertions rely on the API
			// updating it in place. Indexes 1 and 3 hold the west and east longitudes, and index 0
			// the top latitude.
			double[] rect = (double[])Ui.Field(api, "requestRect");
			double width = rect[3] - rect[1];
			Assert.That(Lon, Is.InRange(rect[1], rect[3]));

			((MenuItem)Ui.Field(form, "zoomOutMenuItem")).PerformClick();
			Assert.AreEqual(13, form.Map.ZoomLevel);
			// With width w at zoom 14, zooming out to 13 gives 2w, and two zoom-ins to 15 give
			// w/2.
			Assert.AreEqual(2 * width, rect[3] - rect[1], 1e-9);
			Ui.Call(Ui.Field(form, "zoomInButton"), "OnClick", EventArgs.Empty);
			Ui.Call(Ui.Field(form, "zoomInButton"), "OnClick", EventArgs.Empty);
			Assert.AreEqual(width / 2, rect[3] - rect[1], 1e-9);

			double left = rect[1], top = rect[0];
			Drag(form.Map, 40, -20);	// the map follows the pen: the view goes west and south
			// A drag of 40 pixels moves the west edge by 40 times the degrees per pixel at zoom
			// 15, which is (width/2) divided by Map.Width.
			Assert.AreEqual(left - 40 * (width / 2) / form.Map.Width, rect[1], 1e-6);
			Assert.Less(rect[0], top);

			// Closing writes the zoom and centre back to Settings, where the next form reads them.
			Ui.Call(form, "MapForm_Closing", form, new CancelEventArgs());
			Assert.AreEqual(15, Settings.Zoom);
			Assert.AreEqual(form.Map.CenterGeoPoint.Longitude, Settings.Longitude, 1e-9);
		}

		[Test]
		public void SatelliteMenuAsksForTheSatelliteTilesOfTheSamePlaces()
		{
			Settings.MapStyle = 0;
			MapForm form = NewMapForm("cache3", 12);
			// Counted after the form is built, so the road tiles it fetches as it first covers the
			// map are in road.
			int before = Tiles().Length;
			Ui.Until(() => Covered(form.Map));
			string[] road = Tiles().Skip(before).ToArray();

			((MenuItem)Ui.Field(form, "satelliteMenuItem")).PerformClick();
			Assert.AreEqual(1, Settings.MapStyle);
			Assert.AreEqual(MapStyle.Satellite, form.Map.MapStyle);
			Ui.Until(() => Covered(form.Map));
			string[] satellite = Tiles().Skip(before + road.Length).ToArray();
			// The satellite requests name the same tiles as the road ones, with the first letter
			// changed: "r 12 …" becomes "a 12 …".
			CollectionAssert.AreEquivalent(road.Select(t => "a" + t.Substring(1)), satellite);
			Assert.AreEqual(MapStyle.Satellite, NewMapForm("cache3", 12).Map.MapStyle, "the style is kept");
			// Back to road, so later tests that count road tiles are not affected.
			Settings.MapStyle = 0;
		}

		[Test]
		public void BuddyMarkerIsHitAtItsPointAndTheOthersFoundInTheirDirections()
		{
			MapForm form = NewMapForm("cache4", 15);
			// anna is 0.002 degrees west of the start. east lies east of anna and a little north.
			// north lies well north of anna and a little west, so it falls in anna's north
			// direction.
			UserInfo[] buddies = {
				new UserInfo { UserName = "anna", Location = new Location(Lon - 0.002, Lat, 5) },
				new UserInfo { UserName = "east", Location = new Location(Lon - 0.0005, Lat + 0.0002, 5) },
				new UserInfo { UserName = "north", Location = new Location(Lon - 0.0025, Lat + 0.001, 5) } };
			// The array is wrapped in object[], because a UserInfo[] passed alone would be taken
			// as Call's params array, giving three arguments.
			Ui.Call(form, "ShowBuddyResults", new object[] { buddies });

			Tap(form.Map, Lon + 0.002, Lat - 0.001);	// nothing there
			Assert.IsFalse(((Panel)Ui.Field(form, "infoPanel")).Visible);
			Tap(form.Map, Lon - 0.002, Lat);
			Assert.AreEqual("anna", ((Label)Ui.Field(form, "firstLabel")).Text);
			// A tap on a marker shows its buddy in the info panel and centres the map on it.
			Assert.AreEqual(Lon - 0.002, form.Map.CenterGeoPoint.Longitude, 1e-6, "centred on the marker");

			Point p = form.Map.CenterPoint;
			Func<CompassDirection, MapSearchResult> search = d =>
				form.Map.Search(form.GetMapSearchPoly(d, p.X, p.Y), form.Map.CenterGeoPoint, null, d);
			// The IDs found, 1 and 2, are the indices of east and north in buddies. No buddy lies
			// west of anna, so that search returns null.
			Assert.AreEqual(1, search(CompassDirection.East).GeoPoint.getID());
			Assert.AreEqual(2, search(CompassDirection.North).GeoPoint.getID());
			Assert.IsNull(search(CompassDirection.West));

			// Each of two buddies shown moves on its own: each marker keeps its own buddy.
			Ui.Call(form, "ShowBuddyResults", new object[] { new[] { buddies[0] } });
			Ui.Call(form, "ShowBuddyResults", new object[] { new[] { buddies[1] } });
			Tap(form.Map, Lon - 0.002, Lat);
			Assert.AreEqual("anna", ((Label)Ui.Field(form, "firstLabel")).Text);
			Tap(form.Map, Lon - 0.0005, Lat + 0.0002);
			Assert.AreEqual("east", ((Label)Ui.Field(form, "firstLabel")).Text);
		}

		[Test]
		public void LockOnReturnsToTheArrowAtItsLastFix()
		{
			MapForm form = NewMapForm("cache5", 10);
			// The first fix raises zoom 10 to 16 and centres on it.
			Ui.Call(form, "VelmetorAPI_LocationUpdated", new Location(Lon, Lat, 5));
			Assert.AreEqual(16, form.Map.ZoomLevel, "the first fix zooms in");
			Assert.AreEqual(Lat, form.Map.CenterGeoPoint.Latitude, 1e-9);

			// Dragging unlocks the map, so later fixes move only the arrow.
			Drag(form.Map, 60, 0);
			Assert.IsFalse((bool)Ui.Field(form, "locked"));
			Ui.Call(form, "VelmetorAPI_LocationUpdated", new Location(Lon + 0.001, Lat + 0.001, 5));
			Arrow arrow = (Arrow)Ui.Field(form, "myArrow");
			Assert.AreEqual(Lon + 0.001, arrow.GeoPoint.Longitude);
			Assert.AreNotEqual(Lat + 0.001, form.Map.CenterGeoPoint.Latitude, "unlocked: the map stays");

			// Locking again centres the map on the arrow's last fix, not on the first one.
			Ui.Call(Ui.Field(form, "lockOnButton"), "OnClick", EventArgs.Empty);
			Assert.IsTrue((bool)Ui.Field(form, "locked"));
			Assert.AreEqual(Lon + 0.001, form.Map.CenterGeoPoint.Longitude, 1e-9);
			Assert.AreEqual(Lat + 0.001, form.Map.CenterGeoPoint.Latitude, 1e-9);
		}

		[Test]
		public void MapOptionsKeepTheCacheSizeAndTopTilesAndPassThemToTheMap()
		{
			MapForm form = NewMapForm("cache6", 10);
			Velmetor.SP.MapOptionsForm options = new Velmetor.SP.MapOptionsForm(api, form.Map);
			Ui.Call(options, "MapOptionsForm_Load", options, EventArgs.Empty);
			((ComboBox)Ui.Field(options, "tileCacheComboBox")).SelectedItem = 5;
			((CheckBox)Ui.Field(options, "saveTopTilesCheckBox")).Checked = false;
			Ui.Call(options, "MapOptionsForm_Closing", options, new CancelEventArgs());
			Assert.AreEqual(5, Settings.TileCacheMB);
			Assert.IsFalse(Settings.SaveTopTiles);
			// The assertion expects 500 files for 5 MB, so 100 files per megabyte.
			Assert.AreEqual(500, form.Map.mapTiles.tileCache.MaxCachedFiles);
			Assert.IsFalse(form.Map.mapTiles.tileCache.SaveTopTiles);
			// Restored for the tests that run after this one.
			Settings.SaveTopTiles = true;

			// A stored size that is not offered stays; with no stored location, the cache that the
			// load finds in main memory moves to the card chosen.
			Settings.TileCacheMB = 3;
			// The registry lives in the run's temp folder (MONO_REGISTRY_PATH), so deleting the
			// value only affects this run.
			Registry.LocalMachine.CreateSubKey(@"Software\Velmetor").DeleteValue("TileCacheLocation");
			Directory.CreateDirectory("/program files/velmetor/temp");
			// One file in the main-memory cache, to check that the copy to the card moves it.
			File.WriteAllText("/program files/velmetor/temp/t.png", "");
			Directory.CreateDirectory("/test card");
			try
			{
				options = new Velmetor.SP.MapOptionsForm(api, form.Map);
				Ui.Call(options, "MapOptionsForm_Load", options, EventArgs.Empty);
				ComboBox location = (ComboBox)Ui.Field(options, "locationComboBox");
				// With no stored location, the first entry, main memory, is selected.
				Assert.AreEqual(0, location.SelectedIndex);
				location.SelectedItem = "test card";
				Assert.AreEqual("Copy current cache files to new location?",
					Ui.Answer(() => Ui.Call(options, "MapOptionsForm_Closing", options, new CancelEventArgs()), DialogResult.Yes));
				Assert.AreEqual(3, Settings.TileCacheMB);
				Assert.AreEqual("\\test card\\program files\\velmetor\\temp", Settings.TileCacheLocation);
				Assert.IsTrue(File.Exists("/test card/program files/velmetor/temp/t.png"));
				Assert.AreEqual(Settings.TileCacheLocation, form.Map.mapTiles.tileCache.CachePath);
			}
			finally
			{
				// Removes the folders this test made under the root, whether or not the assertions
				// passed.
				Directory.Delete("/program files", true);
				Directory.Delete("/test card", true);
			}
		}
	}
}
