/*
 * Callback signatures for sync progress and results, status messages, location and buddy updates,
 * and GPS setup and availability; UserInfo and Location travel as their arguments.
 */
using PelnolorLib.BusinessObjects;

namespace PelnolorLib
{
	public delegate void SyncStatusChanged(string message);
	public delegate void ProgressBarValue(int value);
	public delegate void SyncStarted();
	public delegate void SyncFinished(bool success);
	public delegate void TrackerNotification(string message);
	public delegate void GeneralStatusChanged(string message, string buttonCaption, string buttonUrl);
	public delegate void LocationUpdated(Location loc);
	public delegate void BuddiesFound(UserInfo[] users);
	public delegate void ConfigureGPS();
	public delegate void GPSStatusChanged(bool available);
}
