/*
 * Reads and writes application preferences as values under one registry key, and keeps a shortcut
 * file in the Startup folder. Booleans are stored as ints, 1 or 0. Dates are stored through
 * ToString and read back with DateTime.Parse, while coordinates use invariant-culture strings.
 * Every property goes through the private get and set helpers, which open the key through theKey
 * and close it afterwards. Setting AutoStart also creates or deletes the startup shortcut, and
 * Debug lives only in memory.
 */
using System;
using OpenNETCF.Win32;
using System.IO;
using System.Globalization;
using System.Reflection;
using Microsoft.WindowsMobile;
using Microsoft.WindowsMobile.Telephony;

namespace Velmetor {
    /// <summary>
    /// Static accessors for preferences kept under HKLM\Software\Velmetor. Each read or write opens
    /// the key and closes it again, so there is no cached value and no open handle between calls.
    /// </summary>
    public class Settings {
        private const string appname = "Velmetor";
        /// <summary>
        /// Folder of the running assembly. The startup shortcut built below points at Velmetor.exe
        /// in this folder.
        /// </summary>
        private static string exeDir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);

        /// <summary>
        /// Does nothing when the requested state already holds: enabling leaves an existing
        /// Velmetor.lnk untouched, and disabling returns when no file is there.
        /// </summary>
        private static void enableStartShortcut(bool enable) {
            string startupDir = Environment.GetFolderPath(Environment.SpecialFolder.Startup) + @"\";

            if (enable) {
                if (File.Exists(startupDir + @"Velmetor.lnk")) return;

                StreamWriter wr = new StreamWriter(startupDir + @"Velmetor.lnk");
                String exePath = exeDir + @"\Velmetor.exe";
                // Writes the shortcut as one text line holding the quoted exe path followed by the
                // -autostart argument.
                wr.Write("100#\"" + exePath + "\" -autostart");
                wr.Close();
            } else {
                if (!File.Exists(startupDir + @"Velmetor.lnk")) return;
                File.Delete(startupDir + @"Velmetor.lnk");
            }
        }

        #region Debug
        /// <summary>
        /// Kept only in a static field, so it is false again on every start, unlike AlwaysDebug,
        /// which lives in the registry.
        /// </summary>
        public static bool Debug {
            get { return debug; }
            set { debug = value; }
        }
        private static bool debug = false;
        #endregion

        #region Registry Settings

        /// <summary>
        /// Returns null when the value is missing, which LastSync and NextVersionCheckDate test
        /// for.
        /// </summary>
        private static object get(string name) {
            RegistryKey key = theKey;
            object toRet = key.GetValue(name);
            key.Close();
            return toRet;
        }
        /// <summary>
        /// The default is only returned and never written back, so a missing value stays missing.
        /// </summary>
        private static object get(string name, object defaultValue) {
            RegistryKey key = theKey;
            object toRet = key.GetValue(name, defaultValue);
            key.Close();
            return toRet;
        }
        private static void set(string name, object val) {
            RegistryKey key = theKey;
            key.SetValue(name, val);
            key.Close();
        }
        /// <summary>
        /// CreateSubKey opens the key and creates it on first use, so reads before any write still
        /// get their defaults. Each caller must close the key it receives.
        /// </summary>
        private static RegistryKey theKey {
            get { return Registry.LocalMachine.CreateSubKey(@"Software\Velmetor"); }
        }
        #endregion

        //Sync
        public static bool AutoSync {
            get {
                // A missing value counts as 1, so auto sync stays on until it is turned off.
                return (int)get("AutoSync", 1) == 1;
            }
            set {
                set("AutoSync", value ? 1 : 0);
            }
        }
        public static DateTime LastSync {
            get {
                string sZeit = (string)get("LastSync");

                // A missing or unparsable value becomes one day before now, so it always lies in
                // the past.
                if (sZeit == null) return (DateTime.Now - new TimeSpan(1, 0, 0, 0));

                try {
                    // Parsed with the current culture, which matches value.ToString() in the
                    // setter. A string written under another culture may fail to parse and fall
                    // through to the catch.
                    return DateTime.Parse(sZeit);
                } catch (Exception) {
                    return (DateTime.Now - new TimeSpan(1, 0, 0, 0));
                }
            }
            set {
                set("LastSync", value.ToString());
            }
        }

        public static bool CheckForNewVersionAtStartup {
            get {
                return (int)get("CheckForNewVersionAtStartup", 1) == 1;
            }
            set {
                set("CheckForNewVersionAtStartup", value ? 1 : 0);
            }
        }

        public static DateTime NextVersionCheckDate {
            get {
                string sZeit = (string)get("NextVersionCheckDate");

                // The same fallback applies here, so with no stored value the next version check
                // is already due.
                if (sZeit == null) return (DateTime.Now - new TimeSpan(1, 0, 0, 0));

                try {
                    return DateTime.Parse(sZeit);
                } catch (Exception) {
                    return (DateTime.Now - new TimeSpan(1, 0, 0, 0));
                }
            }
            set {
                set("NextVersionCheckDate", value.ToString());
            }
        }

        //AutoStart
        public static bool AutoStart {
            get {
                return (int)get("AutoStart", 0) == 1;
            }
            set {
                set("AutoStart", value ? 1 : 0);
                // The registry value is written first, then the shortcut file is created or
                // removed to match.
                enableStartShortcut(value);
            }
        }

        public static bool AutoStartArg {
            get {
                // Stored under the name AutoStartVelmetor, not AutoStartArg.
                return (int)get("AutoStartVelmetor", 0) == 1;
            }
            set {
                set("AutoStartVelmetor", value ? 1 : 0);
            }
        }

        //AlwaysDebug
        public static bool AlwaysDebug {
            get {
                return (int)get("AlwaysDebug", 0) == 1;
            }
            set {
                set("AlwaysDebug", value ? 1 : 0);
            }
        }

        //LastDirectionFromSearch
        public static string LastDirectionFromSearch {
            get {
                return (string)get("LastDirectionFromSearch", "");
            }
            set {
                set("LastDirectionFromSearch", value);
            }
        }

        //LastDirectionToSearch
        public static string LastDirectionToSearch {
            get {
                return (string)get("LastDirectionToSearch", "");
            }
            set {
                set("LastDirectionToSearch", value);
            }
        }

        //UsingMenuZoom
        public static bool UsingMenuZoom {
            get {
                return (int)get("UsingMenuZoom", 1) == 1;
            }
            set {
                set("UsingMenuZoom", value ? 1 : 0);
            }
        }

        //TileCacheLocation
        public static string TileCacheLocation {
            get {
                return (string)get("TileCacheLocation", "");
            }
            set {
                // The folder is created before the path is stored. The stored path is lower-cased,
                // so "\Storage Card\Tiles" is saved as "\storage card\tiles".
                if (!Directory.Exists(value))
                    Directory.CreateDirectory(value);
                set("TileCacheLocation", value.ToLower());
            }
        }

        //TileCacheMB
        public static int TileCacheMB {
            get {
                return (int)get("TileCacheMB", 1);
            }
            set {
                set("TileCacheMB", value);
            }
        }

        //SaveTopTiles
        public static bool SaveTopTiles {
            get {
                return (int)get("SaveTopTiles", 1) == 1;
            }
            set {
                set("SaveTopTiles", value ? 1 : 0);
            }
        }

        //Zoom
        public static int Zoom {
            get {
                return (int)get("Zoom", 1);
            }
            set {
                set("Zoom", value);
            }
        }

        //Latitude
        public static double Latitude {
            get {
                // The setter writes with the invariant culture and the getter parses with it too,
                // so 47.5 is stored as "47.5" in any locale. Any parse failure gives 0.
                string text = (string)get("Latitude", ("0" + NumberFormatInfo.CurrentInfo.NumberDecimalSeparator + "0"));
                try {
                    return double.Parse(text, CultureInfo.InvariantCulture);
                } catch {
                    return 0;
                }
            }
            set {
                set("Latitude", value.ToString(CultureInfo.InvariantCulture));
            }
        }

        //Longitude
        public static double Longitude {
            get {
                // Same scheme as Latitude: invariant-culture text, and 0 when it cannot be parsed.
                string text = (string)get("Longitude", ("0" + NumberFormatInfo.CurrentInfo.NumberDecimalSeparator + "0"));
                try {
                    return double.Parse(text, CultureInfo.InvariantCulture);
                } catch {
                    return 0;
                }
            }
            set {
                set("Longitude", value.ToString(CultureInfo.InvariantCulture));
            }
        }

        //TileCacheSize
        public static int TileCacheSize {
            get {
                return (int)get("TileCacheSize", 178);
            }
            set {
                set("TileCacheSize", value);
            }
        }

        public static int MapStyle {
            get {
                return (int)get("MapStyle", 0);
            }
            set {
                set("MapStyle", value);
            }
        }

        public static bool StartOnDash {
            get {
                return (int)get("StartOnDash", 0) == 1;
            }
            set {
                set("StartOnDash", value ? 1 : 0);
            }
        }

        public static string GeoTagNotification {
            get {
                // Without a stored value this reads as "Disabled".
                return (string)get("GeoTagNotification", "Disabled");
            }
            set {
                set("GeoTagNotification", value);
            }
        }

        public static string GroupsVisible {
            get {
                return (string)get("GroupsVisible", "");
            }
            set {
                set("GroupsVisible", value);
            }
        }
    }
}
