using System;

namespace PelnolorLib
{
	/// <summary>A program version, printed as major.minor.build.</summary>
	public class ProgramVersion
	{
		private readonly Version version;

		public ProgramVersion(int major, int minor, int build)
		{
			version = new Version(major, minor, build);
		}

		public int Major { get { return version.Major; } }
		public int Minor { get { return version.Minor; } }
		public int Build { get { return version.Build; } }

		public override string ToString()
		{
			return version.ToString(3);
		}
	}
}
