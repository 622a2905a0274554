/*
 * Runs the search, live search and directions forms against the test server's data. Results arrive
 * on the UI thread, so each test waits with Ui.Until for a title change, an enabled menu item, a
 * route or a field value, then checks list texts, saved history, the phone log and route points.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using PelnolorLib;
using PelnolorLib.Directions;
using PelnolorLib.WindowsLive;
using Velmetor.PPC;

namespace Velmetor.Tests
{
	/// <summary>Search and directions against the stand-in services (places around Glasgow's George Square).</summary>
	[TestFixture]
	public class SearchTests
	{
		const double Lat = 55.8612, Lon = -4.2502;

		[Test]
		public void SearchFormListsNearestFirstKeepsHistoryShowsOnMapCallsAndFindsNothingForAnUnknownWord()
		{
			// The map form is built from these, so searches start from this point.
			Settings.Latitude = Lat;
			Settings.Longitude = Lon;
			VelmetorAPI api = new VelmetorAPI(new VelmetorAPISettings(), Mode.NormalPhone);
			MapForm map = new MapForm(Ui.Dash(api), api);
			SearchForm form = new SearchForm(map, map);
			form.Show();
			TextBox text = (TextBox)Ui.Field(form, "searchTextBox");
			ListView list = (ListView)Ui.Field(form, "resultsListBox");

			text.Text = "zeppelin";
			((MenuItem)Ui.Field(form, "searchMenuItem")).PerformClick();
			// The title returns to "Velmetor" once the search has ended.
			Ui.Until(() => form.Text == "Velmetor");
			Assert.AreEqual("No results", list.Items[0].Text);

			text.Text = "coffee";
			((MenuItem)Ui.Field(form, "searchMenuItem")).PerformClick();
			Ui.Until(() => form.Text == "Velmetor");
			// The newest search is the first line of the history file.
			Assert.AreEqual("coffee", File.ReadAllLines(Path.Combine(DashForm.startDir, "hist.hst"))[0]);
			Assert.AreEqual(5, list.Items.Count);
			// An item reads distance in metres, then title, then phone. The loop below checks that
			// Location.Radius, which holds that distance, rises from item to item.
			Assert.AreEqual("240.30M , Buchanan Street Cafe - 0141 496 0105", list.Items[0].Text);
			for (int i = 1; i < list.Items.Count; i++)
				Assert.Less(((SearchListViewItem)list.Items[i - 1]).Result.Location.Radius, ((SearchListViewItem)list.Items[i]).Result.Location.Radius);

			((MenuItem)Ui.Field(form, "callMenuItem")).PerformClick();
			// The number dialled is the last line of the phone log.
			StringAssert.EndsWith("0141 496 0105\n", File.ReadAllText(Path.Combine(ServerFixture.LogDir, "phone.log")));
			((MenuItem)Ui.Field(form, "mapMenuItem")).PerformClick();
			Assert.AreEqual("Buchanan Street Cafe", ((Label)Ui.Field(map, "firstLabel")).Text);
			Assert.AreEqual("150 Buchanan St, G1 2JX", ((Label)Ui.Field(map, "thirdLabel")).Text);
		}

		[Test]
		public void ASearchStartedWhileOneRunsReplacesIt()
		{
			using (Form owner = new Form())
			{
				// The handle lets the searcher post its results back to this thread.
				owner.CreateControl();
				LiveSearcher searcher = new LiveSearcher(owner);
				int completed = 0, cancelled = 0;
				searcher.Completed += delegate { completed++; };
				searcher.Cancelled += delegate { cancelled++; };
				searcher.SetSearch("pizza", Lat, Lon, 10);
				searcher.Start();
				// Starting again while pizza runs replaces it: one Completed and no Cancelled,
				// with coffee's results.
				searcher.SetSearch("coffee", Lat, Lon, 10);
				searcher.Start();
				Ui.Until(() => completed == 1);
				// Gives any late event from the first search time to arrive before the counts are
				// checked.
				Thread.Sleep(200);
				Application.DoEvents();
				Assert.AreEqual(1, completed);
				Assert.AreEqual(0, cancelled);
				Assert.AreEqual("Buchanan Street Cafe", ((Result)searcher.Results[0]).Title);
			}
		}

		[Test]
		public void DirectionsFormStartsAtMyLocationGeocodesTheDestinationAndFindsARouteFromStartToEnd()
		{
			VelmetorAPI api = new VelmetorAPI(new VelmetorAPISettings(), Mode.NormalPhone);
			// Sets every private Location field of the API, so it has a fix without a GPS.
			foreach (FieldInfo f in typeof(VelmetorAPI).GetFields(BindingFlags.NonPublic | BindingFlags.Instance))
				if (f.FieldType == typeof(Location))
					f.SetValue(api, new Location(Lon, Lat, 20));	// a fix at George Square
			DirectionsSearchForm form = new DirectionsSearchForm(api);
			form.Show();
			Assert.AreEqual("Current Location", ((ComboBox)Ui.Field(form, "fromComboBox")).Text);
			((TextBox)Ui.Field(form, "toTextBox")).Text = "zeppelin hangar";
			ComboBox to = (ComboBox)Ui.Field(form, "toComboBox");
			MenuItem search = (MenuItem)Ui.Field(form, "searchMenuItem");
			// An unknown place leaves To empty, and search stays disabled.
			Ui.Until(() => to.Items.Count == 0);
			Assert.IsFalse(search.Enabled);

			((TextBox)Ui.Field(form, "toTextBox")).Text = "Botanic Gardens";
			Ui.Until(() => search.Enabled);
			search.PerformClick();
			Ui.Until(() => form.Route != null);

			// The route runs from the fix to the geocoded destination, whose coordinates are in
			// the server's data.
			Direction first = (Direction)form.Route.Directions[0], last = (Direction)form.Route.Directions[form.Route.Directions.Count - 1];
			Assert.AreEqual(Lat, first.Location.Latitude, 1e-6);
			Assert.AreEqual(Lon, first.Location.Longitude, 1e-6);
			Assert.AreEqual(55.8788, last.Location.Latitude, 1e-6);
			Assert.AreEqual(-4.2895, last.Location.Longitude, 1e-6);
			double sum = 0;
			foreach (Direction d in form.Route.Directions)
				sum += d.Distance;
			// The total is the sum of the step distances, with up to two decimals, followed by "
			// mile".
			Assert.AreEqual(sum.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture) + " mile", form.Route.TotalDistance);
			Assert.AreEqual("Botanic Gardens", Settings.LastDirectionToSearch);

			// From edited while To is looked up: To is looked up again.
			form = new DirectionsSearchForm(api);
			form.Show();
			// Waits until To is being looked up, then edits From, so the lookup of To must run
			// again before search is enabled.
			Ui.Until(() => (bool)Ui.Field(form, "toSearching"));
			((TextBox)Ui.Field(form, "fromTextBox")).Text = "Botanic Gardens";
			search = (MenuItem)Ui.Field(form, "searchMenuItem");
			Ui.Until(() => search.Enabled);
			form.Dispose();

			// Opened without a location, "current" is looked up as a place.
			form = new DirectionsSearchForm(new VelmetorAPI(new VelmetorAPISettings(), Mode.NormalPhone));
			form.Show();
			((TextBox)Ui.Field(form, "fromTextBox")).Text = "current";
			Ui.Until(() => "current" == (string)Ui.Field(form, "lastFromSearchText"));
			form.Dispose();
		}
	}
}
