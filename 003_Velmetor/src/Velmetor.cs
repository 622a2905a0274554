/*
 * Declares map mode values and an interface exposing VelmetorAPI, Show and Visible.
 */
namespace Velmetor
{
	public enum MapMode { Browse, Search, Normal, Locked, BrowseGeo, LockedGeo }

	public interface IVelmetor
	{
		PelnolorLib.VelmetorAPI VelmetorAPI { get; }
		void Show();
		bool Visible { set; get; }
	}
}
