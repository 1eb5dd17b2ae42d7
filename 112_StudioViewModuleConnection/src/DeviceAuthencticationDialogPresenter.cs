/*
 * Answers device login requests raised by the singleton DeviceAuthenticationRequestHandler by
 * showing a modal DeviceAuthenticationDialog over the active form. Each of the three request kinds
 * (CSEd1, CSEd2, CSEd3) follows the same path. The event handler calls an Ask method, which
 * re-runs itself on the UI thread if needed and turns the request's AuthentMode into a localized
 * warning. Only when a warning exists does it show the dialog. The dialog's answer is written back
 * into the event args, and the outcome is stored in the shared status field, which the handler
 * then returns to the code that raised the event. The CSEd3 path first rewrites the device type
 * and model in the request's DeviceData from the data models.
 */
using System.Windows.Forms;
using System;
using System.Collections.Generic;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Model;
using Studio.Data.Security;
using Studio.Infrastructure;
using DeviceAuthenticationDialog = CommunicationsLib.DeviceAuthenticationDialog;

namespace Studio.View.Module.Connection
{
    /// <summary>
    /// The handler singleton holds a reference to each instance through the three subscriptions
    /// made in the constructor.
    /// </summary>
    public class DeviceAuthencticationDialogPresenter
    {
        /// <summary>
        /// Holds the outcome of the last dialog and is shared by all three request kinds: the Ask
        /// methods write it and the event handlers return it. It starts as false. When an
        /// AuthentMode has no warning, no dialog is shown and the value from the previous request
        /// is returned unchanged.
        /// </summary>
        private bool status;
        /// <summary>
        /// Only the CSEd3 path uses this, to look up device types. When it is null, DeviceData is
        /// left as received.
        /// </summary>
        private IDataFacade dataFacade;

        public DeviceAuthencticationDialogPresenter(IDataFacade dataFacade)
        {
            this.dataFacade = dataFacade;
            // These handlers return bool, so the code raising each event receives the dialog
            // outcome as its return value.
            DeviceAuthenticationRequestHandler.Instance.PasswordRequiredCSEd1 += PasswordForCSEd1DeviceRequired;
            DeviceAuthenticationRequestHandler.Instance.UsernameAndPasswordRequiredCSEd2 += UsernameAndPasswordForCSEd2DeviceRequired;
            DeviceAuthenticationRequestHandler.Instance.UsernameAndPasswordRequiredCSEd3 += UsernameAndPasswordForCSEd3DeviceRequired;
        }

        /// <summary>
        /// Returns only after AskForCSEd1Password has finished, because the marshalled
        /// Control.Invoke is synchronous. The result is true for OK and false for any other dialog
        /// result.
        /// </summary>
        private bool PasswordForCSEd1DeviceRequired(object sender, PasswordEventArgs e)
        {
            AskForCSEd1Password(e);
            return status;
        }

        private void AskForCSEd1Password(PasswordEventArgs e)
        {
            // Called from a non-UI thread, Invoke runs this same method on the form's thread and
            // blocks until it ends. There InvokeRequired is false, so the else branch does the
            // work once.
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new Action<PasswordEventArgs>(AskForCSEd1Password), new object[] { e });
            }
            else
            {
                string warning = GetPasswordWarning(e);

                // Null means GetPasswordWarning has no case for this AuthentMode, so no dialog is
                // shown and status keeps its previous value.
                if (warning != null)
                {
                    // Passes true for allowOnlyAlphaCharacters when the request's IsCyberSecurity
                    // is false.
                    status = ShowPasswordDialogCSEd1(!e.IsCyberSecurity, warning, e);
                }
            }
        }

        private bool ShowPasswordDialogCSEd1(bool allowOnlyAlphaCharacters, string warning, PasswordEventArgs eventArgs)
        {
            // The using block disposes the dialog after its Password has been read, whichever
            // button closed it.
            using (DeviceAuthenticationDialog dialog = new DeviceAuthenticationDialog(allowOnlyAlphaCharacters, warning, ToDialogArgs(eventArgs)))
            {
                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    // Pads to the device's fixed length: "abc" with MaxPasswordLength 8 becomes
                    // "abc" followed by five spaces. PadRight never truncates, so a longer entry
                    // is passed on at its full length.
                    eventArgs.Password = dialog.Password.PadRight(eventArgs.MaxPasswordLength, ' ');
                    return true;
                }
                else
                {
                    // Any result other than OK clears the password and reports false.
                    eventArgs.Password = string.Empty;
                    return false;
                }
            }
        }

        /// <summary>
        /// Success yields an empty string, which still shows the dialog but with no warning text.
        /// Modes not listed here yield null, which suppresses the dialog.
        /// </summary>
        private string GetPasswordWarning(PasswordEventArgs eventArgs)
        {
            string warning = null;

            switch (eventArgs.AuthentMode)
            {
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Success:
                    warning = string.Empty;
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_Authorization:
                    warning = LanguageResources.GetString("HigherLevelPasswordIsRequired");
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_BadPassword:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_TooManyAttempts:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");

                    // A RemainingAttempts of -1 leaves the message at one line. A value of 2, for
                    // example, appends a new line with the ThereAreXAttemptsRemaining text
                    // formatted with 2.
                    if (eventArgs.RemainingAttempts != -1)
                    {
                        warning = warning + Environment.NewLine + string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), eventArgs.RemainingAttempts);
                    }
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserBlockedPerBadCount:
                    // BlockedMinutes is formatted into the second line; 15, for example, fills the
                    // EntryOfPasswordsIsBlockedForXMinutes placeholder with 15.
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine + string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), eventArgs.BlockedMinutes);
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserLocked:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine + LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
            }
            return warning;
        }

        /// <summary>
        /// Follows the same pattern as the CSEd1 handler: it returns status after the synchronous
        /// Ask call.
        /// </summary>
        private bool UsernameAndPasswordForCSEd2DeviceRequired(object sender, UsernameAndPasswordEventArgs e)
        {
            AskForCSEd2UsernameAndPassword(e);
            return status;
        }

        private void AskForCSEd2UsernameAndPassword(UsernameAndPasswordEventArgs e)
        {
            // Re-enters itself through Invoke on the UI thread, exactly as AskForCSEd1Password
            // does.
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new Action<UsernameAndPasswordEventArgs>(AskForCSEd2UsernameAndPassword), new object[] { e });
            }
            else
            {
                // GetWarningForCSEd2 takes PasswordEventArgs, so the CSEd2 args are passed as that
                // base type.
                string warning = GetWarningForCSEd2(e);

                // As in the CSEd1 path, a null warning skips the dialog and leaves status
                // unchanged.
                if (warning != null)
                {
                    status = ShowUsernameAndPasswordDialogCSEd2(warning, e);
                }
            }
        }

        private bool ShowUsernameAndPasswordDialogCSEd2(string warning, UsernameAndPasswordEventArgs eventArgs)
        {
            using (DeviceAuthenticationDialog dialog = new DeviceAuthenticationDialog(warning, ToDialogArgs(eventArgs)))
            {
                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    eventArgs.Password = dialog.Password.PadRight(eventArgs.MaxPasswordLength, ' ');
                    // The chosen user travels back alongside the padded password.
                    eventArgs.UserIndex = dialog.SelectedUserIndex;
                    return true;
                }
                else
                {
                    eventArgs.Password = string.Empty;
                    // Cancel also resets UserIndex to 0, not only the password.
                    eventArgs.UserIndex = 0;
                    return false;
                }
            }
        }

        /// <summary>
        /// Differs from GetPasswordWarning in the text for Fail_Authorization and in treating
        /// Fail_UnableToLogin like a bad password.
        /// </summary>
        private string GetWarningForCSEd2(PasswordEventArgs eventArgs)
        {
            string warning = null;

            switch (eventArgs.AuthentMode)
            {
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Success:
                    warning = string.Empty;
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_Authorization:
                    warning = LanguageResources.GetString("InsufficientAccessRights");
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_BadPassword:
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UnableToLogin:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_TooManyAttempts:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");

                    // The same -1 rule as the CSEd1 warning decides whether the remaining-attempts
                    // line is added.
                    if (eventArgs.RemainingAttempts != -1)
                    {
                        warning = warning + Environment.NewLine + string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), eventArgs.RemainingAttempts);
                    }
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserBlockedPerBadCount:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine + string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), eventArgs.BlockedMinutes);
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserLocked:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine + LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
            }
            return warning;
        }

        /// <summary>
        /// Returns status once the Ask method has set it on the UI thread.
        /// </summary>
        private bool UsernameAndPasswordForCSEd3DeviceRequired(object sender, UsernameAndPasswordCSEd3EventArgs e)
        {
            AskForCSEd3UsernameAndPassword(e);
            return status;
        }

        private void AskForCSEd3UsernameAndPassword(UsernameAndPasswordCSEd3EventArgs e)
        {
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new Action<UsernameAndPasswordCSEd3EventArgs>(AskForCSEd3UsernameAndPassword), new object[] { e });
            }
            else
            {
                // A null warning again skips the dialog, so status keeps its previous value.
                string warning = GetWarningForCSEd3(e);

                if (warning != null)
                {
                    status = ShowUsernameAndPasswordDialogCSEd3(warning, e);
                }
            }
        }

        private bool ShowUsernameAndPasswordDialogCSEd3(string warning, UsernameAndPasswordCSEd3EventArgs eventArgs)
        {
            // Called before the dialog args are built, so any rewrite of the typeValue and
            // modelValue entries happens before ToDialogArgs reads DeviceData.
            SetCorrespondingDeviceInformationFromDataModels(eventArgs.DeviceData);

            using (DeviceAuthenticationDialog dialog = new DeviceAuthenticationDialog(warning, ToDialogArgs(eventArgs)))
            {
                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    eventArgs.Password = dialog.Password.PadRight(eventArgs.MaxPasswordLength, ' ');
                    eventArgs.UserIndex = dialog.SelectedUserIndex;
                    // Unlike CSEd2, the CSEd3 answer also carries the username from the dialog.
                    eventArgs.CurrentUsername = dialog.CurrentUsername;
                    return true;
                }
                else
                {
                    // On cancel only the password is cleared; UserIndex and CurrentUsername keep
                    // the values they arrived with.
                    eventArgs.Password = string.Empty;
                    return false;
                }
            }
        }

        /// <summary>
        /// Fail_BadPassword and Fail_InvalidUser share a message that names both username and
        /// password. Fail_UnableToLogin gets its own two-sentence message.
        /// </summary>
        private string GetWarningForCSEd3(PasswordEventArgs eventArgs)
        {
            string warning = null;

            switch (eventArgs.AuthentMode)
            {
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Success:
                    warning = string.Empty;
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_Authorization:
                    warning = LanguageResources.GetString("InsufficientAccessRights");
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_BadPassword:
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_InvalidUser:
                    warning = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_TooManyAttempts:
                    warning = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");

                    if (eventArgs.RemainingAttempts != -1)
                    {
                        warning = warning + Environment.NewLine + string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), eventArgs.RemainingAttempts);
                    }
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UnableToLogin:
                    // Ends each part with a full stop and joins them with a \n newline character,
                    // where the other cases use Environment.NewLine.
                    warning = string.Format("{0}.\n{1}.", LanguageResources.GetString("CannotLogInToTheDevice"), LanguageResources.GetString("PleaseTryLater"));
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserBlockedPerBadCount:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine + string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), eventArgs.BlockedMinutes);
                    break;
                case DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserLocked:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine + LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
            }
            return warning;
        }

        /// <summary>
        /// Does nothing without a data facade, or unless both typeValue and softwareVersionValue
        /// are present.
        /// </summary>
        private void SetCorrespondingDeviceInformationFromDataModels(Dictionary<string, string> deviceInformation)
        {
            if (dataFacade == null)
            {
                return;
            }

            if (deviceInformation.ContainsKey("typeValue") && deviceInformation.ContainsKey("softwareVersionValue"))
            {
                string correspondingDeviceType = Toolbox.FindInDataModelsCorrespondingDeviceType(dataFacade, deviceInformation["typeValue"], deviceInformation["softwareVersionValue"]);
                // A null result from the data-model lookup keeps the device's own type.
                deviceInformation["typeValue"] = correspondingDeviceType ?? deviceInformation["typeValue"];
                // modelValue is built from the final type and the software version, and is added
                // to the dictionary if it was missing or overwritten if present.
                deviceInformation["modelValue"] = DeviceUtilities.ConstructIEC103DeviceModel(deviceInformation["typeValue"], deviceInformation["softwareVersionValue"]);
            }
        }

        // The dialog (CommunicationsLib) reads its own kinds of event args: these copy the
        // request's values into them. The answer is read back from the dialog.
        private static CommunicationsLib.PasswordEventArgs ToDialogArgs(PasswordEventArgs e)
        {
            // AuthentMode is passed as its numeric value, so the dialog reads it by number.
            return new CommunicationsLib.PasswordEventArgs((int)e.AuthentMode, e.DeviceData, e.IsCyberSecurity, e.MaxPasswordLength, e.BlockedMinutes, e.RemainingAttempts);
        }

        private static CommunicationsLib.UsernameAndPasswordEventArgs ToDialogArgs(UsernameAndPasswordEventArgs e)
        {
            // The CSEd2 dialog args get the list of usernames and the current UserIndex, but not
            // IsCyberSecurity.
            return new CommunicationsLib.UsernameAndPasswordEventArgs((int)e.AuthentMode, e.DeviceData, e.MaxPasswordLength, e.AvailableUsernames, e.UserIndex, e.BlockedMinutes, e.RemainingAttempts);
        }

        private static CommunicationsLib.UsernameAndPasswordCSEd3EventArgs ToDialogArgs(UsernameAndPasswordCSEd3EventArgs e)
        {
            // The mode goes through int into CommunicationsLib.AuthenticationMode, so both enums
            // must use the same number for each mode. ConfigDisabled and DefaultPasswordAllowed
            // are passed as their ToString text.
            return new CommunicationsLib.UsernameAndPasswordCSEd3EventArgs((CommunicationsLib.AuthenticationMode)(int)e.AuthentMode, e.DeviceData, e.MaxPasswordLength, e.AvailableUsernames,
                e.CurrentUsername, e.MaxUsernameLenght, e.BlockedMinutes, e.RemainingAttempts, e.AuthMode, e.FailedLoginCnt, e.LastSuccessfulLogin, e.LastFailedLogin,
                e.ConfigDisabled.ToString(), e.DefaultPasswordAllowed.ToString(), e.SignatureKeysSupport);
        }
    }
}
