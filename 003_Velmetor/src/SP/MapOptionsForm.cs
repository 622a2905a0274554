/*
 * Lets the user set the map tile cache size in MB, its storage location (main memory or a storage
 * card) and whether top tiles are saved. On load the controls are filled from Settings. On closing
 * the values are written back and applied to the map's tile cache. When the location changes, the
 * user is asked whether to copy the cached files; the cache is then moved and the map is pointed
 * at the new path. Cancel keeps the old location.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PelnolorLib;
using PelnolorLib.Mapping;
using PelnolorLib.Helpers;

namespace Velmetor.SP
{
	public class MapOptionsForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ComboBox tileCacheComboBox;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.CheckBox saveTopTilesCheckBox;
		private System.Windows.Forms.MenuItem doneMenuItem;
		private System.Windows.Forms.MainMenu mainMenu1;
		private PelnolorLib.VelmetorAPI api;
		private System.Windows.Forms.ComboBox locationComboBox;
		private System.Windows.Forms.Label label2;
		private PelnolorLib.Mapping.Map map;

		public MapOptionsForm(PelnolorLib.VelmetorAPI api, PelnolorLib.Mapping.Map map)
		{
			//
			// Required for Windows Form Designer support
			//
			this.api = api;
			this.map = map;
			InitializeComponent();
			Tools.SetFontsSP(this);
			// This runs after the fonts are set, so the controls are rescaled with the sizes they
			// were created with.
			if (this.Width != 176)
				Scaler.ResizeForVGA(this.Controls);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.doneMenuItem = new System.Windows.Forms.MenuItem();
			this.tileCacheComboBox = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.saveTopTilesCheckBox = new System.Windows.Forms.CheckBox();
			this.locationComboBox = new System.Windows.Forms.ComboBox();
			this.label2 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.doneMenuItem);
			// 
			// doneMenuItem
			// 
			this.doneMenuItem.Text = "Done";
			this.doneMenuItem.Click += new System.EventHandler(this.doneMenuItem_Click);
			// 
			// tileCacheComboBox
			// 
			this.tileCacheComboBox.Location = new System.Drawing.Point(106, 8);
			this.tileCacheComboBox.Name = "tileCacheComboBox";
			this.tileCacheComboBox.Size = new System.Drawing.Size(65, 22);
			this.tileCacheComboBox.TabIndex = 2;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(3, 10);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(97, 20);
			this.label1.Text = "Tile Cache (MB):";
			// 
			// saveTopTilesCheckBox
			// 
			this.saveTopTilesCheckBox.Location = new System.Drawing.Point(31, 65);
			this.saveTopTilesCheckBox.Name = "saveTopTilesCheckBox";
			this.saveTopTilesCheckBox.Size = new System.Drawing.Size(117, 22);
			this.saveTopTilesCheckBox.TabIndex = 4;
			this.saveTopTilesCheckBox.Text = "Save top tiles";
			// 
			// locationComboBox
			// 
			this.locationComboBox.Location = new System.Drawing.Point(76, 37);
			this.locationComboBox.Name = "locationComboBox";
			this.locationComboBox.Size = new System.Drawing.Size(95, 22);
			this.locationComboBox.TabIndex = 3;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(3, 39);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(67, 20);
			this.label2.Text = "Location:";
			this.label2.ParentChanged += new System.EventHandler(this.label2_ParentChanged);
			// 
			// MapOptionsForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(240, 266);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.tileCacheComboBox);
			this.Controls.Add(this.locationComboBox);
			this.Controls.Add(this.saveTopTilesCheckBox);
			this.Menu = this.mainMenu1;
			this.Name = "MapOptionsForm";
			this.Text = "Velmetor";
			this.Load += new System.EventHandler(this.MapOptionsForm_Load);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.MapOptionsForm_Closing);
			this.ResumeLayout(false);

		}
		#endregion

		private void doneMenuItem_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void MapOptionsForm_Load(object sender, System.EventArgs e)
		{
			saveTopTilesCheckBox.Checked = Settings.SaveTopTiles;

			tileCacheComboBox.Items.Clear();
			int[] allowed = Tools.GetAllowedTileSizes();
			foreach (int i in allowed)
			{
				tileCacheComboBox.Items.Add(i);
			}
			// The items are boxed ints, so a stored size is matched by value. A stored size that
			// is not in the allowed list leaves nothing selected.
			tileCacheComboBox.SelectedItem = Settings.TileCacheMB;

			// Index 0 is always main memory and card i is at index i + 1. This holds only if
			// GetStorageCardNames and GetStorageCardDirectories list the cards in the same order.
			locationComboBox.Items.Add("Main Memory");
			string[] cardNames = Tools.GetStorageCardNames();
			foreach (string s in cardNames)
			{
				locationComboBox.Items.Add(s);
			}

			string loc = Settings.TileCacheLocation;
			if (loc == null || loc == "")
			{
				loc = Tools.LocateTileCache();
			}
			if (loc != null && loc != "")
			{
				// Paths are compared as lowercase strings. If no entry matches, the location box
				// stays unselected at index -1, and Closing then leaves the location unchanged.
				if (loc == "\\program files\\velmetor\\temp")
				{
					locationComboBox.SelectedIndex = 0;
					return;
				}
				string[] cardDirs = Tools.GetStorageCardDirectories();
				for (int i = 0; i < cardDirs.Length; i++)
				{
					string d = cardDirs[i];
					// A card directory of "\Storage Card" gives "\storage card\program
					// files\velmetor\temp".
					if (d.ToLower() + "\\program files\\velmetor\\temp" == loc)
					{
						locationComboBox.SelectedIndex = i + 1;
						return;
					}
				}
			}
		}

		private void MapOptionsForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			Settings.SaveTopTiles = saveTopTilesCheckBox.Checked;
			// With no tile size selected (a stored size that is not allowed), the stored size stays.
			if (tileCacheComboBox.SelectedItem != null)
				Settings.TileCacheMB = (int)tileCacheComboBox.SelectedItem;
			// The file limit is 100 per MB, so a 5 MB setting allows 500 cached files.
			map.mapTiles.tileCache.MaxCachedFiles = 100 * Settings.TileCacheMB;
			map.mapTiles.tileCache.SaveTopTiles = Settings.SaveTopTiles;
			string oldCacheLoc = null;
			string newCacheLoc = null;
			// With no stored location the cache is where the load found it.
			string cacheLoc = Settings.TileCacheLocation != "" ? Settings.TileCacheLocation : Tools.LocateTileCache();
			if (locationComboBox.SelectedIndex == 0)
			{
				if (cacheLoc != "\\program files\\velmetor\\temp")
				{
					oldCacheLoc = cacheLoc;
					newCacheLoc = "\\program files\\velmetor\\temp";
				}
			}
			else if (locationComboBox.SelectedIndex > 0)
			{
				string[] cardDirs = Tools.GetStorageCardDirectories();
				// The index is shifted back by one to skip the main memory entry when finding the
				// card directory.
				string dir = cardDirs[locationComboBox.SelectedIndex - 1].ToLower();
				if (cacheLoc != dir + "\\program files\\velmetor\\temp")
				{
					oldCacheLoc = cacheLoc;
					newCacheLoc = dir + "\\program files\\velmetor\\temp";
				}
			}
			if (newCacheLoc != null)
			{
				// The new location is stored before the prompt, and Cancel puts the old one back.
				Settings.TileCacheLocation = newCacheLoc;
			}
			if (oldCacheLoc != null)
			{
				// Yes and No both move the cache and repoint the map. The copy flag passed to
				// MoveTileCache is true only for Yes.
				DialogResult r = MessageBox.Show("Copy current cache files to new location?", "Copy Cache?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
				if (r == DialogResult.Cancel)
				{
					// Cancel leaves the files and the map path as they were, and the form still
					// closes because e.Cancel is never set.
					Settings.TileCacheLocation = oldCacheLoc;
				}
				else
				{
					Tools.MoveTileCache(oldCacheLoc, newCacheLoc, r == DialogResult.Yes);
					map.UpdateCachePath(newCacheLoc);
				}
			}
		}

		private void label2_ParentChanged(object sender, System.EventArgs e)
		{
		
		}
	}
}
