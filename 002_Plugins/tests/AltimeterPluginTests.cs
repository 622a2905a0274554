/*
 * Drives the altimeter plug-in that VelmetorAPI loads, with its sensor file and log redirected to
 * a temp folder through environment variables. Each test gets a fresh settings file and an empty
 * log. Results are checked against a barometric formula, against the log line of the last
 * GetAltitude call, and against what the settings dialog shows when reopened.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NUnit.Framework;
using PelnolorLib;
using PelnolorLib.PluginLib;

namespace Plugins.Tests
{
    [TestFixture]
    public class AltimeterPluginTests
    {
        private string dir;
        private IPlugin plugin;

        [SetUp]
        public void SetUp()
        {
            // The stand-in sensor reads 1000 hPa; KSEA's reference pressure is 1020 hPa.
            dir = Path.Combine(Path.GetTempPath(), "altimeter-tests");
            Directory.CreateDirectory(dir);
            // Rewritten before every test, so a test that changes the reading does not affect the
            // next one.
            File.WriteAllText(Path.Combine(dir, "altimeter.txt"), "pressure 1000\nKSEA 1020\n");
            // Deleting the old log means LastCall only sees this test's calls.
            File.Delete(Path.Combine(dir, "altimeter.log"));
            Environment.SetEnvironmentVariable("STUB_DEVICE_DIR", dir);
            Environment.SetEnvironmentVariable("STUB_LOG_DIR", dir);
            // The API loads the plug-in that ships beside it when it is created.
            plugin = new VelmetorAPI(new VelmetorAPISettings(), Mode.NormalPhone).altimeterPlugin;
        }

        private static double Altitude(double p, double p0)
        {
            // Barometric height from pressure p against reference p0: 1000 against 1020 hPa gives
            // about 166.7 m.
            return 44330.77 * (1 - Math.Pow(p / p0, 0.190263));
        }

        private static Dictionary<string, object> Info(string addr, string com, string airport, bool pref)
        {
            return new Dictionary<string, object> { { "addr", addr }, { "com", com }, { "airport", airport }, { "pref", pref } };
        }

        private string LastCall()
        {
            // Throws when no GetAltitude line was logged, because Last has no match.
            return File.ReadAllLines(Path.Combine(dir, "altimeter.log")).Last(l => l.StartsWith("GetAltitude"));
        }

        // Opens the settings dialog as the dash's menu item does; once it shows, notes what its fields
        // hold (address, port, airport, pref), types the given values (null: leave) and closes it.
        private string[] Dialog(string addr, string com, string airport, bool? pref)
        {
            string[] shown = null;
            Timer timer = new Timer();
            timer.Interval = 50;
            timer.Tick += delegate
            {
                // Ticks every 50 ms until a visible form exists, and takes the newest visible one
                // as the dialog.
                Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible);
                if (form == null)
                    return;
                timer.Stop();
                // The fields are matched by control order: the first three text boxes are address,
                // port and airport.
                TextBox[] boxes = form.Controls.OfType<TextBox>().ToArray();
                CheckBox check = form.Controls.OfType<CheckBox>().Single();
                shown = boxes.Select(b => b.Text).Concat(new[] { check.Checked.ToString() }).ToArray();
                string[] typed = { addr, com, airport };
                for (int i = 0; i < 3; i++)
                    if (typed[i] != null)
                        boxes[i].Text = typed[i];
                if (pref.HasValue)
                    check.Checked = pref.Value;
                form.Close();
            };
            // The timer starts before the dialog call, and shown is read only after that call
            // returns; shown stays null if no tick found a form.
            timer.Start();
            plugin.ShowSettingsDialog();
            timer.Dispose();
            return shown;
        }

        [Test]
        public void NameInVelmetorMenu()
        {
            Assert.AreEqual("Bosch Altimeter", plugin.GetName());
        }

        [Test]
        public void SettingsDialogKeepsWhatWasTyped()
        {
            // A new plug-in's dialog shows empty fields and an unticked box, and the second
            // opening shows that the typed values were kept.
            Assert.AreEqual(new[] { "", "", "", "False" }, Dialog("1A", "3", "KSEA", true));
            Assert.AreEqual(new[] { "1A", "3", "KSEA", "True" }, Dialog(null, null, null, null));
        }

        [Test]
        public void OutputUsesStoredSettings()
        {
            Assert.Catch(() => plugin.Output());
            Dialog("1A", "3", "KSEA", true);
            Assert.AreEqual(Altitude(1000, 1020), (float)plugin.Output(), 0.01);
            StringAssert.Contains("airport=KSEA device=1A com=3 pref=True", LastCall());
        }

        [Test]
        public void OutputInfoKeepsNewValues()
        {
            // With pref false the expected reference is 1013.25 hPa instead of the airport's 1020,
            // and the log is expected to hold the address in upper case.
            Assert.AreEqual(Altitude(1000, 1013.25), (float)plugin.Output(Info("ff", "7", "KSEA", false)), 0.01);
            File.WriteAllText(Path.Combine(dir, "altimeter.txt"), "pressure 990\nKSEA 1020\n");
            // Changing the reading to 990 checks that Output() reads the sensor again while
            // keeping the values given to Output(info).
            Assert.AreEqual(Altitude(990, 1013.25), (float)plugin.Output(), 0.01);
            StringAssert.Contains("airport=KSEA device=FF com=7 pref=False", LastCall());
        }

        [TestCase("XYZ", "3")]
        [TestCase("1A", "256")]
        public void BadAddressOrPortThrowsAndKeepsAirportAndPref(string addr, string com)
        {
            plugin.Output(Info("1A", "3", "KSEA", true));
            // After a rejected call the dialog is expected to show the rejected address and port,
            // but the earlier airport and pref.
            Assert.Catch(() => plugin.Output(Info(addr, com, "EGLL", false)));
            Assert.AreEqual(new[] { addr, com, "KSEA", "True" }, Dialog(null, null, null, null));
        }
    }
}
