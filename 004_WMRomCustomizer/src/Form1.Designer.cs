namespace WMRom_Customizer
{
	partial class Form1
	{
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.TabControl tabControl2;
		private System.Windows.Forms.TabPage About;
		private System.Windows.Forms.TabPage UI;
		private System.Windows.Forms.TabPage Performance;
		private System.Windows.Forms.TabPage Pocket_IE;
		private System.Windows.Forms.TabPage Phone;
		private System.Windows.Forms.TabPage Comms;
		private System.Windows.Forms.TabPage misc;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button button1;
		private System.Windows.Forms.CheckBox checkBox18;
		private System.Windows.Forms.Label label21;
		private System.Windows.Forms.CheckBox checkBox16;
		private System.Windows.Forms.Button button3;
		private System.Windows.Forms.Button button2;
		private System.Windows.Forms.Label label23;
		private System.Windows.Forms.CheckBox checkBox15;
		private System.Windows.Forms.CheckBox checkBox14;
		private System.Windows.Forms.CheckBox checkBox13;
		private System.Windows.Forms.CheckBox checkBox12;
		private System.Windows.Forms.CheckBox checkBox11;
		private System.Windows.Forms.Label label27;
		private System.Windows.Forms.ComboBox comboBox9;
		private System.Windows.Forms.ListBox listBox1;
		private System.Windows.Forms.TextBox textBox4;
		private System.Windows.Forms.CheckBox checkBox8;
		private System.Windows.Forms.CheckBox checkBox9;
		private System.Windows.Forms.CheckBox checkBox10;
		private System.Windows.Forms.Label label17;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.CheckBox checkBox7;
		private System.Windows.Forms.ComboBox comboBox7;
		private System.Windows.Forms.ComboBox comboBox3;
		private System.Windows.Forms.ComboBox comboBox2;
		private System.Windows.Forms.ComboBox comboBox1;
		private System.Windows.Forms.CheckBox checkBox3;
		private System.Windows.Forms.CheckBox checkBox1;
		private System.Windows.Forms.Label glyphCacheLabel;
		private System.Windows.Forms.Label filterCacheLabel;
		private System.Windows.Forms.Label fatfsCacheLabel;
		private System.Windows.Forms.CheckBox checkBox6;
		private System.Windows.Forms.CheckBox checkBox5;
		private System.Windows.Forms.CheckBox checkBox4;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.ComboBox comboBox4;
		private System.Windows.Forms.CheckBox checkBox2;
		private System.Windows.Forms.LinkLabel linkLabel1;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.LinkLabel linkLabel2;
		private System.Windows.Forms.Button button4;
		private System.Windows.Forms.TabPage Keyboard;
		private System.Windows.Forms.ComboBox KBLayoutComboBox;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.CheckBox CBSimContacts;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.CheckBox GoogleCB;
		private System.Windows.Forms.PictureBox pictureBox1;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.panel1 = new System.Windows.Forms.Panel();
			this.tabControl2 = new System.Windows.Forms.TabControl();
			this.About = new System.Windows.Forms.TabPage();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.linkLabel2 = new System.Windows.Forms.LinkLabel();
			this.linkLabel1 = new System.Windows.Forms.LinkLabel();
			this.UI = new System.Windows.Forms.TabPage();
			this.comboBox4 = new System.Windows.Forms.ComboBox();
			this.checkBox6 = new System.Windows.Forms.CheckBox();
			this.checkBox5 = new System.Windows.Forms.CheckBox();
			this.checkBox4 = new System.Windows.Forms.CheckBox();
			this.label9 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.Performance = new System.Windows.Forms.TabPage();
			this.filterCacheLabel = new System.Windows.Forms.Label();
			this.fatfsCacheLabel = new System.Windows.Forms.Label();
			this.glyphCacheLabel = new System.Windows.Forms.Label();
			this.comboBox3 = new System.Windows.Forms.ComboBox();
			this.comboBox2 = new System.Windows.Forms.ComboBox();
			this.comboBox1 = new System.Windows.Forms.ComboBox();
			this.checkBox3 = new System.Windows.Forms.CheckBox();
			this.checkBox1 = new System.Windows.Forms.CheckBox();
			this.Pocket_IE = new System.Windows.Forms.TabPage();
			this.comboBox7 = new System.Windows.Forms.ComboBox();
			this.checkBox7 = new System.Windows.Forms.CheckBox();
			this.label17 = new System.Windows.Forms.Label();
			this.label13 = new System.Windows.Forms.Label();
			this.label10 = new System.Windows.Forms.Label();
			this.Phone = new System.Windows.Forms.TabPage();
			this.checkBox2 = new System.Windows.Forms.CheckBox();
			this.checkBox8 = new System.Windows.Forms.CheckBox();
			this.checkBox9 = new System.Windows.Forms.CheckBox();
			this.checkBox10 = new System.Windows.Forms.CheckBox();
			this.Comms = new System.Windows.Forms.TabPage();
			this.textBox4 = new System.Windows.Forms.TextBox();
			this.listBox1 = new System.Windows.Forms.ListBox();
			this.comboBox9 = new System.Windows.Forms.ComboBox();
			this.label27 = new System.Windows.Forms.Label();
			this.checkBox15 = new System.Windows.Forms.CheckBox();
			this.checkBox14 = new System.Windows.Forms.CheckBox();
			this.checkBox13 = new System.Windows.Forms.CheckBox();
			this.checkBox12 = new System.Windows.Forms.CheckBox();
			this.checkBox11 = new System.Windows.Forms.CheckBox();
			this.label23 = new System.Windows.Forms.Label();
			this.Keyboard = new System.Windows.Forms.TabPage();
			this.label4 = new System.Windows.Forms.Label();
			this.KBLayoutComboBox = new System.Windows.Forms.ComboBox();
			this.misc = new System.Windows.Forms.TabPage();
			this.button3 = new System.Windows.Forms.Button();
			this.button2 = new System.Windows.Forms.Button();
			this.checkBox16 = new System.Windows.Forms.CheckBox();
			this.checkBox18 = new System.Windows.Forms.CheckBox();
			this.label21 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.button1 = new System.Windows.Forms.Button();
			this.button4 = new System.Windows.Forms.Button();
			this.CBSimContacts = new System.Windows.Forms.CheckBox();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.label5 = new System.Windows.Forms.Label();
			this.GoogleCB = new System.Windows.Forms.CheckBox();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.panel1.SuspendLayout();
			this.tabControl2.SuspendLayout();
			this.About.SuspendLayout();
			this.UI.SuspendLayout();
			this.Performance.SuspendLayout();
			this.Pocket_IE.SuspendLayout();
			this.Phone.SuspendLayout();
			this.Comms.SuspendLayout();
			this.Keyboard.SuspendLayout();
			this.misc.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.tabControl2);
			this.panel1.Location = new System.Drawing.Point(3, 23);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(234, 242);
			// 
			// tabControl2
			// 
			this.tabControl2.Controls.Add(this.About);
			this.tabControl2.Controls.Add(this.UI);
			this.tabControl2.Controls.Add(this.Performance);
			this.tabControl2.Controls.Add(this.Pocket_IE);
			this.tabControl2.Controls.Add(this.Phone);
			this.tabControl2.Controls.Add(this.Comms);
			this.tabControl2.Controls.Add(this.Keyboard);
			this.tabControl2.Controls.Add(this.misc);
			this.tabControl2.Location = new System.Drawing.Point(0, 0);
			this.tabControl2.Name = "tabControl2";
			this.tabControl2.SelectedIndex = 0;
			this.tabControl2.Size = new System.Drawing.Size(234, 242);
			this.tabControl2.TabIndex = 1;
			// 
			// About
			// 
			this.About.Controls.Add(this.pictureBox1);
			this.About.Controls.Add(this.label5);
			this.About.Controls.Add(this.label3);
			this.About.Controls.Add(this.label2);
			this.About.Controls.Add(this.linkLabel2);
			this.About.Controls.Add(this.linkLabel1);
			this.About.Location = new System.Drawing.Point(0, 0);
			this.About.Name = "About";
			this.About.Size = new System.Drawing.Size(234, 219);
			this.About.Text = "About";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(31, 78);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(182, 70);
			this.label3.Text = "Considering the others like this are closed source, we need something for the community, not for any one person.";
			this.label3.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic);
			this.label2.Location = new System.Drawing.Point(31, 45);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(178, 33);
			this.label2.Text = "Created by Melrevex for LORBERIA";
			this.label2.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// linkLabel2
			// 
			this.linkLabel2.Location = new System.Drawing.Point(92, 180);
			this.linkLabel2.Name = "linkLabel2";
			this.linkLabel2.Size = new System.Drawing.Size(135, 20);
			this.linkLabel2.TabIndex = 1;
			this.linkLabel2.Text = "www.melrevex.example";
			this.linkLabel2.Click += new System.EventHandler(this.linkLabel2_Click);
			// 
			// linkLabel1
			// 
			this.linkLabel1.Location = new System.Drawing.Point(46, 200);
			this.linkLabel1.Name = "linkLabel1";
			this.linkLabel1.Size = new System.Drawing.Size(154, 20);
			this.linkLabel1.TabIndex = 0;
			this.linkLabel1.Text = "www.xda-developers.com";
			this.linkLabel1.Click += new System.EventHandler(this.linkLabel1_Click);
			// 
			// UI
			// 
			this.UI.Controls.Add(this.GoogleCB);
			this.UI.Controls.Add(this.comboBox4);
			this.UI.Controls.Add(this.checkBox6);
			this.UI.Controls.Add(this.checkBox5);
			this.UI.Controls.Add(this.checkBox4);
			this.UI.Controls.Add(this.label9);
			this.UI.Controls.Add(this.label8);
			this.UI.Location = new System.Drawing.Point(0, 0);
			this.UI.Name = "UI";
			this.UI.Size = new System.Drawing.Size(234, 219);
			this.UI.Text = "UI";
			// 
			// comboBox4
			// 
			this.comboBox4.Items.Add("Time");
			this.comboBox4.Items.Add("Date");
			this.comboBox4.Items.Add("Both");
			this.comboBox4.Items.Add("Nothing");
			this.comboBox4.Items.Add("Battery");
			this.comboBox4.Location = new System.Drawing.Point(68, 141);
			this.comboBox4.Name = "comboBox4";
			this.comboBox4.Size = new System.Drawing.Size(100, 22);
			this.comboBox4.TabIndex = 7;
			// 
			// checkBox6
			// 
			this.checkBox6.Location = new System.Drawing.Point(45, 63);
			this.checkBox6.Name = "checkBox6";
			this.checkBox6.Size = new System.Drawing.Size(24, 23);
			this.checkBox6.TabIndex = 6;
			// 
			// checkBox5
			// 
			this.checkBox5.Location = new System.Drawing.Point(46, 23);
			this.checkBox5.Name = "checkBox5";
			this.checkBox5.Size = new System.Drawing.Size(151, 20);
			this.checkBox5.TabIndex = 5;
			this.checkBox5.Text = "Short Scroll Arrows";
			// 
			// checkBox4
			// 
			this.checkBox4.Location = new System.Drawing.Point(46, 3);
			this.checkBox4.Name = "checkBox4";
			this.checkBox4.Size = new System.Drawing.Size(142, 20);
			this.checkBox4.TabIndex = 4;
			this.checkBox4.Text = "Thin Scroll Bars";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(68, 66);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(152, 56);
			this.label9.Text = "Remove Battery and Com Manager Icons from TODAY";
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(68, 127);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(83, 20);
			this.label8.Text = "Clock Display";
			// 
			// Performance
			// 
			this.Performance.Controls.Add(this.filterCacheLabel);
			this.Performance.Controls.Add(this.fatfsCacheLabel);
			this.Performance.Controls.Add(this.glyphCacheLabel);
			this.Performance.Controls.Add(this.comboBox3);
			this.Performance.Controls.Add(this.comboBox2);
			this.Performance.Controls.Add(this.comboBox1);
			this.Performance.Controls.Add(this.checkBox3);
			this.Performance.Controls.Add(this.checkBox1);
			this.Performance.Location = new System.Drawing.Point(0, 0);
			this.Performance.Name = "Performance";
			this.Performance.Size = new System.Drawing.Size(234, 219);
			this.Performance.Text = "Performance";
			// 
			// filterCacheLabel
			// 
			this.filterCacheLabel.Location = new System.Drawing.Point(69, 171);
			this.filterCacheLabel.Name = "filterCacheLabel";
			this.filterCacheLabel.Size = new System.Drawing.Size(148, 20);
			this.filterCacheLabel.Text = "File System Filter Cache";
			// 
			// fatfsCacheLabel
			// 
			this.fatfsCacheLabel.Location = new System.Drawing.Point(69, 123);
			this.fatfsCacheLabel.Name = "fatfsCacheLabel";
			this.fatfsCacheLabel.Size = new System.Drawing.Size(100, 20);
			this.fatfsCacheLabel.Text = "FATFS Cache";
			// 
			// glyphCacheLabel
			// 
			this.glyphCacheLabel.Location = new System.Drawing.Point(69, 40);
			this.glyphCacheLabel.Name = "glyphCacheLabel";
			this.glyphCacheLabel.Size = new System.Drawing.Size(100, 20);
			this.glyphCacheLabel.Text = "Glyph Cache";
			// 
			// comboBox3
			// 
			this.comboBox3.Items.Add("0");
			this.comboBox3.Items.Add("4096");
			this.comboBox3.Location = new System.Drawing.Point(69, 194);
			this.comboBox3.Name = "comboBox3";
			this.comboBox3.Size = new System.Drawing.Size(100, 22);
			this.comboBox3.TabIndex = 5;
			// 
			// comboBox2
			// 
			this.comboBox2.Items.Add("Auto");
			this.comboBox2.Items.Add("4096");
			this.comboBox2.Location = new System.Drawing.Point(69, 146);
			this.comboBox2.Name = "comboBox2";
			this.comboBox2.Size = new System.Drawing.Size(100, 22);
			this.comboBox2.TabIndex = 4;
			// 
			// comboBox1
			// 
			this.comboBox1.Items.Add("8192");
			this.comboBox1.Items.Add("32768");
			this.comboBox1.Location = new System.Drawing.Point(69, 60);
			this.comboBox1.Name = "comboBox1";
			this.comboBox1.Size = new System.Drawing.Size(100, 22);
			this.comboBox1.TabIndex = 3;
			// 
			// checkBox3
			// 
			this.checkBox3.Location = new System.Drawing.Point(35, 100);
			this.checkBox3.Name = "checkBox3";
			this.checkBox3.Size = new System.Drawing.Size(172, 20);
			this.checkBox3.TabIndex = 1;
			this.checkBox3.Text = "Enable File System Cache";
			this.checkBox3.CheckStateChanged += new System.EventHandler(this.checkBox3_CheckStateChanged);
			// 
			// checkBox1
			// 
			this.checkBox1.Location = new System.Drawing.Point(35, 3);
			this.checkBox1.Name = "checkBox1";
			this.checkBox1.Size = new System.Drawing.Size(172, 20);
			this.checkBox1.TabIndex = 0;
			this.checkBox1.Text = "Disable Menu Animations";
			// 
			// Pocket_IE
			// 
			this.Pocket_IE.Controls.Add(this.comboBox7);
			this.Pocket_IE.Controls.Add(this.checkBox7);
			this.Pocket_IE.Controls.Add(this.label17);
			this.Pocket_IE.Controls.Add(this.label13);
			this.Pocket_IE.Controls.Add(this.label10);
			this.Pocket_IE.Location = new System.Drawing.Point(0, 0);
			this.Pocket_IE.Name = "Pocket_IE";
			this.Pocket_IE.Size = new System.Drawing.Size(234, 219);
			this.Pocket_IE.Text = "Pocket IE";
			// 
			// comboBox7
			// 
			this.comboBox7.Items.Add("Main Memory");
			this.comboBox7.Items.Add("SD Card");
			this.comboBox7.Location = new System.Drawing.Point(43, 26);
			this.comboBox7.Name = "comboBox7";
			this.comboBox7.Size = new System.Drawing.Size(100, 22);
			this.comboBox7.TabIndex = 4;
			// 
			// checkBox7
			// 
			this.checkBox7.Location = new System.Drawing.Point(32, 107);
			this.checkBox7.Name = "checkBox7";
			this.checkBox7.Size = new System.Drawing.Size(22, 20);
			this.checkBox7.TabIndex = 3;
			// 
			// label17
			// 
			this.label17.Location = new System.Drawing.Point(72, 107);
			this.label17.Name = "label17";
			this.label17.Size = new System.Drawing.Size(148, 49);
			this.label17.Text = "Navigate with D-pad (does not jump between hyperlinks)";
			// 
			// label13
			// 
			this.label13.Location = new System.Drawing.Point(32, 4);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(127, 19);
			this.label13.Text = "Temp Pocket IE Files";
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(43, 51);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(177, 35);
			this.label10.Text = "Ensure Pocket IE is not running when you change this!";
			// 
			// Phone
			// 
			this.Phone.Controls.Add(this.checkBox2);
			this.Phone.Controls.Add(this.checkBox8);
			this.Phone.Controls.Add(this.checkBox9);
			this.Phone.Controls.Add(this.checkBox10);
			this.Phone.Location = new System.Drawing.Point(0, 0);
			this.Phone.Name = "Phone";
			this.Phone.Size = new System.Drawing.Size(234, 219);
			this.Phone.Text = "Phone";
			// 
			// checkBox2
			// 
			this.checkBox2.Location = new System.Drawing.Point(3, 15);
			this.checkBox2.Name = "checkBox2";
			this.checkBox2.Size = new System.Drawing.Size(217, 20);
			this.checkBox2.TabIndex = 4;
			this.checkBox2.Text = "Time Zone Tab in Phone Settings";
			// 
			// checkBox8
			// 
			this.checkBox8.Location = new System.Drawing.Point(3, 35);
			this.checkBox8.Name = "checkBox8";
			this.checkBox8.Size = new System.Drawing.Size(214, 20);
			this.checkBox8.TabIndex = 3;
			this.checkBox8.Text = "3G Video Dialer";
			// 
			// checkBox9
			// 
			this.checkBox9.Location = new System.Drawing.Point(3, 55);
			this.checkBox9.Name = "checkBox9";
			this.checkBox9.Size = new System.Drawing.Size(221, 20);
			this.checkBox9.TabIndex = 2;
			this.checkBox9.Text = "Enable DTMF Support";
			// 
			// checkBox10
			// 
			this.checkBox10.Location = new System.Drawing.Point(3, 75);
			this.checkBox10.Name = "checkBox10";
			this.checkBox10.Size = new System.Drawing.Size(224, 20);
			this.checkBox10.TabIndex = 1;
			this.checkBox10.Text = "Disable Change in-call Volume Beep";
			// 
			// Comms
			// 
			this.Comms.Controls.Add(this.textBox4);
			this.Comms.Controls.Add(this.listBox1);
			this.Comms.Controls.Add(this.comboBox9);
			this.Comms.Controls.Add(this.label27);
			this.Comms.Controls.Add(this.checkBox15);
			this.Comms.Controls.Add(this.checkBox14);
			this.Comms.Controls.Add(this.checkBox13);
			this.Comms.Controls.Add(this.checkBox12);
			this.Comms.Controls.Add(this.checkBox11);
			this.Comms.Controls.Add(this.label23);
			this.Comms.Location = new System.Drawing.Point(0, 0);
			this.Comms.Name = "Comms";
			this.Comms.Size = new System.Drawing.Size(234, 219);
			this.Comms.Text = "Comms";
			// 
			// textBox4
			// 
			this.textBox4.Location = new System.Drawing.Point(102, 93);
			this.textBox4.Name = "textBox4";
			this.textBox4.Size = new System.Drawing.Size(100, 21);
			this.textBox4.TabIndex = 17;
			this.textBox4.Text = "Enter Name...";
			// 
			// listBox1
			// 
			this.listBox1.Location = new System.Drawing.Point(39, 43);
			this.listBox1.Name = "listBox1";
			this.listBox1.Size = new System.Drawing.Size(181, 30);
			this.listBox1.TabIndex = 16;
			// 
			// comboBox9
			// 
			this.comboBox9.Items.Add("30");
			this.comboBox9.Items.Add("40");
			this.comboBox9.Items.Add("48");
			this.comboBox9.Items.Add("58");
			this.comboBox9.Location = new System.Drawing.Point(91, 153);
			this.comboBox9.Name = "comboBox9";
			this.comboBox9.Size = new System.Drawing.Size(91, 22);
			this.comboBox9.TabIndex = 13;
			// 
			// label27
			// 
			this.label27.Location = new System.Drawing.Point(39, 156);
			this.label27.Name = "label27";
			this.label27.Size = new System.Drawing.Size(46, 20);
			this.label27.Text = "Bitpool";
			// 
			// checkBox15
			// 
			this.checkBox15.Location = new System.Drawing.Point(15, 73);
			this.checkBox15.Name = "checkBox15";
			this.checkBox15.Size = new System.Drawing.Size(205, 20);
			this.checkBox15.TabIndex = 11;
			this.checkBox15.Text = "Disable SMS Sent Notifier";
			// 
			// checkBox14
			// 
			this.checkBox14.Location = new System.Drawing.Point(15, 133);
			this.checkBox14.Name = "checkBox14";
			this.checkBox14.Size = new System.Drawing.Size(205, 20);
			this.checkBox14.TabIndex = 10;
			this.checkBox14.Text = "Improve A2DP Sound";
			// 
			// checkBox13
			// 
			this.checkBox13.Location = new System.Drawing.Point(15, 114);
			this.checkBox13.Name = "checkBox13";
			this.checkBox13.Size = new System.Drawing.Size(205, 19);
			this.checkBox13.TabIndex = 9;
			this.checkBox13.Text = "Enable Rx Files over BT/IrDA";
			// 
			// checkBox12
			// 
			this.checkBox12.Location = new System.Drawing.Point(15, 3);
			this.checkBox12.Name = "checkBox12";
			this.checkBox12.Size = new System.Drawing.Size(205, 20);
			this.checkBox12.TabIndex = 8;
			this.checkBox12.Text = "GRPS/3G Disconnect and Timer";
			// 
			// checkBox11
			// 
			this.checkBox11.Location = new System.Drawing.Point(15, 23);
			this.checkBox11.Name = "checkBox11";
			this.checkBox11.Size = new System.Drawing.Size(205, 20);
			this.checkBox11.TabIndex = 7;
			this.checkBox11.Text = "Connection always ON";
			this.checkBox11.CheckStateChanged += new System.EventHandler(this.checkBox11_CheckStateChanged);
			// 
			// label23
			// 
			this.label23.Location = new System.Drawing.Point(39, 96);
			this.label23.Name = "label23";
			this.label23.Size = new System.Drawing.Size(57, 20);
			this.label23.Text = "BT Name";
			// 
			// Keyboard
			// 
			this.Keyboard.Controls.Add(this.label4);
			this.Keyboard.Controls.Add(this.KBLayoutComboBox);
			this.Keyboard.Location = new System.Drawing.Point(0, 0);
			this.Keyboard.Name = "Keyboard";
			this.Keyboard.Size = new System.Drawing.Size(234, 219);
			this.Keyboard.Text = "Keyboard";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(64, 53);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(115, 20);
			this.label4.Text = "Keyboard Layout:";
			// 
			// KBLayoutComboBox
			// 
			this.KBLayoutComboBox.Items.Add("Chinese");
			this.KBLayoutComboBox.Items.Add("Cingular");
			this.KBLayoutComboBox.Items.Add("English");
			this.KBLayoutComboBox.Items.Add("German");
			this.KBLayoutComboBox.Items.Add("Japanese");
			this.KBLayoutComboBox.Items.Add("Spanish");
			this.KBLayoutComboBox.Location = new System.Drawing.Point(64, 76);
			this.KBLayoutComboBox.Name = "KBLayoutComboBox";
			this.KBLayoutComboBox.Size = new System.Drawing.Size(100, 22);
			this.KBLayoutComboBox.TabIndex = 0;
			// 
			// misc
			// 
			this.misc.Controls.Add(this.CBSimContacts);
			this.misc.Controls.Add(this.button3);
			this.misc.Controls.Add(this.button2);
			this.misc.Controls.Add(this.checkBox16);
			this.misc.Controls.Add(this.checkBox18);
			this.misc.Controls.Add(this.label21);
			this.misc.Location = new System.Drawing.Point(0, 0);
			this.misc.Name = "misc";
			this.misc.Size = new System.Drawing.Size(234, 219);
			this.misc.Text = "Misc";
			// 
			// button3
			// 
			this.button3.Location = new System.Drawing.Point(73, 168);
			this.button3.Name = "button3";
			this.button3.Size = new System.Drawing.Size(90, 20);
			this.button3.TabIndex = 6;
			this.button3.Text = "HSDPA OFF";
			this.button3.Click += new System.EventHandler(this.button3_Click);
			// 
			// button2
			// 
			this.button2.Location = new System.Drawing.Point(73, 142);
			this.button2.Name = "button2";
			this.button2.Size = new System.Drawing.Size(90, 20);
			this.button2.TabIndex = 5;
			this.button2.Text = "HSDPA ON";
			this.button2.Click += new System.EventHandler(this.button2_Click);
			// 
			// checkBox16
			// 
			this.checkBox16.Location = new System.Drawing.Point(16, 38);
			this.checkBox16.Name = "checkBox16";
			this.checkBox16.Size = new System.Drawing.Size(164, 20);
			this.checkBox16.TabIndex = 3;
			this.checkBox16.Text = "Disable Security Warning";
			// 
			// checkBox18
			// 
			this.checkBox18.Location = new System.Drawing.Point(16, 58);
			this.checkBox18.Name = "checkBox18";
			this.checkBox18.Size = new System.Drawing.Size(215, 23);
			this.checkBox18.TabIndex = 1;
			this.checkBox18.Text = "Mount and Unlock Extended ROM";
			// 
			// label21
			// 
			this.label21.Location = new System.Drawing.Point(46, 81);
			this.label21.Name = "label21";
			this.label21.Size = new System.Drawing.Size(134, 40);
			this.label21.Text = "Must be SuperCID or use Kestrel's Method";
			// 
			// label1
			// 
			this.label1.ForeColor = System.Drawing.Color.Blue;
			this.label1.Location = new System.Drawing.Point(3, 3);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(115, 17);
			this.label1.Text = "HTCustom";
			// 
			// button1
			// 
			this.button1.Location = new System.Drawing.Point(103, 0);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(64, 20);
			this.button1.TabIndex = 3;
			this.button1.Text = "Save";
			this.button1.Click += new System.EventHandler(this.button1_Click_1);
			// 
			// button4
			// 
			this.button4.Location = new System.Drawing.Point(173, 0);
			this.button4.Name = "button4";
			this.button4.Size = new System.Drawing.Size(64, 20);
			this.button4.TabIndex = 6;
			this.button4.Text = "Exit";
			this.button4.Click += new System.EventHandler(this.button4_Click);
			// 
			// CBSimContacts
			// 
			this.CBSimContacts.Location = new System.Drawing.Point(16, 18);
			this.CBSimContacts.Name = "CBSimContacts";
			this.CBSimContacts.Size = new System.Drawing.Size(148, 20);
			this.CBSimContacts.TabIndex = 8;
			this.CBSimContacts.Text = "Show SIM Contacts";
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "Load XML";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(7, 168);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(83, 32);
			this.label5.Text = "Source can be found at:";
			// 
			// GoogleCB
			// 
			this.GoogleCB.Location = new System.Drawing.Point(46, 43);
			this.GoogleCB.Name = "GoogleCB";
			this.GoogleCB.Size = new System.Drawing.Size(151, 20);
			this.GoogleCB.TabIndex = 10;
			this.GoogleCB.Text = "Live Searches Google";
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(0, 0);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(234, 39);
			// 
			// Form1
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.button4);
			this.Controls.Add(this.button1);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.panel1);
			this.Menu = this.mainMenu1;
			this.Name = "Form1";
			this.Text = "HTCustom v1.0";
			this.Load += new System.EventHandler(this.Form1_Load);
			this.panel1.ResumeLayout(false);
			this.tabControl2.ResumeLayout(false);
			this.About.ResumeLayout(false);
			this.UI.ResumeLayout(false);
			this.Performance.ResumeLayout(false);
			this.Pocket_IE.ResumeLayout(false);
			this.Phone.ResumeLayout(false);
			this.Comms.ResumeLayout(false);
			this.Keyboard.ResumeLayout(false);
			this.misc.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
