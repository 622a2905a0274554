/*
 * Defines four input mode values, numbered zero to three in declaration order.
 */
using System.Windows.Forms;

namespace Microsoft.Smartphone
{
	public enum InputMode
	{
		Spell,
		T9,
		Numbers,
		Text
	}
}
