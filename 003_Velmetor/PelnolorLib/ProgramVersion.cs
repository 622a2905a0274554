/*
 * Wraps a System.Version built from three parts and prints exactly those three fields, such as
 * 1.2.30.
 */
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

		public override string ToString()
		{
			return version.ToString(3);
		}
	}
}
