/*
 * Runs the second step of a setup wizard, which looks for a GPS on the device's Bluetooth serial
 * ports. Loading the form starts a worker thread that lists the ports, collects the Bluetooth port
 * numbers and asks the NMEA port finder to probe them. Each attempt is reported to the status
 * label and progress bar through invoker. The finder's result goes to discoveryComplete, which
 * stores the GPS port or asks the user how to go on, then leaves via Back or Next. WizardOption,
 * Discovered and ManuallyConfigure tell the caller the outcome.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

using PelnolorLib.Helpers;

namespace Velmetor.Wizard
{
	public class GPSWizardForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ProgressBar progressBar1;
		private System.Windows.Forms.Label statusLabel;

		private ControlInvoker invoker;
		private System.Windows.Forms.Button retryButton;
		private System.Threading.Thread thread;
		public bool Discovered = false;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem backMenuItem;
		private System.Windows.Forms.MenuItem nextMenuItem;
		public bool ManuallyConfigure = false;
		private System.Windows.Forms.Label label5;
		public WizardOption WizardOption = WizardOption.Back;
		/// <summary>
		/// Set only by the Back and Next handlers; OnClosing cancels any other close.
		/// </summary>
		private bool reallyClose = false;

		private PelnolorLib.VelmetorAPI api;

		public GPSWizardForm(PelnolorLib.VelmetorAPI api)
		{
			InitializeComponent();

			// Built from this form and the constructing thread; the worker thread updates controls
			// only through it.
			invoker = new ControlInvoker(this, Thread.CurrentThread);
			this.api = api;
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);

			// DoEvents processes pending messages so the form can paint before the search thread
			// starts.
			Application.DoEvents();


			startDiscovery();
			
		}

		private void startDiscovery()
		{	
			// Navigation and retry stay disabled until discoveryComplete finds no GPS and the user
			// declines manual setup.
			retryButton.Enabled = false;
			nextMenuItem.Enabled = false;
			backMenuItem.Enabled = false;
			

			thread = new Thread(new ThreadStart(discoverThread));
			thread.Start();
		}


		private void discoverThread()
		{
			NmeaParser.PortFinder finder = new NmeaParser.PortFinder();
			finder.OnTryingPort += new NmeaParser.PortFinder.TryingPortEventHandler(finder_OnTryingPort);

			ArrayList ports = PortHelper.ListPorts();

			string btports = ""; 

			// only do BT for now.
			foreach (ComPortDetails pd in ports)
			{
				// A Bluetooth serial port's driver is BTOBSerial; the character at index 3 of its
				// name "COMn:" is its port number n, tried first.
				if (pd.Description == "BTOBSerial")
				{
					// For example, "COM5:" and "COM8:" both on BTOBSerial give btports "58".
					btports += pd.Name.Substring(3,1);
				}
			}

			// GetPort runs on this worker thread and returns an int. discoveryComplete treats that
			// int as none found when it is -1.
			invoker.Invoke(new MethodCallInvoker(discoveryComplete),
				new object[] {finder.GetPort(btports)});
		}

		private void discoveryComplete(object[] args)
		{
			invoker.Invoke(new MethodCallInvoker(updateStatusLabel),
				new object[] {"Finished"});
			
			// 10 equals the bar's Maximum, so the bar shows full.
			invoker.Invoke(new MethodCallInvoker(updateProgressBar),
				new object[] {10});
			int port = (int)args[0];
			if (port == -1)
			{
				Discovered = false;
				DialogResult result = MessageBox.Show("Do you have a GPS (or plan to have one)?",
					"GPS Finder",
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Question,
					MessageBoxDefaultButton.Button1);
				if (result == DialogResult.No)
				{
					// Answering No records "NO GPS", the same name the port settings form lists
					// first, and moves on without manual setup.
					api.Settings.GPSPort = "NO GPS";
					ManuallyConfigure = false;
					nextMenuItem_Click(null, null);
					return;
				}

				result = MessageBox.Show("Could not find a GPS automatically, would you like to manually configure?", 
					"GPS Finder", 
					MessageBoxButtons.YesNo, 
					MessageBoxIcon.Question, 
					MessageBoxDefaultButton.Button1);
				
				if (result == DialogResult.Yes)
				{
					this.ManuallyConfigure = true;
					nextMenuItem_Click(null, null);
					return;

				}
				
			}
			else
			{
				// For example, port 4 is stored as "COM4:".
				api.Settings.GPSPort = "COM" + port + ":";
				
				MessageBox.Show("GPS on COM" + port + ": discovered sucessfully");
				Discovered = true;
				ManuallyConfigure = false;
				nextMenuItem_Click(null, null);
				return;

				
			}


			// Reached only when the user wants a GPS but declines manual configuration; the user
			// can then retry or navigate.
			nextMenuItem.Enabled = true;
			this.retryButton.Enabled = true;
			backMenuItem.Enabled = true;
			
		}

		

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.progressBar1 = new System.Windows.Forms.ProgressBar();
			this.statusLabel = new System.Windows.Forms.Label();
			this.retryButton = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.backMenuItem = new System.Windows.Forms.MenuItem();
			this.nextMenuItem = new System.Windows.Forms.MenuItem();
			this.label5 = new System.Windows.Forms.Label();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 60);
			this.label1.Size = new System.Drawing.Size(208, 37);
			this.label1.Text = "Please wait while Velmetor searches for your GPS device...";
			// 
			// progressBar1
			// 
			this.progressBar1.Location = new System.Drawing.Point(16, 126);
			this.progressBar1.Maximum = 10;
			this.progressBar1.Size = new System.Drawing.Size(208, 20);
			// 
			// statusLabel
			// 
			this.statusLabel.Location = new System.Drawing.Point(16, 103);
			this.statusLabel.Size = new System.Drawing.Size(100, 20);
			this.statusLabel.Text = "Initializing...";
			// 
			// retryButton
			// 
			this.retryButton.Enabled = false;
			this.retryButton.Location = new System.Drawing.Point(16, 153);
			this.retryButton.Size = new System.Drawing.Size(72, 20);
			this.retryButton.Text = "Retry";
			this.retryButton.Click += new System.EventHandler(this.retryButton_Click);
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
			this.label2.ForeColor = System.Drawing.SystemColors.ActiveCaption;
			this.label2.Location = new System.Drawing.Point(16, 4);
			this.label2.Size = new System.Drawing.Size(208, 20);
			this.label2.Text = "Setup Wizard (2/6)";
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.backMenuItem);
			this.mainMenu1.MenuItems.Add(this.nextMenuItem);
			// 
			// backMenuItem
			// 
			this.backMenuItem.Text = "Back";
			this.backMenuItem.Click += new System.EventHandler(this.backMenuItem_Click);
			// 
			// nextMenuItem
			// 
			this.nextMenuItem.Text = "Next";
			this.nextMenuItem.Click += new System.EventHandler(this.nextMenuItem_Click);
			// 
			// label5
			// 
			this.label5.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.label5.Location = new System.Drawing.Point(3, 30);
			this.label5.Size = new System.Drawing.Size(221, 20);
			this.label5.Text = "GPS auto configuration";
			// 
			// GPSWizardForm
			// 
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.ControlBox = false;
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.retryButton);
			this.Controls.Add(this.statusLabel);
			this.Controls.Add(this.progressBar1);
			this.Controls.Add(this.label1);
			this.Menu = this.mainMenu1;
			this.Text = "Velmetor";

		}
		#endregion
	

		#region NmeaParser event handlers

		private void finder_OnTryingPort(string portName, int attempt)
		{
			invoker.Invoke(new MethodCallInvoker(updateStatusLabel),
				new object[] {"Trying " + portName + "..."});
			
			invoker.Invoke(new MethodCallInvoker(updateProgressBar),
				new object[] {attempt});
		}		
		#endregion

		#region Callback methods

		private void updateProgressBar(object[] args)
		{
			// Attempt numbers from the finder are shown directly as the progress value, on the
			// bar's 0 to 10 scale.
			this.progressBar1.Value = (int)args[0];
		}

		private void updateStatusLabel(object[] args)
		{	
			this.statusLabel.Text = (string)args[0];
		}

		#endregion

		private void retryButton_Click(object sender, System.EventArgs e)
		{
			startDiscovery();
		}

		private void backMenuItem_Click(object sender, System.EventArgs e)
		{
			this.WizardOption = WizardOption.Back;
			this.reallyClose = true;
			this.Close();

		}

		private void nextMenuItem_Click(object sender, System.EventArgs e)
		{
			WizardOption = WizardOption.Next;
			reallyClose = true;
			Close();
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			// ControlBox is off, and any close not set up by Back or Next is cancelled.
			e.Cancel = !reallyClose;
			base.OnClosing (e);
		}
	}
}
