using System;

namespace PelnolorLib
{
	/// <summary>An engine failure whose Message is meant for the user.</summary>
	public class VelmetorAPIException : Exception
	{
		public VelmetorAPIException(string message) : base(message)
		{
		}

		public VelmetorAPIException(string message, Exception inner) : base(message, inner)
		{
		}
	}
}
