/*
 * Drives a setup wizard as a loop over a step enum, showing one modal form per step, moving
 * forward on any result other than Cancel and back one step on Cancel. Every form after the
 * welcome form gets the caller's API object. Settings are saved and the sync choice is reported
 * only when the final form is accepted.
 */
using PelnolorLib;
using Velmetor.Forms;
using Velmetor.Wizard;

namespace Velmetor.Wizard
{
    public class Wizard
    {
        /// <summary>
        /// Steps in the order the loop visits them; the final else branch handles Complete.
        /// </summary>
        private enum WizardStep
        {
            Welcome,
            Gps,
            VirtualServer,
            Account,
            Complete
        }

        public Wizard()
        {

        }

        public static void Run(VelmetorAPI velmetorAPI, out bool sync)
        {
            // The out parameter must be set before the early return, so cancelling at the welcome
            // step leaves sync false.
            sync = false;

            WizardStep step = WizardStep.Welcome;
            CompleteWizardForm complete = null;

            // The loop ends only once the completion form is accepted.
            while (complete == null)
            {
                if (step == WizardStep.Welcome)
                {
                    WelcomeWizardForm welcome = new WelcomeWizardForm();
                    welcome.ShowDialog();
                    welcome.Dispose();

                    // Cancelling the first form exits the whole wizard without saving settings.
                    if (welcome.WizardOption == WizardForm.WizardResult.Cancel)
                    {
                        return;
                    }

                    step = WizardStep.Gps;
                }
                else if (step == WizardStep.Gps)
                {
                    GPSWizardForm gpsFrm = new GPSWizardForm(velmetorAPI);
                    gpsFrm.ShowDialog();
                    gpsFrm.Dispose();

                    if (gpsFrm.WizardOption == WizardForm.WizardResult.Cancel)
                    {
                        step = WizardStep.Welcome;
                        continue;
                    }

                    // Manual setup is offered only when nothing was discovered and the user asked
                    // for it. Cancelling it keeps step at Gps, so the GPS form is shown again.
                    if (!gpsFrm.Discovered && gpsFrm.ManuallyConfigure)
                    {
                        ManualGPSWizardForm manualGPS = new ManualGPSWizardForm(velmetorAPI);
                        manualGPS.ShowDialog();
                        manualGPS.Dispose();

                        if (manualGPS.WizardOption == WizardForm.WizardResult.Cancel)
                        {
                            continue;
                        }
                    }

                    step = WizardStep.VirtualServer;
                }
                else if (step == WizardStep.VirtualServer)
                {
                    VirtualWizardForm virtualServerForm = new VirtualWizardForm(velmetorAPI);
                    virtualServerForm.ShowDialog();
                    virtualServerForm.Dispose();

                    // Cancel steps back to Gps, which shows the GPS form again.
                    step = (virtualServerForm.WizardOption == WizardForm.WizardResult.Cancel) ? WizardStep.Gps : WizardStep.Account;
                }
                else if (step == WizardStep.Account)
                {
                    AccountWizardForm accountFrm = new AccountWizardForm(velmetorAPI);
                    accountFrm.ShowDialog();
                    accountFrm.Dispose();

                    step = (accountFrm.WizardOption == WizardForm.WizardResult.Cancel) ? WizardStep.VirtualServer : WizardStep.Complete;
                }
                else
                {
                    CompleteWizardForm completeFrm = new CompleteWizardForm(velmetorAPI);
                    completeFrm.ShowDialog();

                    // The accepted form is not disposed here, because DoSync is read from it after
                    // the loop.
                    if (completeFrm.WizardOption == WizardForm.WizardResult.Cancel)
                    {
                        completeFrm.Dispose();
                        step = WizardStep.Account;
                    }
                    else
                    {
                        complete = completeFrm;
                    }
                }
            }

            sync = complete.DoSync;

            // Settings are saved only on this successful path.
            velmetorAPI.Settings.Save();

            complete.Dispose();
        }
    }
}
