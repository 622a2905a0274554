/*
 * Shows a route's directions in a Browse control and records which direction the user picks. A
 * root node labelled with the total distance and time gets one child per direction, in route
 * order, so a child's index equals its direction's index. SelectedRouteItem starts at -1 and is
 * updated from the control's SelectionChanged event.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using PelnolorLib;
using PelnolorLib.Directions;
using PelnolorLib.UI;
namespace Velmetor
{
    public class RouteDisplayForm : Form
    {
        private MenuItem backMenuItem;
        private Browse browse;
        private Route route;
        private Node root;
        private MainMenu mainMenu1;

        public RouteDisplayForm(Route route)
            : this(route, -1)
        {
        }

        public int SelectedRouteItem = -1;

        public RouteDisplayForm(Route route, int selected)
        {
            this.route = route;
            InitializeComponent();
            browse = new Browse();
            browse.Location = new Point(0, 0);
            browse.Size = new Size(this.Width, this.Height);
            browse.Visible = true;
            browse.Wrap = true;
            browse.Status = "";
            browse.SelectionChanged += new Browse.BrowseEventHandler(browse_SelectionChanged);
            // The root label uses TotalTime divided by 60. For example, a TotalTime of 900 shows
            // "15 minutes".
            string rootName = route.TotalDistance + "s, " + route.TotalTime / 60 + " minutes";
            root = new DirectionsNode(rootName, null);
            foreach (PelnolorLib.Directions.Direction d in route.Directions)
            {
                // Each node is created with root as its parent and is not kept here. It is found
                // later only through root.children.
                new DirectionsNode(d.Instruction + " - " + d.Distance, root);
            }
            browse.Initialize(root);
            Controls.Add(browse);
            // A negative index, such as the -1 passed by the one-argument constructor, leaves the
            // control's own default selection.
            if (selected>=0)
            {
                browse.SetSelectedIndex(selected);
            }
        }

        public void SetSelected(int index)
        {
        }

        private void browse_SelectionChanged(Node node)
        {
            // This is a linear search by reference among root's direct children. A node that is
            // not one of them leaves SelectedRouteItem unchanged.
            for (int i=0;i<root.children.Count;i++)
                if (node == (Node)root.children[i])
                {
                    SelectedRouteItem = i;
                    break;
                }

        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.backMenuItem = new System.Windows.Forms.MenuItem();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.backMenuItem);
            // 
            // backMenuItem
            // 
            this.backMenuItem.Text = "Back";
            this.backMenuItem.Click += new System.EventHandler(this.backMenuItem_Click);
            // 
            // RouteDisplayForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(131F, 131F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 266);
            this.Menu = this.mainMenu1;
            this.Name = "RouteDisplayForm";
            this.Text = "RouteDisplayForm";
            this.Load += new System.EventHandler(this.RouteDisplayForm_Load);
            this.ResumeLayout(false);

        }

        private void RouteDisplayForm_Load(object sender, EventArgs e)
        {

        }

        private void backMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
