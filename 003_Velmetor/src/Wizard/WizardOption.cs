/*
 * Defines the two WizardOption values, Back (0) and Next (1).
 */
namespace Velmetor.Wizard
{
	public enum WizardOption
	{
		Back, Next
	}
}
