namespace PelnolorLib.Compact
{
	/// <summary>
	/// Compact Framework helpers. Forms import this namespace; nothing in it is used yet, and this
	/// type only makes the namespace exist.
	/// </summary>
	internal static class CompactNamespace
	{
	}
}
