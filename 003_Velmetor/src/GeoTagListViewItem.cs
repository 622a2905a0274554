/*
 * List row showing a GeoTag's description and Id, keeping the tag in a public field.
 */
using System.Windows.Forms;
using PelnolorLib.BusinessObjects;

namespace Velmetor
{
	/// <summary>
	/// Summary description for GeoTagListViewItem.
	/// </summary>
	public class GeoTagListViewItem : ListViewItem
	{
		public GeoTag tag;
		public GeoTagListViewItem (GeoTag t) : base(new string[] {t.Description, t.Id+""})
		{
			tag = t;
		}
	}
}
