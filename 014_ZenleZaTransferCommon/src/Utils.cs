/*
 * Turns device-connection test flags and password-authentication outcomes into localized user
 * messages, and adds small file, directory and date helpers. GetConnectionStatusMessages reads the
 * connection's test result flags, the recorded device data and the values read from the device. It
 * picks one message by walking the failure checks in a fixed priority order, and otherwise builds
 * an association prompt that lists each mismatching detail. The three CyberSecurityErrors methods
 * map one AuthentMode to text, differing only in which failure modes they cover. The Utils helpers
 * throw a plain Exception with a readable message when a path or date is invalid.
 */
using System;
using System.Collections.Generic;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
using System.IO;
using System.Text;
using System.Linq;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;

namespace ZenleZa.Transfer.Common
{
    /// <summary>
    /// Error classes
    /// </summary>
    public static class ConnectionErrors
    {
        /// <summary>
        /// Returns a warning flag and up to two lines: the connection name line, then the message.
        /// A null connection gives (false, empty array). The warning flag is set only by the
        /// failure branches, never by the association or transfer prompts.
        /// </summary>
        public static (bool, string[]) GetConnectionStatusMessages(IConnectionProxy connection, bool result)
        {
            // Both strings start empty; an empty one is dropped from the returned array, so it can
            // hold 0, 1 or 2 entries.
            string linkNameLine = string.Empty;
            String messageString = string.Empty;
            bool warning = false;
            List<string> lines;
            if (connection != null)
            {
                // The whole result equal to None is treated as the port failing to open. This is
                // separate from the bit tests below, which look at individual flags.
                bool isConnectionFailed = (connection.TestConnectionResult == TestConnectionResultEnum.None);
                bool isConnectionExecutionFail = (connection.TestConnectionResult == TestConnectionResultEnum.ExecutionFail);
                // These five are negated, so the flag marks a problem; the flags after them mark
                // something that succeeded.
                bool isDataModelInstalled = !connection.IsFlagSet(TestConnectionResultEnum.OrganizedDataMismatch);
                bool isConnected = !connection.IsFlagSet(TestConnectionResultEnum.NotConnected);
                bool isCorrectPassword = !connection.IsFlagSet(TestConnectionResultEnum.WrongPassword);
                bool isNotAssociatedElsewhere = !connection.IsFlagSet(TestConnectionResultEnum.AlreadyAssociated);
                bool isModemDefined = !connection.IsFlagSet(TestConnectionResultEnum.ModemIsNotSelected);
                bool isPortOpened = connection.IsFlagSet(TestConnectionResultEnum.PortOpened);
                bool isDataRead = connection.IsFlagSet(TestConnectionResultEnum.DataRead);
                bool isDeviceRelatedToConnection = connection.IsFlagSet(TestConnectionResultEnum.IsRelated);
                bool isModelMatch = connection.IsFlagSet(TestConnectionResultEnum.ModelMatch);
                bool IsMatch = connection.IsFlagSet(TestConnectionResultEnum.Match);
                bool isVersionMatch = connection.IsFlagSet(TestConnectionResultEnum.VersionMatch);
                bool isSerialMatch = connection.IsFlagSet(TestConnectionResultEnum.SerialMatch);
                bool isDeviceAssociatedToConnection = connection.IsFlagSet(TestConnectionResultEnum.IsAssociated);
                bool isNoDeviceAssociated = connection.IsFlagSet(TestConnectionResultEnum.NoDeviceAssociated);
                bool transferPossible = connection.IsFlagSet(TestConnectionResultEnum.TransferPossible);
                bool transferPossibleWithStudioModeConnectionPoint = connection.IsFlagSet(TestConnectionResultEnum.TransferPossibleWithStudioModeConnectionPoint);

                // "???" stands in when the connection has no parent DataDevice. Because it is not
                // empty, the serial and version checks below still count it as a recorded value
                // and print it.
                string DBModel = "???";
                string DBVersion = "???";
                string DBSerial = "???";

                // Only the three strings are used; the device type read here plays no part in the
                // result.
                DataDevice dataDevice = connection.Data.GetFirstParentByType<DataDevice>();
                if (dataDevice != null)
                {
                    DeviceImageKey devImageKey = dataDevice.Type;
                    DBModel = dataDevice.PresentedModel;
                    DBVersion = dataDevice.DeviceMinorSoftwareVersion;
                    DBSerial = dataDevice.Serial;
                }

                // These stay empty when the connection has no AssociationHelper, and empty read
                // values are left out of the mismatch listing.
                string readModel = string.Empty;
                string readVersion = string.Empty;
                string readSerial = string.Empty;

                IAssociationHelper helper = connection.AssociationHelper;
                if (helper != null)
                {
                    IAssociationHelper associationHelper = helper;
                    readModel = associationHelper.PresentedModel();
                    readVersion = associationHelper.MinorSoftwareVersion();
                    readSerial = associationHelper.Serial();
                }

                // The checks run in priority order and only the first true one sets a message. For
                // example, a wrong password with a busy port reports only InvalidPassword, because
                // the password check comes before the port check.
                if (isConnectionFailed)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("CannotOpenPort");
                }
                else if (isConnectionExecutionFail)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("ConnectionFail");
                }
                else if (isConnected == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("RelayIsNotConnected");
                }
                else if (isDataModelInstalled == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("DataModelIsNotInstalled");
                }
                else if (isCorrectPassword == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("InvalidPassword");
                }
                else if (isModemDefined == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("ModemIsNotDefined");
                }
                else if (isPortOpened == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("PortIsBusy");
                }
                else if (isDataRead == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("CannotReadDataFromDevice");
                }
                else if (isDeviceRelatedToConnection == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("ConnectionIsNotRelatedToAnyDevice");
                }
                else if (isNotAssociatedElsewhere == false)
                {
                    warning = true;
                    messageString = LanguageResources.GetString("TheConnectedDeviceAlreadyAccociates");
                }
                else if (isNoDeviceAssociated)
                {
                    // When the connection has no associated device, a message is produced only if
                    // this connection is not itself associated. The message is filled with the
                    // helper's localized serial field label and the serial read from the device;
                    // otherwise the message stays empty and warning stays false.
                    if (isDeviceAssociatedToConnection == false)
                    {
                        messageString = string.Format(LanguageResources.GetString("TheSelectedDeviceInStudioExplorerIsNotYetAssociatedWithADeviceDoYouWantToAssociate"), LanguageResources.GetString(helper.SerialFieldName()), readSerial);
                    }
                }
                else if (transferPossibleWithStudioModeConnectionPoint || transferPossible)
                {
                    // Reached only when no failure branch matched and the no-device-associated
                    // flag is clear. The message is a first line, a body listing the mismatches,
                    // and a closing question.
                    String MessageFirstline = string.Empty;
                    String MessageSecondline = string.Empty;

                    // Counts the mismatching categories. Serial and version count only when a
                    // recorded value exists, while model counts whenever either the ModelMatch or
                    // the Match flag is clear. Example: serial differs, version matches, model
                    // matches gives 1; serial and model both differing gives 2.
                    int stringNum = 0;
                    if ((isSerialMatch == false) && !string.IsNullOrEmpty(DBSerial))
                    {
                        stringNum++;
                    }

                    if ((isVersionMatch == false) && !string.IsNullOrEmpty(DBVersion))
                    {
                        stringNum++;
                    }

                    if ((isModelMatch == false) || (IsMatch == false))
                    {
                        stringNum++;
                    }

                    // With two or more mismatches a generic first line is used, and each category
                    // gets its own heading line in the body. With exactly one mismatch the first
                    // line names the category and no heading is written. With none, the first line
                    // stays empty.
                    if (stringNum > 1)
                    {
                        MessageFirstline = LanguageResources.GetString("TheDeviceYouAreConnectedToDoesNotMatchTheRecordedDetails");
                    }

                    // The body starts with a blank line, so even with no mismatches the message
                    // has separator lines between the first and last parts.
                    StringBuilder sbMessage = new System.Text.StringBuilder();
                    sbMessage.AppendLine();
                    // For each category the recorded value is listed first, tagged with the
                    // S1Studio text, then the device value, tagged ReadFromDevice. Each is
                    // indented four spaces, e.g. "    ABC123  <S1Studio text>".
                    if ((isSerialMatch == false) && !string.IsNullOrEmpty(DBSerial))
                    {
                        if (stringNum == 1)
                        {
                            if (string.IsNullOrEmpty(MessageFirstline))
                            {
                                MessageFirstline = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("SerialNumber"));
                            }
                        }
                        else
                        {
                            sbMessage.Append(LanguageResources.GetString(helper.SerialFieldName()));
                            sbMessage.AppendLine();
                        }

                        if (!string.IsNullOrEmpty(DBSerial))
                        {
                            sbMessage.AppendFormat("    {0}  {1}", DBSerial, LanguageResources.GetString("S1Studio"));
                            sbMessage.AppendLine();
                        }

                        if (!string.IsNullOrEmpty(readSerial))
                        {
                            sbMessage.AppendFormat("    {0}  {1}", readSerial, LanguageResources.GetString("ReadFromDevice"));
                            sbMessage.AppendLine();
                        }
                    }

                    // The model category is chosen when either flag is clear, so a device whose
                    // model matches but is not a full Match still gets a model section.
                    if ((isModelMatch == false) || (IsMatch == false))
                    {
                        if (stringNum == 1)
                        {
                            // When both flags are clear, the "does not match" wording wins,
                            // because the "does not fully match" text below is used only if the
                            // first line is still empty.
                            if ((isModelMatch == false) && string.IsNullOrEmpty(MessageFirstline) == true)
                            {
                                MessageFirstline = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("DeviceModel"));
                            }

                            if ((IsMatch == false) && string.IsNullOrEmpty(MessageFirstline))
                            {
                                MessageFirstline = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotFullyMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("DeviceModel"));
                            }
                        }
                        else
                        {
                            sbMessage.Append(LanguageResources.GetString("DeviceModel"));
                            sbMessage.AppendLine();
                        }

                        if (string.IsNullOrEmpty(DBModel) == false)
                        {
                            sbMessage.AppendFormat("    {0}  {1}", DBModel, LanguageResources.GetString("S1Studio"));
                            sbMessage.AppendLine();
                        }

                        if (string.IsNullOrEmpty(readModel) == false)
                        {
                            sbMessage.AppendFormat("    {0}  {1}", readModel, LanguageResources.GetString("ReadFromDevice"));
                            sbMessage.AppendLine();
                        }
                    }

                    // Placed after model, so in the listing the software version follows the
                    // model, although it is counted before it.
                    if ((isVersionMatch == false) && string.IsNullOrEmpty(DBVersion) == false)
                    {
                        if (stringNum == 1)
                        {
                            if (string.IsNullOrEmpty(MessageFirstline))
                            {
                                MessageFirstline = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("SoftwareReference"));
                            }
                        }
                        else
                        {
                            sbMessage.Append(LanguageResources.GetString("SoftwareReference"));
                            sbMessage.AppendLine();
                        }

                        if (string.IsNullOrEmpty(DBVersion) == false)
                        {
                            sbMessage.AppendFormat("    {0}  {1}", DBVersion, LanguageResources.GetString("S1Studio"));
                            sbMessage.AppendLine();
                        }

                        if (string.IsNullOrEmpty(readVersion) == false)
                        {
                            sbMessage.AppendFormat("    {0}  {1}", readVersion, LanguageResources.GetString("ReadFromDevice"));
                            sbMessage.AppendLine();
                        }
                    }

                    // The studio-mode point takes precedence. Its two-line text replaces the
                    // association question even when the connection is already associated.
                    if (transferPossibleWithStudioModeConnectionPoint)
                    {
                        MessageSecondline = String.Format("{0}\n{1}", LanguageResources.GetString("TheConnectionHasBeenTerminated"),
                                                                      LanguageResources.GetString("UseQuickConnectToCreateANewMatchingDevice"));
                    }
                    else if (isDeviceAssociatedToConnection)
                    {
                        MessageSecondline = LanguageResources.GetString("DoYouWantToReAssociateThisDevice");
                    }
                    else
                    {
                        MessageSecondline = LanguageResources.GetString("DoYouWantToAssociateThisDevice");
                    }

                    // The parts are joined with "\n"; the body itself uses Environment.NewLine
                    // from AppendLine, so one message can hold both kinds of line break.
                    messageString = String.Format("{0}\n{1}\n{2}", MessageFirstline,
                                                                    sbMessage.ToString(),
                                                                    MessageSecondline);
                }

                // The name line is added only when none of the no-device, transfer or studio-mode
                // flags is set. These are the cases that produce a failure message or no message
                // at all, and it needs a non-empty connection name.
                if (isNoDeviceAssociated == false && transferPossibleWithStudioModeConnectionPoint == false && transferPossible == false)
                {
                    if (!string.IsNullOrEmpty(connection.Name))
                    {
                        linkNameLine = string.Format("{0}: {1}", LanguageResources.GetString("Name"), connection.Name);
                    }
                }
            }
            // The name line, if any, always comes before the message.
            lines = new List<string>();
            if (!string.IsNullOrEmpty(linkNameLine))
            {
                lines.Add(linkNameLine);
            }

            if (!string.IsNullOrEmpty(messageString))
            {
                lines.Add(messageString);
            }

            return (warning, lines.ToArray());
        }
    }
    public static class CyberSecurityErrors
    {
        /// <summary>
        /// Success gives an empty string; an AuthentMode that no case covers leaves null, so
        /// callers can tell "no problem" apart from "no message". This variant mentions the
        /// username as well, and covers InvalidUser and UnableToLogin.
        /// </summary>
        public static string GetWarningForCSEd3(Studio.Data.Security.PasswordEventArgs eventArgs)
        {
            string          line    = null;
            switch (eventArgs.AuthentMode)
            {
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Success:
                    line = String.Empty;
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_Authorization:
                    line = LanguageResources.GetString("InsufficientAccessRights");
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_BadPassword:
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_InvalidUser:
                    line = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_TooManyAttempts:
                    line = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");
                    // A RemainingAttempts of -1 leaves the attempts-remaining line off; any other
                    // value, including 0, is shown.
                    if (eventArgs.RemainingAttempts != -1)
                    {
                        line += System.Environment.NewLine + string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), eventArgs.RemainingAttempts);
                    }
                    break;
                // Appends a period after each localized part and joins them with "\n", not
                // Environment.NewLine.
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UnableToLogin:
                    line = String.Format("{0}.\n{1}.", LanguageResources.GetString("CannotLogInToTheDevice"),
                                                       LanguageResources.GetString("PleaseTryLater"));
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserBlockedPerBadCount:
                    line = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + System.Environment.NewLine +
                           string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), eventArgs.BlockedMinutes);
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserLocked:
                    line = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + System.Environment.NewLine +
                           LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
            }

            return line;
        }

        /// <summary>
        /// Same mapping as GetWarningForCSEd3, except that it mentions only the password. It also
        /// has no InvalidUser case, so that mode returns null.
        /// </summary>
        public static string GetWarningForCSEd2(Studio.Data.Security.PasswordEventArgs eventArgs)
        {
            string          line    = null;
            switch (eventArgs.AuthentMode)
            {
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Success:
                    line = String.Empty;
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_Authorization:
                    line = LanguageResources.GetString("InsufficientAccessRights");
                    break;
                // Here UnableToLogin is reported as a bad password rather than with the try-later
                // text.
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_BadPassword:
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UnableToLogin:
                    line = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_TooManyAttempts:
                    line = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    if (eventArgs.RemainingAttempts != -1)
                    {
                        line += System.Environment.NewLine + string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), eventArgs.RemainingAttempts);
                    }
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserBlockedPerBadCount:
                    line = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + System.Environment.NewLine +
                           string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), eventArgs.BlockedMinutes);
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserLocked:
                    line = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + System.Environment.NewLine +
                           LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
            }

            return line;
        }

        /// <summary>
        /// Handles neither InvalidUser nor UnableToLogin, so both return null here. Authorization
        /// failure asks for a higher-level password instead of reporting insufficient rights.
        /// </summary>
        public static string GetPasswordWarning(Studio.Data.Security.PasswordEventArgs eventArgs)
        {
            string          line    = null;
            switch (eventArgs.AuthentMode)
            {
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Success:
                    line = String.Empty;
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_Authorization:
                    line = LanguageResources.GetString("HigherLevelPasswordIsRequired");
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_BadPassword:
                    line = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_TooManyAttempts:
                    line = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    if (eventArgs.RemainingAttempts != -1)
                    {
                        line += System.Environment.NewLine + string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), eventArgs.RemainingAttempts);
                    }
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserBlockedPerBadCount:
                    line = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + System.Environment.NewLine +
                           string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), eventArgs.BlockedMinutes);
                    break;
                case Studio.Data.Security.DeviceAuthenticationRequestHandler.AuthenticationMode.Fail_UserLocked:
                    line = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + System.Environment.NewLine +
                           LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
            }

            return line;
        }
    }





    public class Utils
    {
        #region IO

        /// <summary>
        /// Check if file exist. Throw exception if not found.
        /// </summary>
        /// <param name="path">Path to file</param>
        public static void CheckIfFileExists(string path)
        {
            // Throws a plain Exception rather than FileNotFoundException, so callers cannot tell
            // this failure apart by its type.
            if (!File.Exists(path))
            {
                throw new Exception(string.Format("'{0}' file not found.", path));
            }
        }

        /// <summary>
        /// Check if directory exist. Throw exception if not found.
        /// </summary>
        /// <param name="pathToDir">Path to directory</param>
        public static void CheckIfDirectoryExists(string pathToDir)
        {
            // Trailing separators of both kinds are removed before the check and before the
            // message. For example "logs//" is checked as "logs", while a path of only separators
            // trims to empty and is reported missing.
            pathToDir = pathToDir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);

            if (!Directory.Exists(pathToDir))
            {
                throw new Exception(string.Format("Directory '{0}' does not exist.", pathToDir));
            }
        }
        #endregion

        /// <summary>
        /// Parse DateTime from list of strings.
        /// </summary>
        /// <param name="list">List of arguments forming DateTime</param>
        /// <param name="date">Parsed DateTime</param>
        public static void ParseDate(List<string> list, ref DateTime date)
        {
            // Joins the pieces with single spaces, e.g. { "a", "b" } becomes "a b"; an empty list
            // gives an empty string, which fails to parse.
            var dateString = string.Join(" ", list.ToArray());

            try
            {
                // Parsed with the current culture's rules. On failure, date is left as the caller
                // passed it, because the assignment never runs. Only FormatException is turned
                // into the readable Exception; other exception types propagate unchanged.
                date = Convert.ToDateTime(dateString);
            }
            catch (System.FormatException)
            {
                throw new Exception(string.Format("'{0}' was not recognized as a valid date time.", dateString));
            }
        }
    }
}
