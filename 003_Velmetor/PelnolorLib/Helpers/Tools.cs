using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;

namespace PelnolorLib.Helpers
{
	/// <summary>Helpers shared by the dash and the map.</summary>
	public class Tools
	{
		/// <summary>
		/// True until the first of the program's windows has been activated. That window clears it
		/// and, when started automatically, hides both windows.
		/// </summary>
		public static bool FirstAppear = true;

		/// <summary>The tile cache's folder below a storage root.</summary>
		public const string TileCacheFolder = "\\program files\\velmetor\\temp";

		/// <summary>The home-screen (Today) plug-in's registry entry.</summary>
		private const string HomePlugKey = "Software\\Microsoft\\Today\\Items\\Velmetor";

		/// <summary>Hides a top-level window of this program by its handle.</summary>
		public static void HideWindow(IntPtr hwnd)
		{
			Control c = Control.FromHandle(hwnd);
			if (c != null)
				c.Hide();
		}

		/// <summary>True if a network connection is already up (nothing is dialled).</summary>
		public static bool InternetConnectionAlreadyAvailable()
		{
			foreach (NetworkInterface ni in NetworkInterface.GetAllNetworkInterfaces())
			{
				if (ni.OperationalStatus == OperationalStatus.Up && ni.NetworkInterfaceType != NetworkInterfaceType.Loopback)
					return true;
			}
			return false;
		}

		/// <summary>Gives all the controls of a form the Smartphone font (in their own style).</summary>
		public static void SetFontsSP(Control form)
		{
			foreach (Control c in form.Controls)
			{
				c.Font = new Font(FontFamily.GenericSansSerif, 8F, c.Font.Style);
				SetFontsSP(c);
			}
		}

		/// <summary>A new table with the entries of both (b's win where a key is in both).</summary>
		public static Hashtable MergeNew(Hashtable a, Hashtable b)
		{
			Hashtable merged = new Hashtable();
			foreach (Hashtable h in new Hashtable[] { a, b })
			{
				if (h != null)
					foreach (DictionaryEntry e in h)
						merged[e.Key] = e.Value;
			}
			return merged;
		}

		/// <summary>The tile cache sizes, in MB, the user may choose.</summary>
		public static int[] GetAllowedTileSizes()
		{
			return new int[] { 1, 2, 5, 10, 20, 50 };
		}

		/// <summary>
		/// Storage cards are the folders in the root marked temporary (or, where the file system
		/// has no such mark, named as cards, e.g. "Storage Card").
		/// </summary>
		private static DirectoryInfo[] StorageCards()
		{
			ArrayList cards = new ArrayList();
			foreach (DirectoryInfo d in new DirectoryInfo(Path.DirectorySeparatorChar.ToString()).GetDirectories())
			{
				if ((d.Attributes & FileAttributes.Temporary) != 0 || d.Name.ToLower().IndexOf("card") >= 0)
					cards.Add(d);
			}
			return (DirectoryInfo[])cards.ToArray(typeof(DirectoryInfo));
		}

		public static string[] GetStorageCardNames()
		{
			DirectoryInfo[] cards = StorageCards();
			string[] names = new string[cards.Length];
			for (int i = 0; i < cards.Length; i++)
				names[i] = cards[i].Name;
			return names;
		}

		/// <summary>The cards' root folders ("\Storage Card"), in the order of GetStorageCardNames.</summary>
		public static string[] GetStorageCardDirectories()
		{
			DirectoryInfo[] cards = StorageCards();
			string[] dirs = new string[cards.Length];
			for (int i = 0; i < cards.Length; i++)
				dirs[i] = "\\" + cards[i].Name;
			return dirs;
		}

		/// <summary>An existing tile cache in main memory or on a card (lower case), or null.</summary>
		public static string LocateTileCache()
		{
			if (Directory.Exists(TileCacheFolder))
				return TileCacheFolder;
			foreach (string d in GetStorageCardDirectories())
			{
				string path = d.ToLower() + TileCacheFolder;
				if (Directory.Exists(path))
					return path;
			}
			return null;
		}

		/// <summary>Switches the cache folder; with copyFiles the cached tiles move along.</summary>
		public static void MoveTileCache(string oldPath, string newPath, bool copyFiles)
		{
			Directory.CreateDirectory(newPath);
			if (!copyFiles || oldPath == null || oldPath == "" || !Directory.Exists(oldPath))
				return;
			foreach (string f in Directory.GetFiles(oldPath))
			{
				string target = Path.Combine(newPath, Path.GetFileName(f));
				File.Copy(f, target, true);
				File.Delete(f);
			}
		}

		/// <summary>Registers the home-screen plug-in (enabled).</summary>
		public static void SetupHomePlug()
		{
			string dir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(HomePlugKey))
			{
				key.SetValue("DLL", Path.Combine(dir, "VelmetorToday.dll"));
				key.SetValue("Type", 4);
				key.SetValue("Enabled", 1);
				key.SetValue("Options", 0);
			}
		}

		/// <summary>Removes the home-screen plug-in.</summary>
		public static void RemoveHomePlug()
		{
			Registry.LocalMachine.DeleteSubKeyTree(HomePlugKey, false);
		}

		/// <summary>Switches the home-screen plug-in on or off, registering it if needed.</summary>
		public static void EnableHomePlug(bool enable)
		{
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(HomePlugKey, true))
			{
				if (key != null)
				{
					key.SetValue("Enabled", enable ? 1 : 0);
					return;
				}
			}
			if (enable)
				SetupHomePlug();
		}
	}
}
