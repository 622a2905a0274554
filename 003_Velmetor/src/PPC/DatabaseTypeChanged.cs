/*
 * Declares a parameterless delegate type that returns nothing, usable as an event signature.
 */
namespace Velmetor.PPC
{
	public delegate void DatabaseTypeChanged();
}
