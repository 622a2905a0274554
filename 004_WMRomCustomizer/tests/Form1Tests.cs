/*
 * Drives Form1 through reflection against a device registry and helper programs. The tests check
 * that the form fills every control from the registry, that saving writes each setting back and
 * can soft-reset, that the HSDPA and link handlers run their programs, that provisioning XML is
 * applied or refused, and that Exit closes the form. The helper programs are found through the
 * PATH set in OneTimeSetUp and record each request in log files under Logs, which the tests read
 * with Log. Run invokes a handler by name while a timer answers the modal dialogs it opens, so
 * handlers that block on a dialog still return.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using NUnit.Framework;
using Stubs;

namespace WMRom_Customizer.Tests
{
	// Each test starts Form1 on the device registry freshly seeded with its typical values; the
	// device's \Windows is /Windows (MONO_IOMAP=all), where setHSDPA.exe is put.
	[TestFixture]
	public class Form1Tests
	{
		/// <summary>
		/// Every reflection lookup uses these flags, so private fields and handlers of Form1 can be
		/// reached.
		/// </summary>
		const BindingFlags Any = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance;
		/// <summary>
		/// Hive prefixes for Registry.GetValue paths; LM.Length is also used to strip the prefix
		/// before opening a key under LocalMachine.
		/// </summary>
		const string LM = "HKEY_LOCAL_MACHINE\\", CU = "HKEY_CURRENT_USER\\";
		/// <summary>
		/// Log folder unique to this process id; Clean deletes it.
		/// </summary>
		static readonly string Logs = Path.Combine(Path.GetTempPath(), "htcustom-tests-" + Process.GetCurrentProcess().Id);
		Form1 form;
		/// <summary>
		/// Texts of the message boxes answered during the last Run; each Run starts a new list.
		/// </summary>
		List<string> shown;

		[OneTimeSetUp]
		public void Device()
		{
			// The helper programs inherit STUB_LOG_DIR and PATH from this process, so both are set
			// before any form starts them.
			Environment.SetEnvironmentVariable("STUB_LOG_DIR", Logs);
			string bin = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../stubs/bin"));
			// The colon separator is the Unix one, which matches the /Windows paths used below.
			Environment.SetEnvironmentVariable("PATH", bin + ":" + Environment.GetEnvironmentVariable("PATH"));
			// setHSDPA.exe is copied into /Windows, overwriting any copy left by an earlier run.
			Directory.CreateDirectory("/Windows");
			File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "setHSDPA.exe"), "/Windows/setHSDPA.exe", true);
		}

		[OneTimeTearDown]
		public void Clean()
		{
			DeviceRegistry.Seed(true);
			Directory.Delete(Logs, true);
		}

		[SetUp]
		public void Start()
		{
			// Reseeding before each new Form1 means a test that saved cannot change the values the
			// next test starts from.
			DeviceRegistry.Seed(true);
			form = new Form1();
			form.Show();
		}

		[TearDown]
		public void Stop()
		{
			form.Dispose();
		}

		object Control(string name)
		{
			return typeof(Form1).GetField(name, Any).GetValue(form);
		}

		object State(string name)
		{
			object c = Control(name);
			// A check box yields its Checked as a boxed bool and any other control its Text,
			// matching the bool-or-string values in the expected tables.
			return c is CheckBox ? (object)((CheckBox)c).Checked : ((Control)c).Text;
		}

		void Set(params object[] pairs)
		{
			// Takes name/value pairs, so it expects an even count; a bool value sets Checked and
			// anything else sets Text, found on the control's own type.
			for (int i = 0; i < pairs.Length; i += 2)
				Control((string)pairs[i]).GetType().GetProperty(pairs[i + 1] is bool ? "Checked" : "Text").SetValue(Control((string)pairs[i]), pairs[i + 1]);
		}

		static IEnumerable<Control> All(Control c)
		{
			// Walks the control tree depth first, each control before its children, so controls
			// nested inside dialogs are found.
			return c.Controls.Cast<Control>().SelectMany(k => new[] { k }.Concat(All(k)));
		}

		// Runs a handler while answering the modal dialogs it opens: message boxes get the reply (their
		// text is kept in shown), the Load XML file dialog gets the file pick.
		void Run(string handler, DialogResult reply = DialogResult.OK, string pick = null)
		{
			shown = new List<string>();
			// Forms already handled are remembered, so each dialog is answered once even though
			// the timer keeps ticking while it closes.
			var seen = new HashSet<Form>();
			// The timer runs on the UI thread's message loop, which a modal dialog keeps pumping
			// while the invoked handler is blocked inside it.
			using (var timer = new System.Windows.Forms.Timer { Interval = 50 })
			{
				timer.Tick += delegate
				{
					// OpenForms is copied first, because answering a dialog can close it and
					// change the collection during the loop.
					foreach (Form f in new ArrayList(Application.OpenForms))
					{
						if (f == form || !f.Visible || !seen.Add(f))
							continue;
						// A form with a msgbox_text field counts as a message box: its text is
						// kept and it is closed with the given reply.
						FieldInfo text = f.GetType().GetField("msgbox_text", Any);
						if (text != null)
						{
							shown.Add((string)text.GetValue(f));
							f.DialogResult = reply;
							continue;
						}
						// Any other new form is treated as the file dialog: the editable combo box
						// takes the path and Open is clicked.
						All(f).OfType<ComboBox>().First(b => b.DropDownStyle == ComboBoxStyle.DropDown).Text = pick;
						All(f).OfType<Button>().First(b => b.Text == "Open").PerformClick();
					}
				};
				timer.Start();
				// The handler gets the form as sender; once it returns, using disposes the timer.
				typeof(Form1).GetMethod(handler, Any).Invoke(form, new object[] { form, EventArgs.Empty });
			}
		}

		static string[] Log(string name, int lines)
		{
			string path = Path.Combine(Logs, name);
			// Polls every 50 ms, up to 200 times (about 10 s), until the log has at least the
			// given number of lines. With 0 it returns at once, giving the count to compare
			// against, and a log that never appears yields an empty array.
			for (int i = 0; i < 200 && lines > 0 && (!File.Exists(path) || File.ReadAllLines(path).Length < lines); i++)
				Thread.Sleep(50);
			return File.Exists(path) ? File.ReadAllLines(path) : new string[0];
		}

		[Test]
		public void LoadFillsEveryTabFromTheDevice()
		{
			// Control-name/value pairs for the seeded device; bools are for check boxes and
			// strings for the rest.
			object[] expected = {
				"GoogleCB", false, "checkBox4", false, "checkBox5", false, "checkBox6", false, "comboBox4", "Time",
				"checkBox1", false, "comboBox1", "8192", "checkBox3", false, "comboBox2", "Auto", "comboBox3", "4096",
				"checkBox7", true, "comboBox7", "Main Memory",
				"checkBox2", false, "checkBox8", false, "checkBox10", false, "checkBox9", false,
				"checkBox12", false, "checkBox15", false, "textBox4", "PocketPC", "checkBox13", true, "checkBox14", false,
				"comboBox9", "48", "checkBox11", true, "KBLayoutComboBox", "Cingular",
				"checkBox16", false, "checkBox18", false, "CBSimContacts", true };
			for (int i = 0; i < expected.Length; i += 2)
				Assert.AreEqual(expected[i + 1], State((string)expected[i]), (string)expected[i]);
			var list = (ListBox)Control("listBox1");
			// Mono's registry gives key names in lower case.
			CollectionAssert.AreEquivalent(new[] { "gprs", "internet", "mms" }, list.Items.Cast<string>().Select(n => n.ToLowerInvariant()));
			Assert.AreEqual("internet", list.SelectedItem.ToString().ToLowerInvariant());
			Assert.IsTrue(list.Enabled);
			// comboBox2 starts disabled because checkBox3 is unchecked, as the click test below
			// shows.
			Assert.IsFalse(((Control)Control("comboBox2")).Enabled);

			// A connection that holds no AlwaysOn value stops neither the list nor the tabs read after it.
			Registry.LocalMachine.OpenSubKey(DeviceRegistry.Connections.Substring(LM.Length) + "\\GPRS", true).DeleteValue("AlwaysOn");
			form.Dispose();
			// A new Form1 is shown so the changed registry is read again.
			form = new Form1();
			form.Show();
			Assert.AreEqual(3, ((ListBox)Control("listBox1")).Items.Count);
			Assert.IsTrue(((Control)Control("listBox1")).Enabled);
			// checkBox7, read on another tab, still gets its value.
			Assert.AreEqual(true, State("checkBox7"));
		}

		[Test]
		public void SaveWritesEveryTabAndYesSoftResets()
		{
			// Every control is moved off its seeded value before saving.
			Set("GoogleCB", true, "checkBox4", true, "checkBox5", true, "checkBox6", true, "comboBox4", "Battery",
				"checkBox1", true, "comboBox1", "32768", "checkBox3", true, "comboBox2", "4096", "comboBox3", "0",
				"checkBox7", false, "comboBox7", "SD Card", "KBLayoutComboBox", "German",
				"checkBox2", true, "checkBox8", true, "checkBox10", true, "checkBox9", true,
				"checkBox12", true, "checkBox15", true, "textBox4", "MyPhone", "checkBox13", false, "checkBox14", true,
				"comboBox9", "58", "checkBox16", true, "checkBox18", true, "CBSimContacts", false);
			var list = (ListBox)Control("listBox1");
			// Selecting MMS makes it the always-on connection, so below it gets AlwaysOn 1 and
			// Internet gets 0.
			list.SelectedIndex = list.FindStringExact("MMS");
			// Current length of the reset log, so only a reset caused by this save is counted.
			int resets = Log("coredll.log", 0).Length;
			Run("button1_Click_1", DialogResult.Yes);

			// Triples of full key path, value name and expected value.
			object[] expected = {
				LM + "Services\\Windows Live\\HSAppPlugins", "searchURL", "http://www.google.com/pda?hl=en&q=",
				LM + "System\\GWE", "cxVScr", 10, LM + "System\\GWE", "cxHScr", 12, LM + "Services\\Power", "ShowIcon", 0,
				LM + "Services\\WirelessMgr", "Keep", 0, LM + "Software\\Microsoft\\Shell", "TBOpt", 4,
				LM + "System\\GWE\\Menu", "AniType", 0, LM + "SYSTEM\\GDI\\GLYPHCACHE", "limit", 32768,
				LM + "System\\StorageManager\\FATFS", "EnableCache", 1, LM + "System\\StorageManager\\FATFS", "CacheSize", 4096,
				LM + "System\\StorageManager\\Filters\\fsreplxfilt", "ReplStoreCacheSize", 0,
				LM + "Software\\Microsoft\\Internet Explorer\\Navigation", "4-Way Nav", 1,
				CU + "Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", "Cookies", "\\Storage Card\\Pocket IE\\Cookies",
				LM + "Software\\OEM\\Qwerty", "Layout", 132103, LM + "SOFTWARE\\OEM\\PhoneSetting", "ShowNITZPage", 1,
				LM + "Security\\Phone\\Skin", "Enabled", 1, CU + "ControlPanel\\Sounds\\LoudestInCallVolume", "Script", "",
				LM + "Drivers\\BuiltIn\\RIL", "EnableDTMFSupport", 1, LM + "ControlPanel\\Phone", "Flags2", 16,
				LM + "Software\\Microsoft\\Inbox\\Settings", "SMSNoSentMsg", 1, CU + "Software\\Microsoft\\Bluetooth\\Settings", "LocalName", "MyPhone",
				LM + "Software\\Microsoft\\Obex", "IsEnabled", 0, LM + "Software\\Microsoft\\Bluetooth\\A2DP\\Settings", "UseJointStereo", 0,
				LM + "Software\\Microsoft\\Bluetooth\\A2DP\\Settings", "Bitpool", 58,
				DeviceRegistry.Connections + "\\MMS", "AlwaysOn", 1, DeviceRegistry.Connections + "\\Internet", "AlwaysOn", 0,
				CU + "ControlPanel\\Phone", "ShowSIM", 0, LM + "Security\\Policies\\Policies", "0000101a", 1,
				LM + "System\\StorageManager\\Profiles\\MSFlash", "MountAsROM", 1, LM + "System\\StorageManager\\AutoLoad\\EXT_FLASHDRV", "Order", 18,
				LM + "System\\StorageManager\\AutoLoad\\EXT_FLASHDRV", "DriverPath", "Drivers\\BuiltIn\\EXT_FLASHDRV",
				LM + "System\\StorageManager\\Profiles\\EXT_FLASHDRV", "Folder", "Extended_ROM", LM + "SOFTWARE\\Drivers\\MSYSEXT", "Foreground", 1898553852 };
			for (int i = 0; i < expected.Length; i += 3)
				Assert.AreEqual(expected[i + 2], Registry.GetValue((string)expected[i], (string)expected[i + 1], null), expected[i + 1].ToString());
			// Choosing the storage card for the browser also creates its Temporary Internet Files
			// folder there.
			Assert.IsTrue(Directory.Exists("/Storage Card/Pocket IE/Temporary Internet Files"));
			CollectionAssert.AreEqual(new[] { "Reset Now?" }, shown);
			// The last coredll call must be the soft-reset request, awaited as one line past the
			// earlier count.
			Assert.AreEqual("KernelIoControl IOCTL_HAL_REBOOT: soft reset", Log("coredll.log", resets + 1).Last());
		}

		[Test]
		public void SaveAnsweredNoDoesNotReset()
		{
			// With checkBox11 off and Main Memory chosen, Internet is not always on and nothing is
			// made on the storage card.
			Set("checkBox11", false, "comboBox7", "Main Memory");
			int resets = Log("coredll.log", 0).Length;
			Run("button1_Click_1", DialogResult.No);
			Assert.AreEqual(0, Registry.GetValue(DeviceRegistry.Connections + "\\Internet", "AlwaysOn", null));
			Assert.IsFalse(Directory.Exists("/Storage Card/Pocket IE"));
			// Answering No leaves the reset log unchanged.
			Assert.AreEqual(resets, Log("coredll.log", 0).Length);
		}

		// Clicked, as a person does (under Mono setting Checked raises no CheckStateChanged).
		[Test]
		public void CacheSizeAndConnectionListFollowTheirBoxes()
		{
			// Calling the protected OnClick toggles a check box the same way a real click does.
			MethodInfo click = typeof(Control).GetMethod("OnClick", Any);
			// As seeded, checkBox3 is off and checkBox11 on, so the first round enables the cache
			// size and disables the connection list, and the second reverses both.
			foreach (bool on in new[] { true, false })
			{
				click.Invoke(Control("checkBox3"), new object[] { EventArgs.Empty });
				click.Invoke(Control("checkBox11"), new object[] { EventArgs.Empty });
				Assert.AreEqual(on, ((Control)Control("comboBox2")).Enabled);
				Assert.AreEqual(!on, ((Control)Control("listBox1")).Enabled);
			}
		}

		[Test]
		public void HsdpaOnAndOffRunSetHsdpa()
		{
			// setHSDPA.exe logs one line per run; counts start from the log's current length.
			int calls = Log("hsdpa.log", 0).Length;
			Run("button2_Click");
			Assert.AreEqual("HSDPA on", Log("hsdpa.log", calls + 1).Last());
			Run("button3_Click");
			Assert.AreEqual("HSDPA off", Log("hsdpa.log", calls + 2).Last());
			// Only the off handler shows a message, and shown holds just the last Run's.
			CollectionAssert.AreEqual(new[] { "HSDPA is now off" }, shown);
		}

		[Test]
		public void LinksOpenTheBrowser()
		{
			int urls = Log("browser.log", 0).Length;
			Run("linkLabel1_Click");
			Run("linkLabel2_Click");
			// Waits for two new lines, one address for each link handler.
			string[] log = Log("browser.log", urls + 2);
			CollectionAssert.AreEquivalent(new[] { "http://www.xda-developers.com/", "http://www.melrevex.example/" }, log.Skip(urls));
		}

		/// <summary>
		/// Writes a provisioning document into the log folder, placing the given parm elements
		/// under the GWE Menu key. It also removes any copy an earlier load left in /Windows.
		/// </summary>
		string Provxml(string name, string parms)
		{
			string path = Path.Combine(Logs, name);
			File.Delete("/Windows/" + name);
			File.WriteAllText(path, "<wap-provisioningdoc><characteristic type=\"Registry\">"
				+ "<characteristic type=\"HKLM\\System\\GWE\\Menu\">" + parms + "</characteristic>"
				+ "</characteristic></wap-provisioningdoc>");
			return path;
		}

		[Test]
		public void LoadXmlAppliesTheDocumentAndResets()
		{
			string path = Provxml("menu.provxml", "<parm name=\"AniType\" value=\"0\" datatype=\"integer\"/><parm name=\"Note\" value=\"fast\"/>");
			int resets = Log("coredll.log", 0).Length;
			// The file dialog is answered with the path; loading copies the file into /Windows,
			// shows one message and resets.
			Run("menuItem1_Click", pick: path);
			CollectionAssert.AreEqual(new[] { "Configuration Complete, resetting device." }, shown);
			Assert.IsTrue(File.Exists("/Windows/menu.provxml"));
			// The same file again replaces the copy that the first load left in \Windows.
			Run("menuItem1_Click", pick: path);
			CollectionAssert.AreEqual(new[] { "Configuration Complete, resetting device." }, shown);
			Assert.AreEqual(0, Registry.GetValue(LM + "System\\GWE\\Menu", "AniType", null));
			// A parm without a datatype is stored as a string.
			Assert.AreEqual("fast", Registry.GetValue(LM + "System\\GWE\\Menu", "Note", null));
			// Two loads, two resets.
			Assert.AreEqual(resets + 2, Log("coredll.log", resets + 2).Length);
		}

		[Test]
		public void LoadXmlThatCannotBeAppliedShowsWhyAndDoesNotReset()
		{
			// The first parm is valid, but the second holds a value that is not an integer.
			string path = Provxml("bad.provxml", "<parm name=\"AniType\" value=\"0\" datatype=\"integer\"/><parm name=\"Speed\" value=\"x\" datatype=\"integer\"/>");
			int resets = Log("coredll.log", 0).Length;
			Run("menuItem1_Click", pick: path);
			StringAssert.Contains("\"x\" is not an integer", shown.Single());
			// AniType keeps its seeded 6, so a refused document writes none of its values, not
			// even the valid one before the bad one.
			Assert.AreEqual(6, Registry.GetValue(LM + "System\\GWE\\Menu", "AniType", null));
			Assert.AreEqual(resets, Log("coredll.log", 0).Length);
		}

		[Test]
		public void ExitClosesTheProgram()
		{
			// Exit disposes the form rather than just hiding it.
			Run("button4_Click");
			Assert.IsTrue(form.IsDisposed);
		}
	}
}
