using System.IO;
using System.Reflection;

namespace PelnolorLib
{
	/// <summary>The local access-point location database, a file beside the program.</summary>
	public class BPlusWiFiDatabase
	{
		public const string FileName = "aplocations.db";

		/// <summary>Path of the access-point location file that a sync fills.</summary>
		public static string GetAccessPointLocationFileName()
		{
			return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), FileName);
		}
	}
}
