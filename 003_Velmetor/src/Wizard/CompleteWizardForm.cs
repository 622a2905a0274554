/*
 * Final page of the setup wizard. Back or Finish sets WizardOption and closes the form, and every
 * other attempt to close it is cancelled. DoSync reports the sync checkbox, which starts checked.
 * For a SQLite database the checkbox is hidden and unchecked, so DoSync is false there.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Velmetor.Wizard
{
    public class CompleteWizardForm : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox syncCheckBox;
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.MenuItem backMenuItem;
        private System.Windows.Forms.MenuItem finishMenuItem;
        private System.Windows.Forms.Label label2;
        public WizardOption WizardOption;
        private System.Windows.Forms.Label syncLabel;
        /// <summary>
        /// OnClosing cancels every close unless one of the menu handlers has set this flag first.
        /// </summary>
        private bool reallyClose;
        private PelnolorLib.VelmetorAPI api;

        public bool DoSync
        {
            get
            {
                return syncCheckBox.Checked;
            }
        }

        public CompleteWizardForm(PelnolorLib.VelmetorAPI api)
        {
            this.api = api;
            InitializeComponent();
            if (api.Settings.DatabaseType == PelnolorLib.DatabaseTypes.SQLite)
            {
                // Hiding the checkbox alone would leave it checked from the designer. Unchecking
                // it as well makes DoSync return false.
                syncCheckBox.Visible = false;
                syncCheckBox.Checked = false;
                syncLabel.Visible = false;
            }
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.syncCheckBox = new System.Windows.Forms.CheckBox();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.backMenuItem = new System.Windows.Forms.MenuItem();
            this.finishMenuItem = new System.Windows.Forms.MenuItem();
            this.label2 = new System.Windows.Forms.Label();
            this.syncLabel = new System.Windows.Forms.Label();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 37);
            this.label1.Size = new System.Drawing.Size(216, 83);
            this.label1.Text = "Velmetor is now ready to use.\r\n\r\nSettings can be amended by clicking Configuratio" +
                                "n in the Tools menu, or you can run the wizard again.";
            // 
            // syncCheckBox
            // 
            this.syncCheckBox.Checked = true;
            this.syncCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.syncCheckBox.Location = new System.Drawing.Point(65, 218);
            this.syncCheckBox.Size = new System.Drawing.Size(100, 20);
            this.syncCheckBox.Text = "Synchronize";
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.backMenuItem);
            this.mainMenu1.MenuItems.Add(this.finishMenuItem);
            // 
            // backMenuItem
            // 
            this.backMenuItem.Text = "Back";
            this.backMenuItem.Click += new System.EventHandler(this.backMenuItem_Click);
            // 
            // finishMenuItem
            // 
            this.finishMenuItem.Text = "Finish";
            this.finishMenuItem.Click += new System.EventHandler(this.finishMenuItem_Click);
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.label2.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label2.Location = new System.Drawing.Point(16, 4);
            this.label2.Size = new System.Drawing.Size(208, 20);
            this.label2.Text = "Setup Wizard (6/6)";
            // 
            // syncLabel
            // 
            this.syncLabel.Location = new System.Drawing.Point(8, 120);
            this.syncLabel.Size = new System.Drawing.Size(229, 95);
            this.syncLabel.Text = "We strongly recommend synchronizing with the Velmetor server now to retrieve locat" +
                                "ion information for your area.\r\n\r\nTo do this simply leave the box below checke" +
                                "d.";
            // 
            // CompleteWizardForm
            // 
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.ControlBox = false;
            this.Controls.Add(this.syncLabel);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.syncCheckBox);
            this.Controls.Add(this.label1);
            this.Menu = this.mainMenu1;
            this.Text = "Velmetor";

        }

        private void backMenuItem_Click(object sender, System.EventArgs e)
        {
            // WizardOption and reallyClose must both be set before Close. OnClosing reads the
            // flag, and the caller reads WizardOption after the form closes.
            WizardOption = WizardOption.Back;
            reallyClose = true;
            this.Close();
        }

        private void finishMenuItem_Click(object sender, System.EventArgs e)
        {
            WizardOption = WizardOption.Next;
            reallyClose = true;
            this.Close();
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            // Any close that did not come from Back or Finish is cancelled, so the form stays
            // open.
            e.Cancel = !reallyClose;
            base.OnClosing(e);                        
        }

    }
}
