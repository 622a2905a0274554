namespace PelnolorLib.Helpers
{
	/// <summary>A call marshalled by ControlInvoker; it gets the argument array.</summary>
	public delegate void MethodCallInvoker(object[] args);
}
