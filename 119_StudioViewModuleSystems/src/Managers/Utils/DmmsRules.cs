/*
 * Blocks data-model operations while more than one instance is counted on the machine.
 * IfOtherInstanceS1SExists counts instances through the inherited CountUsedSemaphores, using mutex
 * and semaphore names read from settings. Check turns a positive answer into a warning box and a
 * false result.
 */
using Studio.View.Module.Systems.Managers.Utils;
using Studio.Infrastructure;
using Studio.Infrastructure.Sync;
using Studio.MsgBox;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Settings.Properties;

namespace Studio.View.Module.Systems.Managers.Utils
{
    /// <summary>
    /// Implements Engineering Tool start application and modification rules.
    /// </summary>
    public class DmmsRules : AppSync
    {
        /// <summary>
        /// Checks whether other S1S instances exist.
        /// </summary>
        /// <returns>True if other S1S instances exist, otherwise false.</returns>
        private bool IfOtherInstanceS1SExists()
        {
            // Starts as true, so a failed count is treated as another instance being present, and
            // Check refuses.
            bool result = true;

            string globalMutexNameFormatIn = Studio.Settings.Properties.Settings.Default.LANRATECGlobalMutex;
            string globalSemaphoreNameIn = Studio.Settings.Properties.Settings.Default.LANRATECGlobalSemaphore;
            int numberOfInstances = 0;

            if (this.CountUsedSemaphores(ref numberOfInstances, globalMutexNameFormatIn, globalSemaphoreNameIn, Limits.S1SInstancesPerMachine))
            {
                // A count of 1 passes; a count of 2 or more blocks.
                result = (1 < numberOfInstances);
            }

            return result;
        }

        /// <summary>
        /// Checks instance rules.
        /// </summary>
        /// <returns>True if check passed, otherwise false.</returns>
        public bool Check()
        {
            bool result = IfOtherInstanceS1SExists();
            if (result)
            {
                this.ShowTooMuchS1InstancesMessage();
            }

            // Inverted, so true means the operation may go ahead.
            return !result;
        }

        private void ShowTooMuchS1InstancesMessage()
        {
            string details = string.Format(
                "{0}.",
                LanguageResources.GetString("OtherUserIsRunningLANRATECInstance"));
            // Shown over the application's active form with a single OK button; its result is not
            // used.
            StudioMessageBox.Show(
                ServicesManager.Get<IApplicationController>().GetActiveForm(),
                details,
                LanguageResources.GetString("Warning"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation);
        }
    }
}
