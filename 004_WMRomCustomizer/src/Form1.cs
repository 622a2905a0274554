/*
 * Reads a set of Windows Mobile registry values into the form's controls when it loads, and writes
 * them back when Save is pressed. Form1_Load calls seven read methods, one per tab, and the Save
 * handler calls the seven matching write methods. Each read and write pair shares its registry
 * paths, value names and the mapping between a stored value and a control state, so a change on
 * one side needs the same change on the other. Reads leave a control untouched when its key or
 * value is missing, while many writes open their key and set values without checking it first.
 * After saving, the user may reset the device; a menu item instead applies a chosen provisioning
 * XML file through the configuration manager and then resets.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Diagnostics;
using System.Xml;
using System.IO;
using System.Text.RegularExpressions; // For Regex
using System.Xml.Serialization; // For XmlSerializer
using Microsoft.WindowsMobile.Configuration;


namespace WMRom_Customizer
{
	public partial class Form1 : Form
	{
		public Form1()
		{
			InitializeComponent();
		}
		/// <summary>
		/// Fills every tab from the registry before the form is shown. Each read method sets its
		/// own controls only, so the order of these calls does not change the result.
		/// </summary>
		private void Form1_Load(object sender, EventArgs e)
		{
			readUITAB();
			readPerformanceTAB();
			readKeyboardTAB();
			readPhoneTAB();
			readCommsTAB();
			readMiscTAB();
			readPIETAB();
		}
		/// <summary>
		/// Restores the Pocket IE tab: the D-pad navigation flag from the local-machine hive and
		/// the temporary-files location from the current-user shell folders.
		/// </summary>
		private void readPIETAB()
		{
			RegistryKey rk1 = Registry.LocalMachine;
			// The key is opened once to test that it exists and again for use, a pattern every
			// reader here follows; a missing key leaves the control at its designer default.
			if((rk1.OpenSubKey("Software\\Microsoft\\Internet Explorer\\Navigation",true))!=null)
			{
				RegistryKey sk1 = rk1.OpenSubKey("Software\\Microsoft\\Internet Explorer\\Navigation",true);
				string value = "";
				// GetValue returns the stored object, and ToString turns a DWORD into its decimal
				// text, so a stored 0 compares equal to "0".
				if (sk1.GetValue("4-Way Nav")!=null)
				{
					value = sk1.GetValue("4-Way Nav").ToString();
					// The box is checked when 4-Way Nav is 0, the inverse of the stored flag;
					// writePIETAB writes 0 for checked and 1 for unchecked.
					if (value=="0")
					{
							checkBox7.Checked = true;
					}
					else
					{
							checkBox7.Checked = false;
					}
				}
			}
			RegistryKey rk2 = Registry.CurrentUser;
			if((rk2.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders",true))!=null)
			{
				RegistryKey sk1 = rk2.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders",true);
				string value = "";
				if (sk1.GetValue("Cache")!=null)
				{
					value = sk1.GetValue("Cache").ToString();
					// Only the two exact Cache paths that writePIETAB writes are recognised. Any
					// other path leaves comboBox7 blank, and a later save then takes the
					// main-memory branch because the text is not "SD Card".
					if (value== "\\Windows\\Profiles\\guest\\Temporary Internet Files")
					{
						comboBox7.Text= "Main Memory";
						return;
					}
					if (value== @"\Storage Card\Pocket IE\Temporary Internet Files")
					{
						comboBox7.Text= "SD Card";
					}
				}
			}
		}
		/// <summary>
		/// Restores the Misc tab from the security policy, the extended flash profile and the
		/// current-user phone settings.
		/// </summary>
		private void readMiscTAB()
		{
			RegistryKey rk1 = Registry.LocalMachine;
			if((rk1.OpenSubKey("Security\\Policies\\Policies",true))!=null)
			{
				RegistryKey sk1 = rk1.OpenSubKey("Security\\Policies\\Policies",true);
				string value = ""; //I'm using string because I can't figure out how to use bool and compare it to the registry
				if (sk1.GetValue("0000101a")!=null)
				{
					value = sk1.GetValue("0000101a").ToString();

					// Only 1 checks the box; any other value, such as 0, unchecks it.
					if (value=="1")
					{
						checkBox16.Checked = true;
					}
					else
					{
						checkBox16.Checked = false;
					}
				}
			}
			RegistryKey rk2 = Registry.LocalMachine;
			if((rk2.OpenSubKey(@"System\StorageManager\Profiles\EXT_FLASHDRV",true))!=null)
			{
				RegistryKey sk1 = rk2.OpenSubKey(@"System\StorageManager\Profiles\EXT_FLASHDRV",true);
				string value = "";
				if (sk1.GetValue("MountHidden")!=null)
				{
					value = sk1.GetValue("MountHidden").ToString();
					// MountHidden 0 means the extended ROM is mounted visibly, so the box is
					// checked; writeMiscTAB writes 0 for checked and 1 for unchecked.
					if (value == "0")
					{
						checkBox18.Checked = true;
					}
					else
					{
						checkBox18.Checked = false;
					}
				}
			}
			// ShowSIM is read from the current-user ControlPanel\Phone key, not from the
			// local-machine key of the same path that readCommsTAB uses.
			RegistryKey rk3 = Registry.CurrentUser;
			if((rk3.OpenSubKey(@"ControlPanel\Phone",true))!=null)
			{
				RegistryKey rk4 = rk3.OpenSubKey(@"ControlPanel\Phone",true);
				if (rk4.GetValue("ShowSIM")!=null)
				{
					string value = rk4.GetValue("ShowSIM").ToString();

					// A value other than 0 or 1 leaves CBSimContacts as it was.
					if (value =="0")
						CBSimContacts.Checked = false;
					else if (value =="1")
						CBSimContacts.Checked = true;
				}
			}

		}
		/// <summary>
		/// Restores the Comms tab: data disconnect flags, the SMS sent notice, the Bluetooth name,
		/// file receiving, A2DP stereo and bitpool, and which connection is kept always on.
		/// </summary>
		private void readCommsTAB()
		{
			RegistryKey rk1 = Registry.LocalMachine; 
			if((rk1.OpenSubKey("ControlPanel\\Phone",true))!=null)
			{
				RegistryKey skDCT = rk1.OpenSubKey("ControlPanel\\Phone",true);
				string checkValue = "";
				if (skDCT.GetValue("Flags2")!=null)
				{
					checkValue = skDCT.GetValue("Flags2").ToString();
					// Flags2 must be exactly 16 to check the box; writeCommsTAB writes 16 or 0.
					if (checkValue == "16")
					{
						checkBox12.Checked = true;
					}
					else
					{
						checkBox12.Checked = false;
					}
				}
			}
			RegistryKey rkSMSSent = Registry.LocalMachine;
			if((rkSMSSent.OpenSubKey("Software\\Microsoft\\Inbox\\Settings",true))!=null)
			{
				RegistryKey skSMSSent = rkSMSSent.OpenSubKey("Software\\Microsoft\\Inbox\\Settings",true);
				string checkValue = "";
				if (skSMSSent.GetValue("SMSNoSentMsg")!=null)
				{
					checkValue = skSMSSent.GetValue("SMSNoSentMsg").ToString();
					// Any value other than 1 unchecks the box.
					if (checkValue != "1")
					{
						checkBox15.Checked = false;
					}
					else
					{
						checkBox15.Checked = true;
					}
				}
			}
			RegistryKey rkBTName = Registry.CurrentUser;
			if((rkBTName.OpenSubKey("Software\\Microsoft\\Bluetooth\\Settings",true))!=null)
			{
				RegistryKey skBTName = rkBTName.OpenSubKey("Software\\Microsoft\\Bluetooth\\Settings",true);
				skBTName.CreateSubKey("LocalName");
				string checkValue = "";
				if (skBTName.GetValue("LocalName")!=null)
				{
					checkValue = skBTName.GetValue("LocalName").ToString();
					// The stored name replaces the designer placeholder text. If the value is
					// absent, the placeholder stays and is written as the name on the next Save.
					textBox4.Text = checkValue;
				}
			}
			RegistryKey rkOBEX = Registry.LocalMachine;
			if((rkOBEX.OpenSubKey("Software\\Microsoft\\Obex",true))!=null)
			{
				RegistryKey skOBEX = rkOBEX.OpenSubKey("Software\\Microsoft\\Obex",true);
				string checkValue = "";
				if (skOBEX.GetValue("IsEnabled")!=null)
				{
					checkValue = skOBEX.GetValue("IsEnabled").ToString();
					if (checkValue == "1")
					{
							checkBox13.Checked = true;
					}
					else
					{
							checkBox13.Checked = false;
					}
				}
			}
			RegistryKey rkA2DPBitpool = Registry.LocalMachine;
			if((rkA2DPBitpool.OpenSubKey("Software\\Microsoft\\Bluetooth\\A2DP\\Settings",true))!=null)
			{
				RegistryKey skA2DPBitpool = rkA2DPBitpool.OpenSubKey("Software\\Microsoft\\Bluetooth\\A2DP\\Settings",true);
				string checkValue = "";
				if (skA2DPBitpool.GetValue("UseJointStereo")!=null)
				{
					checkValue = skA2DPBitpool.GetValue("UseJointStereo").ToString();
					// UseJointStereo 0 checks the box, the same inverted mapping that
					// writeCommsTAB uses.
					if (checkValue == "0")
					{
							checkBox14.Checked = true;
					}
					else
					{
							checkBox14.Checked = false;
					}
				}
			}
			RegistryKey rkA2DPBitpool2 = Registry.LocalMachine;
			if((rkA2DPBitpool2.OpenSubKey("Software\\Microsoft\\Bluetooth\\A2DP\\Settings",true))!=null)
			{
				RegistryKey skA2DPBitpool2 = rkA2DPBitpool2.OpenSubKey("Software\\Microsoft\\Bluetooth\\A2DP\\Settings",true);
				string checkValue2 = "";
				if (skA2DPBitpool2.GetValue("Bitpool")!=null)
				{
					checkValue2 = skA2DPBitpool2.GetValue("Bitpool").ToString();
					// Bitpool goes straight into the combo text, so a stored value that is not in
					// the list, such as 35, still shows.
					comboBox9.Text = checkValue2;	
				}
			}
			RegistryKey rkAlwaysOn = Registry.LocalMachine;
			if ((rkAlwaysOn.OpenSubKey("Comm\\ConnMgr\\Providers\\{7C4B7A38-5FF7-4bc1-80F6-5DA7870BB1AA}\\Connections",true))!=null)
			{
				RegistryKey skAlwaysOn = rkAlwaysOn.OpenSubKey("Comm\\ConnMgr\\Providers\\{7C4B7A38-5FF7-4bc1-80F6-5DA7870BB1AA}\\Connections",true);
				// Each connection subkey name is listed. The loop keeps going after a match, so if
				// several connections have AlwaysOn 1 the box is checked and the last of them ends
				// up selected.
				foreach (string mySubKeyname in skAlwaysOn.GetSubKeyNames())
				{
					listBox1.Items.Add(mySubKeyname);

					RegistryKey skAlwaysOn1 = skAlwaysOn.OpenSubKey(mySubKeyname, true);
					// The empty-string default makes a missing AlwaysOn value count as off.
					if (skAlwaysOn1.GetValue("AlwaysOn", "").ToString() == "1")
					{
						checkBox11.Checked = true;
						listBox1.SelectedIndex = listBox1.Items.IndexOf(mySubKeyname);
					}
				}
				// The list is enabled only while the box is checked; checkBox11_CheckStateChanged
				// keeps the same rule when the user toggles the box.
				if (checkBox11.Checked==false)
				{
					listBox1.Enabled = false;
				}
				else
				{
					listBox1.Enabled = true;
				}
			}
		}
		/// <summary>
		/// Restores the Performance tab: menu animation, glyph cache limit, FATFS cache state and
		/// size, and the filter cache size.
		/// </summary>
		private void readPerformanceTAB()
		{
			RegistryKey rkMA = Registry.LocalMachine;
			if((rkMA.OpenSubKey("System\\GWE\\Menu",true))!=null)
			{
				RegistryKey skMA = rkMA.OpenSubKey("System\\GWE\\Menu",true);
				string MAcheckValue = "";
				if (skMA.GetValue("AniType")!=null)
				{
					MAcheckValue = skMA.GetValue("AniType").ToString();
					// AniType 0 means animations are off, which checks the box;
					// writePerformanceTAB writes 0 or 6.
					if (MAcheckValue == "0")
					{
						checkBox1.Checked = true;
					}
					else
					{
						checkBox1.Checked = false;
					}
				}
			}
			RegistryKey rkGC = Registry.LocalMachine;
			if((rkGC.OpenSubKey("SYSTEM\\GDI\\GLYPHCACHE",true))!=null)
			{
				RegistryKey skGC = rkGC.OpenSubKey("SYSTEM\\GDI\\GLYPHCACHE",true);
				string GCcheckValue = "";
				if (skGC.GetValue("limit")!=null)
				{
					GCcheckValue = skGC.GetValue("limit").ToString();
					// The limit is shown as stored, so a size outside the two listed items still
					// appears but will not be written back by writePerformanceTAB.
					comboBox1.Text = GCcheckValue;
				}

			}
			RegistryKey rkFC = Registry.LocalMachine;
			if((rkFC.OpenSubKey("System\\StorageManager\\FATFS",true))!=null)
			{
				RegistryKey skFC = rkFC.OpenSubKey("System\\StorageManager\\FATFS",true);
				string FCcheckValue = "";
				if (skFC.GetValue("EnableCache")!=null)
				{
					FCcheckValue = skFC.GetValue("EnableCache").ToString();
					if (FCcheckValue == "1")
					{
						checkBox3.Checked = true;
					}
					else
					{
						checkBox3.Checked = false;
					}
				}
			}
			RegistryKey rkFCS = Registry.LocalMachine;
			if((rkFCS.OpenSubKey("System\\StorageManager\\FATFS",true))!=null)
			{
				RegistryKey skFCS = rkFCS.OpenSubKey("System\\StorageManager\\FATFS",true);
				string FCScheckValue = "";
				if (skFCS.GetValue("CacheSize")!=null)
				{
					FCScheckValue = skFCS.GetValue("CacheSize").ToString();
					// CacheSize 0 is shown as "Auto", matching the write side where "Auto" stores
					// 0; any other number, for example 4096, shows as its own text.
					if (FCScheckValue == "0")
					{
						comboBox2.Text = "Auto";
					}
					else
					{
						comboBox2.Text = FCScheckValue;
					}
				}
				// checkBox3 was set earlier in this method, so this step must come after the
				// EnableCache read. Setting Checked above also fires checkBox3_CheckStateChanged
				// when the state changes, and that handler applies the same rule.
				if (checkBox3.Checked ==true)
				{
					comboBox2.Enabled = true;
				}
				else
				{
					comboBox2.Enabled = false;
				}
			}
			RegistryKey rkFC2 = Registry.LocalMachine; 
			if((rkFC2.OpenSubKey("System\\StorageManager\\Filters\\fsreplxfilt",true))!=null)
			{
				RegistryKey skFC2 = rkFC2.OpenSubKey("System\\StorageManager\\Filters\\fsreplxfilt",true);
				string FC2checkValue = "";
				if (skFC2.GetValue("ReplStoreCacheSize")!=null)
				{
					FC2checkValue = skFC2.GetValue("ReplStoreCacheSize").ToString();
					// The filter cache size is shown as stored; only "0" and "4096" are written
					// back.
					comboBox3.Text = FC2checkValue;
				}
			}

		}
		/// <summary>
		/// Maps the numeric Layout DWORD to a layout name using the same six codes that
		/// writeKeyboardTAB writes. An unknown code leaves the combo blank, and a Save then writes
		/// nothing because no branch there matches.
		/// </summary>
		private void readKeyboardTAB()
		{
			RegistryKey rkKB = Registry.LocalMachine;
			if((rkKB.OpenSubKey("Software\\OEM\\Qwerty",true))!=null)
			{
				RegistryKey skKB = rkKB.OpenSubKey("Software\\OEM\\Qwerty",true);
				if (skKB.GetValue("Layout")!=null)
				{
					string checkValue = skKB.GetValue("Layout").ToString();
					if (checkValue == "263177")
					{
							KBLayoutComboBox.Text = "Cingular";
						return;	
					}
					if (checkValue == "132100")
					{
							KBLayoutComboBox.Text = "Chinese";
						return;	
					}
					if (checkValue == "132105")
					{
							KBLayoutComboBox.Text = "English";
						return;	
					}
					if (checkValue == "132103")
					{
							KBLayoutComboBox.Text = "German";
						return;	
					}
					if (checkValue == "197649")
					{
							KBLayoutComboBox.Text = "Japanese";
						return;	
					}
					if (checkValue == "132106")
					{
							KBLayoutComboBox.Text = "Spanish";
						return;	
					}
				}
			}
		}

		/// <summary>
		/// Restores the UI tab: search provider, scroll bar sizes, status icons and the title bar
		/// clock mode.
		/// </summary>
		private void readUITAB()
		{
			RegistryKey rkGoogle = Registry.LocalMachine;
			if ((rkGoogle.OpenSubKey("Services\\Windows Live\\HSAppPlugins", true)) != null)
			{
			    RegistryKey skGoogle = rkGoogle.OpenSubKey("Services\\Windows Live\\HSAppPlugins", true);
			    if (skGoogle.GetValue("searchURL") != null)
			    {
			        string checkURLGoogle = skGoogle.GetValue("searchURL").ToString();
			        // The box is checked only for one exact URL and unchecked only for the other;
			        // any third URL leaves GoogleCB unchanged.
			        if (checkURLGoogle == @"http://www.google.com/pda?hl=en&q=")
			        {
			            GoogleCB.Checked = true;
			        }
			        else if (checkURLGoogle == @"http://mobile.live.com/search/results.aspx?=")
			        {
			            GoogleCB.Checked = false;
			        }
			    }
			}	
			RegistryKey rkTS = Registry.LocalMachine;			
			if((rkTS.OpenSubKey("System\\GWE",true))!=null)
			{
				RegistryKey skTS = rkTS.OpenSubKey("System\\GWE",true);
				string TScheckValue = "";
				if (skTS.GetValue("cyHScr")!=null)
				{
					TScheckValue = skTS.GetValue("cyHScr").ToString();
					// Only cyHScr is tested, although writeUITAB writes cxVScr alongside it; 10
					// means thin bars.
					if (TScheckValue == "10")
					{
						checkBox4.Checked = true;
					}
					else
					{
						checkBox4.Checked = false;
					}
				}
			}
			RegistryKey rkSA = Registry.LocalMachine;
			if((rkSA.OpenSubKey("System\\GWE",true))!=null)
			{
				RegistryKey skSA =rkSA.OpenSubKey("System\\GWE",true);
				string SAcheckValue = "";
				if (skSA.GetValue("cyVScr")!=null)
				{
					SAcheckValue = skSA.GetValue("cyVScr").ToString();
					// Only cyVScr is tested; 12 means short arrows, matching the write side, which
					// also sets cxHScr.
					if (SAcheckValue == "12")
					{
							checkBox5.Checked = true;
					}
					else
					{
							checkBox5.Checked = false;
					}
				}
			}
			RegistryKey rkBI = Registry.LocalMachine;
			if((rkBI.OpenSubKey("Services\\Power",true))!=null)
			{                                                
				RegistryKey skBI = rkBI.OpenSubKey("Services\\Power",true);
				string BIcheckValue = "";
				if (skBI.GetValue("ShowIcon")!=null)
				{
					BIcheckValue = skBI.GetValue("ShowIcon").ToString();
					// ShowIcon 0 checks the box. The write side also sets WirelessMgr Keep, which
					// is not read back here.
					if (BIcheckValue == "0")
					{
						checkBox6.Checked = true;
					}
					else
					{
						checkBox6.Checked = false;
					}
				}
			}
			RegistryKey rkCTD = Registry.LocalMachine;
			if((rkCTD.OpenSubKey("Software\\Microsoft\\Shell",true))!=null)
			{                                          
				RegistryKey skCTD = rkCTD.OpenSubKey("Software\\Microsoft\\Shell",true);
				string CTDcheckValue = "";
				if (skCTD.GetValue("TBOpt")!=null)
				{
					CTDcheckValue = skCTD.GetValue("TBOpt").ToString();
					// TBOpt values 0 to 4 map to the five clock choices, and writeUITAB writes the
					// same numbers, for example 3 for "Both". Any other value leaves the combo
					// blank.
					if (CTDcheckValue == "0")
					{
							comboBox4.Text ="Nothing";	
						return;
					}
					if (CTDcheckValue == "1")
					{
							comboBox4.Text ="Time";	
						return;
					}
					if (CTDcheckValue == "2")
					{
							comboBox4.Text ="Date";	
						return;
					}
					if (CTDcheckValue == "3")
					{
							comboBox4.Text ="Both";	
						return;
					}
					if (CTDcheckValue == "4")
					{
							comboBox4.Text ="Battery";	
						return;
					}
				}
			}
		}
		/// <summary>
		/// Restores the Phone tab: time zone page, video dialer, in-call volume beep and DTMF
		/// support.
		/// </summary>
		private void readPhoneTAB()
		{
			RegistryKey rk7a = Registry.LocalMachine;
			if((rk7a.OpenSubKey("SOFTWARE\\OEM\\PhoneSetting",true))!=null)
			{
				RegistryKey sk7a = rk7a.OpenSubKey("SOFTWARE\\OEM\\PhoneSetting",true);
				string checkValue7a = "";
				// Unlike most readers here, a missing ShowNITZPage value explicitly unchecks the
				// box.
				if (sk7a.GetValue("ShowNITZPage")!=null)
				{
					checkValue7a = sk7a.GetValue("ShowNITZPage").ToString();
					if (checkValue7a == "1")
					{
						checkBox2.Checked = true;
					}
					else
					{
						checkBox2.Checked = false;
					}
				}
				else
				{ checkBox2.Checked = false; }
			}
			RegistryKey rk7b = Registry.LocalMachine;
			if((rk7b.OpenSubKey("Security\\Phone\\Skin",true))!=null)
			{
				RegistryKey sk7b = rk7b.OpenSubKey("Security\\Phone\\Skin",true);
				string checkValue7b = "";
				if (sk7b.GetValue("Enabled")!=null)
				{
					checkValue7b = sk7b.GetValue("Enabled").ToString();
					// Skin Enabled 1 checks the box; writePhoneTAB writes 1 or 0.
					if (checkValue7b == "1")
					{
						checkBox8.Checked = true;
					}
					else
					{
						checkBox8.Checked = false;
					}
				}
			}
			RegistryKey rk7c = Registry.CurrentUser;
			if((rk7c.OpenSubKey("ControlPanel\\Sounds\\LoudestInCallVolume",true))!=null)
			{
				RegistryKey sk7c = rk7c.OpenSubKey("ControlPanel\\Sounds\\LoudestInCallVolume",true);

				string checkValue7c = "";
				if (sk7c.GetValue("Script")!=null)
				{
					checkValue7c = sk7c.GetValue("Script").ToString();

					// Script "p" leaves the box unchecked; any other string checks it. Only the
					// loudest volume key is consulted, although the write side sets all three.
					if (checkValue7c == "p")
					{
						checkBox10.Checked = false;
					}
					else
					{
						checkBox10.Checked = true;
					}
				}
			}
			RegistryKey rk7d = Registry.LocalMachine;
			if ((rk7d.OpenSubKey("Drivers\\BuiltIn\\RIL", true)) != null)
			{
			    RegistryKey sk7d = rk7d.OpenSubKey("Drivers\\BuiltIn\\RIL", true);
			    string checkValue7d = "";
			    if (sk7d.GetValue("EnableDTMFSupport") != null)
			    {
			        checkValue7d = sk7d.GetValue("EnableDTMFSupport").ToString();
			        // Only 0 unchecks; any other value checks the box.
			        if (checkValue7d == "0")
			        {
			            checkBox9.Checked = false;
			            return;
			        }
			        checkBox9.Checked = true;
			    }
			}
		}
		/// <summary>
		/// Writes the UI tab back to the registry, using the same values that readUITAB recognises.
		/// </summary>
		private void writeUITAB()
		{
			RegistryKey rkGoogle = Registry.LocalMachine;
			if ((rkGoogle.OpenSubKey("Services\\Windows Live\\HSAppPlugins", true)) != null)
			{
			    RegistryKey skGoogle = rkGoogle.OpenSubKey("Services\\Windows Live\\HSAppPlugins", true);
			    // The search URL is rewritten only when the value already exists, so this write
			    // never creates it.
			    if (skGoogle.GetValue("searchURL") != null)
			    {
			        if (GoogleCB.Checked)
			        {
			            skGoogle.SetValue("searchURL", @"http://www.google.com/pda?hl=en&q=", RegistryValueKind.String);
			        }
			        else if (!GoogleCB.Checked)
			        {
			            skGoogle.SetValue("searchURL", @"http://mobile.live.com/search/results.aspx?=", RegistryValueKind.String);
			        }
			    }
			}
			RegistryKey rk1 = Registry.LocalMachine.OpenSubKey("System\\GWE",true);
			// Each box writes a horizontal and a vertical dimension together: thin bars set cyHScr
			// and cxVScr to 10, otherwise 13.
			if (checkBox4.Checked)
			{
				rk1.SetValue("cyHScr", 10, RegistryValueKind.DWord);
				rk1.SetValue("cxVScr", 10, RegistryValueKind.DWord);
			}
			else
			{
				rk1.SetValue("cyHScr", 13, RegistryValueKind.DWord);
				rk1.SetValue("cxVScr", 13, RegistryValueKind.DWord);
			}
			// Short arrows set cyVScr and cxHScr to 12, otherwise 20.
			if (checkBox5.Checked)
			{
				rk1.SetValue("cyVScr", 12, RegistryValueKind.DWord);
				rk1.SetValue("cxHScr", 12, RegistryValueKind.DWord);
			}
			else
			{
				rk1.SetValue("cyVScr", 20, RegistryValueKind.DWord);
				rk1.SetValue("cxHScr", 20, RegistryValueKind.DWord);
			}
			RegistryKey reg1 = Registry.LocalMachine;
			RegistryKey rkBI = reg1.OpenSubKey(@"Services\Power",true);
			RegistryKey rkWM = reg1.OpenSubKey(@"Services\WirelessMgr",true);
			// Hiding the icons writes 0 to both Power ShowIcon and WirelessMgr Keep; showing them
			// writes 1 to both.
			if (checkBox6.Checked==true)
			{
				rkBI.SetValue("ShowIcon",0,RegistryValueKind.DWord);
				rkWM.SetValue("Keep",0,RegistryValueKind.DWord);
			}
			else
			{	
				rkBI.SetValue("ShowIcon",1,RegistryValueKind.DWord);
				rkWM.SetValue("Keep",1,RegistryValueKind.DWord);
			}
			RegistryKey reg2 = Registry.LocalMachine;
			RegistryKey rkTitle = reg2.OpenSubKey("Software\\Microsoft\\Shell",true);
			// Each clock choice writes TBOpt plus ShowTitleBarClock, which is 1 for every choice
			// but Battery. Text that matches no choice, such as a blank combo, writes neither
			// value.
			if (comboBox4.Text == "Time")
			{
				rkTitle.SetValue("ShowTitleBarClock", 1, RegistryValueKind.DWord);
				rkTitle.SetValue("TBOpt", 1, RegistryValueKind.DWord);
				return;
			}
			if (comboBox4.Text == "Date")
			{
				rkTitle.SetValue("ShowTitleBarClock", 1, RegistryValueKind.DWord);
				rkTitle.SetValue("TBOpt", 2, RegistryValueKind.DWord);
				return;
			}
			if (comboBox4.Text == "Both")
			{
				rkTitle.SetValue("ShowTitleBarClock", 1, RegistryValueKind.DWord);
				rkTitle.SetValue("TBOpt", 3, RegistryValueKind.DWord);
				return;
			}
			if (comboBox4.Text == "Nothing")
			{
				rkTitle.SetValue("ShowTitleBarClock", 1, RegistryValueKind.DWord);
				rkTitle.SetValue("TBOpt", 0, RegistryValueKind.DWord);
				return;
			}
			if (comboBox4.Text == "Battery")
			{
				rkTitle.SetValue("ShowTitleBarClock", 0, RegistryValueKind.DWord);
				rkTitle.SetValue("TBOpt", 4, RegistryValueKind.DWord);
			}
		}
		/// <summary>
		/// Writes the Performance tab back, keeping the number-to-text mappings that
		/// readPerformanceTAB expects.
		/// </summary>
		private void writePerformanceTAB()
		{
			RegistryKey rkMA = Registry.LocalMachine.OpenSubKey(@"System\GWE\Menu",true);
			// Checked writes AniType 0; unchecked writes 6.
			if (checkBox1.Checked)
			{
				rkMA.SetValue("AniType", 0, RegistryValueKind.DWord);
			}
			else
			{
				rkMA.SetValue("AniType", 6, RegistryValueKind.DWord);
			}
			RegistryKey rkGC1 = Registry.LocalMachine;
			RegistryKey rkGC = rkGC1.OpenSubKey(@"SYSTEM\GDI\GLYPHCACHE",true);
			// Only the two listed sizes are written; any other text leaves limit as it was.
			if (comboBox1.Text == "8192")
			{
				rkGC.SetValue("limit", 8192, RegistryValueKind.DWord);
			}
			else
			if (comboBox1.Text == "32768")
			{
				rkGC.SetValue("limit", 32768, RegistryValueKind.DWord);
			}
			RegistryKey rkFC1 = Registry.LocalMachine;
			RegistryKey rkFC = rkFC1.OpenSubKey(@"System\StorageManager\FATFS",true);
			// Disabling the file system cache also zeroes CacheSize, which readPerformanceTAB will
			// later show as "Auto".
			if (checkBox3.Checked)
			{
				rkFC.SetValue("EnableCache", 1, RegistryValueKind.DWord);
			}
			else
			{
				rkFC.SetValue("EnableCache", 0, RegistryValueKind.DWord);
				rkFC.SetValue("CacheSize", 0, RegistryValueKind.DWord);
			}
			// When the cache is enabled, CacheSize follows the combo: "Auto" stores 0, "4096"
			// stores 4096, and other text leaves it unchanged. The combo's Enabled state is
			// refreshed here as well.
			if (checkBox3.Checked)
			{
				comboBox2.Enabled = true;
				RegistryKey rkFC2 = Registry.LocalMachine.OpenSubKey(@"System\StorageManager\FATFS",true);
				if (comboBox2.Text == "Auto")
				{
					rkFC2.SetValue("CacheSize", 0, RegistryValueKind.DWord);
				}
				else
				if (comboBox2.Text == "4096")
				{
					rkFC2.SetValue("CacheSize", 4096, RegistryValueKind.DWord);
				}
			}
			else
			{
				comboBox2.Enabled = false;
			}
			RegistryKey rkFCS1 = Registry.LocalMachine;
			RegistryKey rkFCS = rkFCS1.OpenSubKey(@"System\StorageManager\Filters\fsreplxfilt",true);
			// ReplStoreCacheSize is written only for the listed texts "0" and "4096".
			if (comboBox3.Text == "0")
			{
				rkFCS.SetValue("ReplStoreCacheSize", 0, RegistryValueKind.DWord);
				return;
			}
			if (comboBox3.Text == "4096")
			{
				rkFCS.SetValue("ReplStoreCacheSize", 4096, RegistryValueKind.DWord);
			}
		}
		/// <summary>
		/// Writes the Layout DWORD for the chosen name, using the same code table as
		/// readKeyboardTAB, and only if the Qwerty key exists; a name that matches no branch writes
		/// nothing.
		/// </summary>
		private void writeKeyboardTAB()
		{
			RegistryKey rkKB = Registry.LocalMachine;
			if((rkKB.OpenSubKey("Software\\OEM\\Qwerty",true))!=null)
			{
				RegistryKey skKB = rkKB.OpenSubKey("Software\\OEM\\Qwerty",true);
				if (KBLayoutComboBox.Text == "Cingular")
				{
					skKB.SetValue("Layout", 263177, RegistryValueKind.DWord);
					return;
				}
				if (KBLayoutComboBox.Text == "Chinese")
				{
					skKB.SetValue("Layout", 132100, RegistryValueKind.DWord);
					return;
				}
				if (KBLayoutComboBox.Text == "English")
				{
					skKB.SetValue("Layout", 132105, RegistryValueKind.DWord);
					return;
				}
				if (KBLayoutComboBox.Text == "German")
				{
					skKB.SetValue("Layout", 132103, RegistryValueKind.DWord);
					return;
				}
				if (KBLayoutComboBox.Text == "Japanese")
				{
					skKB.SetValue("Layout", 197649, RegistryValueKind.DWord);
					return;
				}
				if (KBLayoutComboBox.Text == "Spanish")
				{
					skKB.SetValue("Layout", 132106, RegistryValueKind.DWord);
				}
			}
		}
		/// <summary>
		/// Writes the Phone tab back to the registry.
		/// </summary>
		private void writePhoneTAB()
		{
			RegistryKey rk5a = Registry.LocalMachine;
			// Only this first key is checked for existence; the other keys are opened and written
			// directly.
			if((rk5a.OpenSubKey("SOFTWARE\\OEM\\PhoneSetting",true))!=null)
			{
				RegistryKey sk5a = rk5a.OpenSubKey("SOFTWARE\\OEM\\PhoneSetting",true);
				if (checkBox2.Checked == true)
				{
					sk5a.SetValue("ShowNITZPage", 1, RegistryValueKind.DWord);
				}
				else
				{
					sk5a.SetValue("ShowNITZPage", 0, RegistryValueKind.DWord);
				}
			}
			RegistryKey rk5b = Registry.LocalMachine;
			RegistryKey sk5b = rk5b.OpenSubKey("Security\\Phone\\Skin",true);
			// checkBox8 maps directly to Skin Enabled: 1 when checked, 0 otherwise.
			if (checkBox8.Checked == true)
			{
				sk5b.SetValue("Enabled", 1, RegistryValueKind.DWord);
			}
			else
			{
				sk5b.SetValue("Enabled", 0, RegistryValueKind.DWord);
			}
			RegistryKey rk6 = Registry.CurrentUser;
			RegistryKey sk6 = rk6.OpenSubKey("ControlPanel\\Sounds\\LoudestInCallVolume",true);
			RegistryKey sk7 = rk6.OpenSubKey("ControlPanel\\Sounds\\StandardInCallVolume",true);
			RegistryKey sk8 = rk6.OpenSubKey("ControlPanel\\Sounds\\QuietestInCallVolume",true);

			// "Script" is the value readPhoneTAB reads. All three volume levels get the same string,
			// but the reader looks only at the loudest one.
			if (checkBox10.Checked == false)
			{
				sk6.SetValue("Script", "p", RegistryValueKind.String);
				sk7.SetValue("Script", "p", RegistryValueKind.String);
				sk8.SetValue("Script", "p", RegistryValueKind.String);
			}
			else
			{
				sk6.SetValue("Script", "", RegistryValueKind.String);
				sk7.SetValue("Script", "", RegistryValueKind.String);
				sk8.SetValue("Script", "", RegistryValueKind.String);
			}
			RegistryKey rk9 = Registry.LocalMachine;
			RegistryKey sk9 = rk9.OpenSubKey("Drivers\\BuiltIn\\RIL",true);
			// DTMF support is written as 1 when checked and 0 otherwise; the early return keeps
			// the second write from replacing the first.
			if (checkBox9.Checked == true)
			{
				sk9.SetValue("EnableDTMFSupport", 1, RegistryValueKind.DWord);
				return;
			}
			sk9.SetValue("EnableDTMFSupport", 0, RegistryValueKind.DWord);
		}
		/// <summary>
		/// Writes the Comms tab back, mirroring readCommsTAB's keys and its inverted A2DP mapping.
		/// </summary>
		private void writeCommsTAB()
		{
			RegistryKey rk1 = Registry.LocalMachine.OpenSubKey("ControlPanel\\Phone",true);
			if (checkBox12.Checked == true)
			{
				// 16 is the only value readCommsTAB treats as checked.
				rk1.SetValue("Flags2", 16,RegistryValueKind.DWord);
			}
			else
			{
				rk1.SetValue("Flags2", 0,RegistryValueKind.DWord);
			}
			//Disable SMS Sent Notification
			RegistryKey rkSMSSent = Registry.LocalMachine;
			// If the Inbox Settings subkey is missing, it is created under Inbox first, so the SMS
			// value below has a key to go into.
			if((rkSMSSent.OpenSubKey("Software\\Microsoft\\Inbox\\Settings",true))==null)
			{
				rkSMSSent.OpenSubKey("Software\\Microsoft\\Inbox",true).CreateSubKey("Settings");
			}
			RegistryKey skSMSSent = rkSMSSent.OpenSubKey("Software\\Microsoft\\Inbox\\Settings",true);
			if (checkBox15.Checked == true)
			{
				skSMSSent.SetValue("SMSNoSentMsg", 1,RegistryValueKind.DWord);
			}
			else
			{
				skSMSSent.SetValue("SMSNoSentMsg", 0,RegistryValueKind.DWord);
			}
			//BT Naming
			RegistryKey rkBTName = Registry.CurrentUser;
			RegistryKey skBTName = rkBTName.OpenSubKey("Software\\Microsoft\\Bluetooth\\Settings",true);
			// The text box content is stored as it stands, including the placeholder text when the
			// name was never read or edited.
			skBTName.SetValue("LocalName", textBox4.Text,RegistryValueKind.String);
			// OBEX
			RegistryKey rkOBEX = Registry.LocalMachine;
			RegistryKey skOBEX = rkOBEX.OpenSubKey("Software\\Microsoft\\Obex", true);
			if (checkBox13.Checked == true)
			{
				skOBEX.SetValue("IsEnabled", 1, RegistryValueKind.DWord);
			}
			else
			{
				skOBEX.SetValue("IsEnabled", 0, RegistryValueKind.DWord);
			}
			// A2DP Improved Stereo
			RegistryKey rkA2DP = Registry.LocalMachine;
			RegistryKey skA2DP = rkA2DP.OpenSubKey("Software\\Microsoft\\Bluetooth\\A2DP\\Settings",true);
			// Checked stores UseJointStereo 0, the inverse mapping that readCommsTAB expects.
			if (checkBox14.Checked == true)
			{
				skA2DP.SetValue("UseJointStereo", 0,RegistryValueKind.DWord);
			}
			else
			{
				skA2DP.SetValue("UseJointStereo", 1,RegistryValueKind.DWord);
			}
			// A2DP Stereo Bitpool
			RegistryKey rkA2DP2 = Registry.LocalMachine;
			RegistryKey skA2DP2 = rkA2DP2.OpenSubKey("Software\\Microsoft\\Bluetooth\\A2DP\\Settings",true);
			// Bitpool is written only when the combo has text; an empty combo leaves the stored
			// value as it was.
			if (comboBox9.Text != "")
			{
				skA2DP2.SetValue("Bitpool", comboBox9.Text ,RegistryValueKind.DWord);
			}
			//Always ON
			RegistryKey rkalwaysOn = Registry.LocalMachine;
			RegistryKey sk2alwaysOn = rkalwaysOn.OpenSubKey("Comm\\ConnMgr\\Providers\\{7C4B7A38-5FF7-4bc1-80F6-5DA7870BB1AA}\\Connections", true);
			if (rkalwaysOn.OpenSubKey("Comm\\ConnMgr\\Providers\\{7C4B7A38-5FF7-4bc1-80F6-5DA7870BB1AA}\\Connections", true)!= null)
			{
				// Every connection is first set to AlwaysOn 0, and then only the selected one is
				// set to 1. After a save, at most one connection under this provider is marked
				// always on; an unchecked box or no selection leaves all of them at 0.
				foreach (string mySubKeyname in sk2alwaysOn.GetSubKeyNames())
				{
					RegistryKey skalwaysOn2 = sk2alwaysOn.OpenSubKey(mySubKeyname, true);
					skalwaysOn2.SetValue("AlwaysOn", 0, RegistryValueKind.DWord);
				}
				if (checkBox11.Checked == true && listBox1.SelectedItem != null)
				{
					RegistryKey skalwaysOn = sk2alwaysOn.OpenSubKey(listBox1.SelectedItem.ToString(), true);
					skalwaysOn.SetValue("AlwaysOn", 1, RegistryValueKind.DWord);
				}
			}	
		}
		/// <summary>
		/// Writes the Misc tab back: SIM contact display, the security policy value and the
		/// extended ROM mount settings.
		/// </summary>
		private void writeMiscTAB()
		{
			RegistryKey rk1 = Registry.CurrentUser;
			if((rk1.OpenSubKey("ControlPanel\\Phone",true))!=null)
			{
				RegistryKey sk1 = rk1.OpenSubKey("ControlPanel\\Phone",true);
				// ShowSIM is written only when the current-user ControlPanel\Phone key already
				// exists.
				if (CBSimContacts.Checked == false)
				{
					sk1.SetValue("ShowSIM", 0, RegistryValueKind.DWord);
				}
				else if (CBSimContacts.Checked == true)
				{
					sk1.SetValue("ShowSIM", 1, RegistryValueKind.DWord);
				}
			}
			RegistryKey rk2 = Registry.LocalMachine.OpenSubKey("Security\\Policies\\Policies",true);
			// checkBox16 maps directly to policy value 0000101a: 1 when checked, 0 otherwise.
			if (checkBox16.Checked == true)
			{
				rk2.SetValue("0000101a", 1,RegistryValueKind.DWord);
			}
			else
			{
				rk2.SetValue("0000101a", 0,RegistryValueKind.DWord);
			}
			RegistryKey rk3 = Registry.LocalMachine;
			RegistryKey rk31 = rk3.OpenSubKey(@"System\StorageManager\Profiles\MSFlash",true);
			RegistryKey rk32 = rk3.OpenSubKey(@"System\StorageManager\AutoLoad\EXT_FLASHDRV",true);
			RegistryKey rk33 = rk3.OpenSubKey(@"System\StorageManager\Profiles\EXT_FLASHDRV",true);
			RegistryKey rk34 = rk3.OpenSubKey(@"SOFTWARE\Drivers\MSYSEXT",true);
			// Checking writes a full set of mount values across four keys, including two fixed
			// DWORDs in the MSYSEXT key. Unchecking only hides the EXT_FLASHDRV profile and
			// autoload entries and clears MountAsROM on MSFlash, leaving the other values written
			// earlier in place.
			if (checkBox18.Checked ==true)
			{
				rk31.SetValue("MountHidden", 0,RegistryValueKind.DWord);
				rk31.SetValue("Name", "FLASH Disk Block Device",RegistryValueKind.String);
				rk31.SetValue("Folder", "Flash Disk",RegistryValueKind.String);
				rk31.SetValue("MountAsROM", 1,RegistryValueKind.DWord);
				rk31.SetValue("PartitionDriver", "mspart.dll",RegistryValueKind.String);

				rk32.SetValue("Bootphase", 2,RegistryValueKind.DWord);
				rk32.SetValue("MountHidden", 0,RegistryValueKind.DWord);
				rk32.SetValue("Order", 18,RegistryValueKind.DWord);
				rk32.SetValue("LoadFlags", 1,RegistryValueKind.DWord);
				rk32.SetValue("DriverPath", @"Drivers\BuiltIn\EXT_FLASHDRV",RegistryValueKind.String);
				
				// readMiscTAB reads back only this profile's MountHidden, so this value decides
				// how the box is shown next time.
				rk33.SetValue("MountHidden", 0,RegistryValueKind.DWord);
				rk33.SetValue("Bootphase", 2,RegistryValueKind.DWord);
				rk33.SetValue("Folder", "Extended_ROM",RegistryValueKind.String);
				rk33.SetValue("PartitionDriver", "",RegistryValueKind.String);
				rk33.SetValue("Name", "",RegistryValueKind.String);
				rk33.SetValue("DefaultFileSystem", "FATFS",RegistryValueKind.String);

				rk34.SetValue("Foreground", 1898553852,RegistryValueKind.DWord);
				rk34.SetValue("Background", 1623650799,RegistryValueKind.DWord);
			}
			else
			{
				rk33.SetValue("MountHidden", 1,RegistryValueKind.DWord);
				rk32.SetValue("MountHidden", 1,RegistryValueKind.DWord);
				rk31.SetValue("MountAsROM", 0,RegistryValueKind.DWord);
			}
		}
		/// <summary>
		/// Writes the Pocket IE tab back and moves the browser's cache, cookie and history folders
		/// between the storage card and main memory.
		/// </summary>
		private void writePIETAB()
		{
			RegistryKey rkNav = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Internet Explorer\\Navigation",true);
			// Checked stores 4-Way Nav 0, the inverse mapping that readPIETAB expects.
			if (checkBox7.Checked)
			{
				rkNav.SetValue("4-Way Nav", 0, RegistryValueKind.DWord);
			}
			else
			{
				rkNav.SetValue("4-Way Nav", 1, RegistryValueKind.DWord);
			}
			RegistryKey rkMem1 = Registry.CurrentUser;
			RegistryKey rkMem = rkMem1.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders",true);
			// Choosing the card creates the three folders before pointing Cache, Cookies and
			// History at them; CreateDirectory does nothing for folders that already exist.
			if (comboBox7.Text == "SD Card")
			{
				System.IO.Directory.CreateDirectory(@"\Storage Card\Pocket IE\Temporary Internet Files");
				System.IO.Directory.CreateDirectory(@"\Storage Card\Pocket IE\Cookies");
				System.IO.Directory.CreateDirectory(@"\Storage Card\Pocket IE\History");
				rkMem.SetValue("Cache",@"\Storage Card\Pocket IE\Temporary Internet Files", RegistryValueKind.String);
				rkMem.SetValue("Cookies",@"\Storage Card\Pocket IE\Cookies", RegistryValueKind.String);
				rkMem.SetValue("History",@"\Storage Card\Pocket IE\History", RegistryValueKind.String);
			}
			else
			{
				// Any other choice deletes the whole Pocket IE folder on the card, with its
				// contents, and points the three shell folders back at the guest profile in main
				// memory.
				if (System.IO.Directory.Exists(@"\Storage Card\Pocket IE"))
				{
					System.IO.Directory.Delete(@"\Storage Card\Pocket IE", true);
				}
				rkMem.SetValue("Cache",@"\Windows\Profiles\guest\Temporary Internet Files", RegistryValueKind.String);
				rkMem.SetValue("Cookies",@"\Windows\Profiles\guest\Cookies", RegistryValueKind.String);
				rkMem.SetValue("History",@"\Windows\Profiles\guest\History", RegistryValueKind.String);
			}
		}
		/// <summary>
		/// Saves every tab in turn, then offers a reset with No as the default button.
		/// </summary>
		private void button1_Click_1(object sender, EventArgs e)
		{
			writeUITAB();
			writePerformanceTAB();
			writeKeyboardTAB();
			writePhoneTAB();
			writeCommsTAB();
			writeMiscTAB();
			writePIETAB();
			if (DialogResult.Yes == MessageBox.Show("Reset Now?", "Settings are saved...", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2))
			{
				// Both hives are flushed before the reset so that the values just written are
				// persisted; choosing No skips the flush.
				Registry.LocalMachine.Flush();
				Registry.CurrentUser.Flush();
				Reset reset = new Reset();
				reset.ResetDevice(false);
			}
		}
		/// <summary>
		/// Starts setHSDPA.exe with /Enable and shows the message right away, without waiting for
		/// the process or checking its result.
		/// </summary>
		private void button2_Click(object sender, EventArgs e)
		{
			Process p = new Process();
			p.StartInfo.FileName = "\\Windows\\setHSDPA.exe";
			p.StartInfo.Arguments = "/Enable";
			p.Start();
			MessageBox.Show("HSDPA is now on");
		}
		/// <summary>
		/// Same as button2_Click, but passes /Disable.
		/// </summary>
		private void button3_Click(object sender, EventArgs e)
		{
			Process p = new Process();
			p.StartInfo.FileName = "\\Windows\\setHSDPA.exe";
			p.StartInfo.Arguments = "/Disable";
			p.Start();
			MessageBox.Show("HSDPA is now off");
		}

		/// <summary>
		/// Keeps the FATFS cache size combo enabled only while the file system cache box is
		/// checked, the same rule readPerformanceTAB applies at load.
		/// </summary>
		private void checkBox3_CheckStateChanged(object sender, EventArgs e)
		{
			if (checkBox3.Checked == true)
			{
				comboBox2.Enabled = true;
			}
			else
			{
				comboBox2.Enabled = false;
			}
		}

		/// <summary>
		/// Keeps the connection list usable only while always-on is checked, matching the rule
		/// readCommsTAB applies at load.
		/// </summary>
		private void checkBox11_CheckStateChanged(object sender, EventArgs e)
		{
			if (checkBox11.Checked == false)
			{
				listBox1.Enabled = false;
			}
			else
			{
				listBox1.Enabled = true;
			}
		}

		/// <summary>
		/// Opens the site shown on linkLabel1 by starting iexplore with the address as its
		/// argument.
		/// </summary>
		private void linkLabel1_Click(object sender, EventArgs e)
		{
			Process p = new Process();
			p.StartInfo.FileName = "iexplore";
			p.StartInfo.Arguments = "http://www.xda-developers.com/";
			p.Start();
		}

		/// <summary>
		/// Opens the site shown on linkLabel2 the same way as linkLabel1_Click.
		/// </summary>
		private void linkLabel2_Click(object sender, EventArgs e)
		{
			Process p = new Process();
			p.StartInfo.FileName = "iexplore";
			p.StartInfo.Arguments = "http://www.melrevex.example/";
			p.Start();
		}

		/// <summary>
		/// Exits without saving, so control changes not yet written by Save are discarded.
		/// </summary>
		private void button4_Click(object sender, EventArgs e)
		{
			Application.Exit();
		}
		/// <summary>
		/// Lets the user pick a provisioning or XML file, copies it into \Windows, applies it
		/// through the configuration manager and resets the device.
		/// </summary>
		private void menuItem1_Click(object sender, EventArgs e)
		{
			OpenFileDialog openFileDialog1 = new OpenFileDialog();
			XmlDocument document = new XmlDocument();
			openFileDialog1.Filter = "provxml files (*.provxml)|*.provxml|xml files (*.xml)|*.xml"; 
			openFileDialog1.FilterIndex = 1; 
			openFileDialog1.InitialDirectory = @"Windows";
			if(openFileDialog1.ShowDialog() == DialogResult.OK) 
			{
				string Filepath1 = openFileDialog1.FileName;

				// Splitting on both slash kinds and taking the last piece yields the file name.
				// For example, \Docs\a.provxml splits into 3 pieces, and piece 2, a.provxml, is
				// used.
				string[] filepath2 = Filepath1.Split('\\', '/');
				int foldersplit = filepath2.Length;

				// The chosen file is copied into \Windows under its own name and loaded from
				// there, replacing a file of that name that an earlier load left there.
				System.IO.File.Copy(openFileDialog1.FileName, @"\Windows\" + filepath2[foldersplit-1], true);
				document.Load(@"\Windows\" + filepath2[foldersplit-1]);

				try 
				{
					// Apply the settings
					ConfigurationManager.ProcessConfiguration(document, false);
					// The device resets only after ProcessConfiguration returns without throwing;
					// an exception from it is shown as a message, and no reset follows.
					MessageBox.Show("Configuration Complete, resetting device.");
					Reset reset = new Reset();
					reset.ResetDevice(false);
				}

				catch(Exception ex)
				{
					MessageBox.Show(ex.Message); 
				}
			}

            else
            {
				// Cancelling the dialog only shows this message; nothing is copied or applied.
				MessageBox.Show("You must select a file"); 
            	}
		}
	}
}
