namespace PelnolorLib
{
	/// <summary>The server's answer to an account check: whether it was accepted, and why not.</summary>
	public class AuthenticateResponse
	{
		private readonly bool authenticated;
		private readonly string message;

		public AuthenticateResponse(bool authenticated, string message)
		{
			this.authenticated = authenticated;
			this.message = message;
		}

		public bool Authenticated { get { return authenticated; } }
		public string Message { get { return message; } }
	}
}
