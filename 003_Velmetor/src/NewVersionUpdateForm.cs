/*
 * Dialog offering to download an update of a given byte size, or to put off the reminder. Download
 * sets Result to 1. Any entry under the reminder menu writes the next check date and the startup
 * flag to Settings, sets Result to 0 and closes. Callers read Result once the form has closed.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using PelnolorLib;

namespace Velmetor
{
    /// <summary>
    /// Offers to download a new version or to be reminded later.
    /// </summary>
    public class NewVersionUpdateForm : System.Windows.Forms.Form
    {
        private MainMenu mainMenu;
        private MenuItem downloadMenuItem;
        private MenuItem remindMenuItem;
        private MenuItem neverMenuItem;
        private MenuItem onNextRun;
        private MenuItem day1MenuItem;
        private MenuItem day7MenuItem;
        private MenuItem day30MenuItem;
        private Label versionLabel;
        /// <summary>
        /// 1 means download and 0 means postponed. If the form is closed any other way, Result
        /// keeps its default of 0, the same as a postponement.
        /// </summary>
        public int Result;

        public NewVersionUpdateForm(long updateSize)
        {
            
            //
            // Required for Windows Form Designer support
            //

            InitializeComponent();

            // This must follow InitializeComponent, because the reminder submenu items only exist
            // after it runs. Each of the five items shares the handler mi_Click.
            foreach (MenuItem menuItem in remindMenuItem.MenuItems)
                menuItem.Click += new EventHandler(mi_Click);

            // Bytes are converted to megabytes and shown with two decimals. For example, 5242880
            // bytes gives 5.0, which displays as "5.00".
            double numMB = updateSize / 1024.0 / 1024.0;
            string numString = String.Format("{0:n2}", numMB);
            versionLabel.Text = "A new version of Velmetor is available. The update is "+numString+" megabytes. Would you like to download it now?";

            if (VelmetorAPI.Platform == Platform.WindowsMobile)
                PelnolorLib.Helpers.Tools.SetFontsSP(this);
            
        }

        private void mi_Click(object sender, EventArgs e)
        {
            MenuItem menuItem = (MenuItem)sender;
            DateTime oneDayAgo = DateTime.Now - new TimeSpan(1, 0, 0, 0);

            // The match is on the lower-cased menu text. "never" and "on next run" are handled by
            // name. Any other text must start with a whole number of days: "7 days" splits to "7",
            // and the next check becomes now plus 7 days. Renaming a menu item changes this
            // behaviour, and int.Parse throws if the first word is not a number.
            switch (menuItem.Text.ToLower())
            {
                case "never":
                    // Both of these cases set the check date to a day in the past. Only the
                    // startup flag tells them apart: false for Never, true for On next run.
                    Settings.NextVersionCheckDate = oneDayAgo;
                    Settings.CheckForNewVersionAtStartup = false;
                    break;
                case "on next run":
                    Settings.NextVersionCheckDate = oneDayAgo;
                    Settings.CheckForNewVersionAtStartup = true;
                    break;
                default:
                    Settings.CheckForNewVersionAtStartup = true;
                    string[] words = menuItem.Text.Split(' ');
                    int numDays = int.Parse(words[0]);
                    Settings.NextVersionCheckDate = DateTime.Now + new TimeSpan(numDays, 0, 0, 0);
                    break;
            }
            this.Result = 0;
            this.Close();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mainMenu = new System.Windows.Forms.MainMenu();
            this.downloadMenuItem = new System.Windows.Forms.MenuItem();
            this.remindMenuItem = new System.Windows.Forms.MenuItem();
            this.day1MenuItem = new System.Windows.Forms.MenuItem();
            this.day7MenuItem = new System.Windows.Forms.MenuItem();
            this.day30MenuItem = new System.Windows.Forms.MenuItem();
            this.onNextRun = new System.Windows.Forms.MenuItem();
            this.neverMenuItem = new System.Windows.Forms.MenuItem();
            this.versionLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // mainMenu
            // 
            this.mainMenu.MenuItems.Add(this.downloadMenuItem);
            this.mainMenu.MenuItems.Add(this.remindMenuItem);
            // 
            // downloadMenuItem
            // 
            this.downloadMenuItem.Text = "Download";
            this.downloadMenuItem.Click += new System.EventHandler(this.downloadMenuItem_Click);
            // 
            // remindMenuItem
            // 
            this.remindMenuItem.MenuItems.Add(this.day1MenuItem);
            this.remindMenuItem.MenuItems.Add(this.day7MenuItem);
            this.remindMenuItem.MenuItems.Add(this.day30MenuItem);
            this.remindMenuItem.MenuItems.Add(this.onNextRun);
            this.remindMenuItem.MenuItems.Add(this.neverMenuItem);
            this.remindMenuItem.Text = "Remind me in";
            // 
            // day1MenuItem
            // 
            this.day1MenuItem.Text = "1 day";
            // 
            // day7MenuItem
            // 
            this.day7MenuItem.Text = "7 days";
            // 
            // day30MenuItem
            // 
            this.day30MenuItem.Text = "30 days";
            // 
            // onNextRun
            // 
            this.onNextRun.Text = "On next run";
            // 
            // neverMenuItem
            // 
            this.neverMenuItem.Text = "Never";
            // 
            // versionLabel
            // 
            this.versionLabel.Location = new System.Drawing.Point(3, 13);
            this.versionLabel.Name = "versionLabel";
            this.versionLabel.Size = new System.Drawing.Size(170, 151);
            this.versionLabel.Text = "A new version of Velmetor is available, what would you like to do?";
            this.versionLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // NewVersionUpdateForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 266);
            this.Controls.Add(this.versionLabel);
            this.Menu = this.mainMenu;
            this.Name = "NewVersionUpdateForm";
            this.Text = "New Version";
            this.Load += new System.EventHandler(this.NewVersionUpdateForm_Load);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.NewVersionUpdateForm_Closing);
            this.ResumeLayout(false);

        }
        #endregion

        private void downloadMenuItem_Click(object sender, EventArgs e)
        {
            this.Result = 1;
            this.Close();
        }

        private void NewVersionUpdateForm_Load(object sender, EventArgs e)
        {

        }

        private void NewVersionUpdateForm_Closing(object sender, CancelEventArgs e)
        {

        }
    }
}
