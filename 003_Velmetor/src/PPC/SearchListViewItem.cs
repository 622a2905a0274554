/*
 * A list row pairing its text with a Result; SearchForm uses null for message rows.
 */
using System.Windows.Forms;
using PelnolorLib.WindowsLive;

namespace Velmetor.PPC
{
	public class SearchListViewItem : ListViewItem
	{
		public Result Result = null;
 
		public SearchListViewItem(string text, Result result) : base(text)
		{
			Result = result;
		}

		

	}
}
