/*
 * Provides stateless static helpers that sit between the data facade, driver connection results
 * and localized resources. One path resolves a device port's default connection to its proxy in
 * the facade. The next turns that proxy's test-connection flags and device details into at most
 * one name line and one error or enquiry text. Other helpers map external-platform message ids to
 * localized strings, search the facade's supported device types for one whose models include a
 * given reference, and check a single character against a printable ASCII range. The only shared
 * state is the read-only id-to-message table, which is built once in the static initializer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Logger;
using Studio.Data.Driver;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.File;

namespace Studio.Data.Facade
{
    /// <summary>
    /// Toolbox containing public utility methods.
    /// </summary>
    public class Toolbox
    {
        /// <summary>
        /// Retrieves the connection proxy that is related to the default connection of the given device port.
        /// </summary>
        /// <param name="devicePort">Device port for which relying connection is retrieved.</param>
        /// <param name="dataFacade">Data facade containing all proxy objects.</param>
        /// <returns>Connection proxy that is related to the default connection of the given device port; null if cannot be determined.</returns>
        public static IConnectionProxy GetDefaultConnectionProxy(DataDevicePort devicePort, IDataFacade dataFacade)
        {
            // Either argument being null ends the lookup early with null, so callers must treat
            // null as "cannot be determined" rather than as an error.
            if (devicePort == null || dataFacade == null)
                return null;

            // A port without a default connection has nothing to resolve, so null is returned in
            // that case as well.
            DataConnection connection = devicePort.DefaultConnection;

            if (connection == null)
                return null;

            // Membership is checked first so the indexer below is only used with a key the
            // collection holds; a keyed collection indexer throws for a missing key.
            if (!dataFacade.Proxies.Contains(connection))
                return null;

            // The as cast yields null when the stored proxy exists but is not a connection proxy.
            return dataFacade.Proxies[connection] as IConnectionProxy;
        }

        /// <summary>
        /// Retrieves the status message texts that consider the given test connection result and relative driver.
        /// </summary>
        /// <param name="connection">Connection proxy that delivers information via <c>TestConnectionResult</c>.</param>
        /// <param name="manager">Driver manager that provides driver information.</param>
        /// <param name="result">True if connection test succeeded.</param>
        /// <returns>Array of strings each containing a message text; empty array if no messages.</returns>
        public static string[] GetConnectionStatusMessages(IConnectionProxy connection, IDriverManager manager, bool result)
        {
            // Both texts start empty and are added to the result only if a branch below fills
            // them, so an unset text never produces an empty entry.
            string szMessage = string.Empty;
            string szError = string.Empty;

            // With a null connection neither text is set, and the method returns an empty array.
            if (connection != null)
            {
                // The first two checks compare the whole result for equality, so they hold only
                // when the result is exactly that value; the rest test single flags with
                // IsFlagSet.
                bool bCannotOpenPort = (connection.TestConnectionResult == TestConnectionResultEnum.CouldNotOpenPort);
                bool bFail = (connection.TestConnectionResult == TestConnectionResultEnum.Fail);
                // These four are negated, so each is true when its problem flag is absent; the
                // error chain below tests their negation.
                bool bDataModelIsInstalled = !connection.IsFlagSet(TestConnectionResultEnum.DataModelNotInstalled);
                bool bRelayIsConnected = !connection.IsFlagSet(TestConnectionResultEnum.RelayNotConnected);
                bool bValidPassword = !connection.IsFlagSet(TestConnectionResultEnum.InvalidPassword);
                bool bConnectionAlreadyAccociated = !connection.IsFlagSet(TestConnectionResultEnum.TheConnectedDeviceAlreadyAccociates);
                bool bModemIsNotDefined = connection.IsFlagSet(TestConnectionResultEnum.ModemIsNotDefined);
                bool bPortIsBusy = connection.IsFlagSet(TestConnectionResultEnum.IDE_PortIsBusy);
                bool bCanReadDataFromDevice = connection.IsFlagSet(TestConnectionResultEnum.IDE_CanReadDataFromDevice);
                bool bConnectionContainsDevice = connection.IsFlagSet(TestConnectionResultEnum.IDE_ConnectionContainsDevice);
                bool bSerialExisted = connection.IsFlagSet(TestConnectionResultEnum.IDE_SearchConnectionSerialNumberExisted);
                bool bIDE_ProduceNameExisted = connection.IsFlagSet(TestConnectionResultEnum.IDE_ProduceNameExisted);
                bool bIDE_DeviceModelNoExisted = connection.IsFlagSet(TestConnectionResultEnum.IDE_SearchConnectionDeviceModelNoExisted);
                bool bIDE_SoftwareReferenceExisted = connection.IsFlagSet(TestConnectionResultEnum.IDE_SearchConnectionSoftwareReferenceExisted);
                bool bIDE_SearchConnectionSerialNumberDifferent = connection.IsFlagSet(TestConnectionResultEnum.IDE_SearchConnectionSerialNumberDifferent);
                bool bIDE_SearchConnectionDeviceModelNoPartiallyDifferent = connection.IsFlagSet(TestConnectionResultEnum.IDE_SearchConnectionDeviceModelNoPartiallyDifferent);
                bool bIde_TerminateSelectedConnection = connection.IsFlagSet(TestConnectionResultEnum.IDE_TerminateSelectedConnection);
                bool bIDE_AskChoiceToFindDiffConnectionDevice = connection.IsFlagSet(TestConnectionResultEnum.IDE_AskChoiceToFindDiffConnectionDevice);
                // These placeholders stay in the message only when the connection has no
                // DataDevice ancestor to supply real values.
                string szIDEDeviceModel = "???"; // Not localize as it is substitution text
                string szIDESoftRef = "???"; // Not localize as it is substitution text
                string szIDESerial = "???"; // Not localize as it is substitution text

                // Retrieve device details from IDE
                DataDevice device = connection.Data.GetFirstParentByType<DataDevice>();
                if (device != null)
                {
                    // Values taken from the device may themselves be null or empty, and the empty
                    // checks in the detail block then leave those lines out.
                    szIDEDeviceModel = device.PresentedModel;
                    szIDESoftRef = device.DeviceMinorSoftwareVersion;
                    szIDESerial = device.Serial;
                }

                // Retrieve connected device details
                string szConnectionDeviceModel = string.Empty;
                string szConnectionSoftwareReference = string.Empty;
                string szConnectionSerial = string.Empty;
                // Without an association helper the values read from the device stay empty, so the
                // detail block omits every "read from device" line.
                IAssociationHelper associatedProxy = connection.AssociationHelper;
                if (associatedProxy != null)
                {
                    szConnectionDeviceModel = associatedProxy.PresentedModel();
                    szConnectionSoftwareReference = associatedProxy.MinorSoftwareVersion();
                    szConnectionSerial = associatedProxy.Serial();
                }

                // Make up the warning message
                if (bCannotOpenPort)
                {
                    // Each simple error is the localized "Error" label and a localized reason
                    // joined as "{0}: {1}".
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("CannotOpenPort"));
                }
                else if (bFail)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("ConnectionFail"));
                }
                else if (!bRelayIsConnected)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("RelayIsNotConnected"));
                }
                else if (!bDataModelIsInstalled)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("DataModelIsNotInstalled"));
                }
                else if (!bValidPassword)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("InvalidPassword"));
                }
                else if (bModemIsNotDefined)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("ModemIsNotDefined"));
                }
                else if (bPortIsBusy)
                {
                    // This branch fires when the busy flag is set, so the flag has to be
                    // clear for the checks below to be reached.
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("PortIsBusy"));
                }
                else if (!bCanReadDataFromDevice)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("CannotReadDataFromDevice"));
                }
                else if (!bConnectionContainsDevice)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("ConnectionIsNotRelatedToAnyDevice"));
                }
                else if (!bConnectionAlreadyAccociated)
                {
                    szError = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("TheConnectedDeviceAlreadyAccociates"));
                }
                else if (bIDE_ProduceNameExisted)
                {
                    // When the serial-number-different flag is set, this branch leaves the error
                    // empty. The name line below is also suppressed because this branch's flag is
                    // set, so the method returns an empty array.
                    if (!bIDE_SearchConnectionSerialNumberDifferent)
                    {
                        // The localized format receives the localized serial field name supplied
                        // by the association helper and the serial read from the connected device.
                        szError = string.Format(LanguageResources.GetString("TheSelectedDeviceInStudioExplorerIsNotYetAssociatedWithADeviceDoYouWantToAssociate")
                            , LanguageResources.GetString(associatedProxy.SerialFieldName()), szConnectionSerial);
                    }
                }
                else if (bIDE_AskChoiceToFindDiffConnectionDevice || bIde_TerminateSelectedConnection)
                {
                    #region This block of codes composes the warning message string.
                    // This block runs only when no earlier error matched and one of the two choice
                    // flags is set. It builds a header (szDetail), a per-field comparison list
                    // (sbDes) and a closing question (szEnquire).
                    string szDetail = string.Empty;
                    string szEnquire = string.Empty;
                    // Up to three fields can count as unmatched: serial, device model and software
                    // reference. The count selects between a single-field header and a generic
                    // header with per-field labels.
                    int iNoMatchedCount = 0;        // Number of details don't matched.
                    if (!bSerialExisted && !string.IsNullOrEmpty(szIDESerial))
                    {
                        iNoMatchedCount += 1;
                    }
                    // The model counts as unmatched unless both the model-existed flag and the
                    // partially-different flag are set.
                    if (!(bIDE_DeviceModelNoExisted && bIDE_SearchConnectionDeviceModelNoPartiallyDifferent))
                    {
                        iNoMatchedCount += 1;
                    }
                    if (!bIDE_SoftwareReferenceExisted && !string.IsNullOrEmpty(szIDESoftRef))
                    {
                        iNoMatchedCount += 1;
                    }
                    StringBuilder sbDes = new StringBuilder();
                    // For example, if serial and software reference both mismatch, the count is 2.
                    // The generic header is used, and each mismatched field below gets its own
                    // label line.
                    if (iNoMatchedCount > 1)
                    {
                        szDetail = LanguageResources.GetString("TheDeviceYouAreConnectedToDoesNotMatchTheRecordedDetails");
                    }
                    // This leading newline separates the header from the comparison lines that
                    // follow.
                    sbDes.AppendLine();
                    if (!bSerialExisted && !string.IsNullOrEmpty(szIDESerial))
                    {
                        // With exactly one mismatch, the header names that field, so no separate
                        // label is written into the list.
                        if (iNoMatchedCount == 1)
                        {
                            if (string.IsNullOrEmpty(szDetail))
                            {
                                szDetail = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("SerialNumber"));
                            }
                        }
                        else
                        {
                            sbDes.Append(LanguageResources.GetString(associatedProxy.SerialFieldName()));
                            sbDes.AppendLine();
                        }
                        if (!string.IsNullOrEmpty(szIDESerial))
                        {
                            sbDes.AppendFormat("    {0}  {1}", szIDESerial, LanguageResources.GetString("S1Studio"));
                            sbDes.AppendLine();
                        }
                        // The device-side value is listed only if the association helper returned
                        // a non-empty serial.
                        if (!string.IsNullOrEmpty(szConnectionSerial))
                        {
                            sbDes.AppendFormat("    {0}  {1}", szConnectionSerial, LanguageResources.GetString("ReadFromDevice"));
                            sbDes.AppendLine();
                        }
                    }

                    // This condition is the same as the one used for counting, written with
                    // negated operands, so a model line appears exactly when the model was
                    // counted.
                    if (!bIDE_DeviceModelNoExisted || !bIDE_SearchConnectionDeviceModelNoPartiallyDifferent)
                    {
                        // With a single model mismatch, szDetail is still empty here. The first
                        // check picks "does not match" when the model was not found, and the
                        // second picks "does not fully match" when the model was found but differs
                        // partially.
                        if (iNoMatchedCount == 1)
                        {
                            if (!bIDE_DeviceModelNoExisted && string.IsNullOrEmpty(szDetail))
                            {
                                szDetail = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("DeviceModel"));
                            }
                            if (!bIDE_SearchConnectionDeviceModelNoPartiallyDifferent && string.IsNullOrEmpty(szDetail))
                            {
                                szDetail = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotFullyMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("DeviceModel"));
                            }
                        }
                        else
                        {
                            sbDes.Append(LanguageResources.GetString("DeviceModel"));
                            sbDes.AppendLine();
                        }
                        if (!string.IsNullOrEmpty(szIDEDeviceModel))
                        {
                            sbDes.AppendFormat("    {0}  {1}", szIDEDeviceModel, LanguageResources.GetString("S1Studio"));
                            sbDes.AppendLine();
                        }
                        if (!string.IsNullOrEmpty(szConnectionDeviceModel))
                        {
                            sbDes.AppendFormat("    {0}  {1}", szConnectionDeviceModel, LanguageResources.GetString("ReadFromDevice"));
                            sbDes.AppendLine();
                        }
                    }

                    // The software reference is handled like the serial: it is counted and listed
                    // only when the flag is missing and the stored reference is non-empty.
                    if (!bIDE_SoftwareReferenceExisted && !string.IsNullOrEmpty(szIDESoftRef))
                    {
                        if (iNoMatchedCount == 1)
                        {
                            if (string.IsNullOrEmpty(szDetail))
                            {
                                szDetail = string.Format(LanguageResources.GetString("TheDetailStoredForThisDeviceDoesNotMatchTheDetailReadFromTheDevice"), LanguageResources.GetString("SoftwareReference"));
                            }
                        }
                        else
                        {
                            sbDes.Append(LanguageResources.GetString("SoftwareReference"));
                            sbDes.AppendLine();
                        }
                        if (!string.IsNullOrEmpty(szIDESoftRef))
                        {
                            sbDes.AppendFormat("    {0}  {1}", szIDESoftRef, LanguageResources.GetString("S1Studio"));
                            sbDes.AppendLine();
                        }
                        if (!string.IsNullOrEmpty(szConnectionSoftwareReference))
                        {
                            sbDes.AppendFormat("    {0}  {1}", szConnectionSoftwareReference, LanguageResources.GetString("ReadFromDevice"));
                            sbDes.AppendLine();
                        }
                    }

                    // Build up tail message which asking user choice
                    if (bIde_TerminateSelectedConnection)
                    {
                        szEnquire = string.Format("{0}\n{1}", LanguageResources.GetString("TheConnectionHasBeenTerminated"), LanguageResources.GetString("UseQuickConnectToCreateANewMatchingDevice"));
                    }
                    else if (bIDE_SearchConnectionSerialNumberDifferent)
                    {
                        szEnquire = LanguageResources.GetString("DoYouWantToReAssociateThisDevice");
                    }
                    else
                    {
                        szEnquire = LanguageResources.GetString("DoYouWantToAssociateThisDevice");
                    }

                    // If nothing was counted as unmatched, the header is empty and the list holds
                    // only the newline, so the text starts with blank lines before the enquiry.
                    szError = string.Format("{0}\n{1}\n{2}", szDetail, sbDes.ToString(), szEnquire);
                    #endregion
                }

                // The name line is added only outside the association and choice cases, so it can
                // appear alongside a simple error. For example, a port that cannot be opened
                // yields ["Name: <connection name>", "Error: <reason>"].
                if (!bIDE_ProduceNameExisted && !bIde_TerminateSelectedConnection && !bIDE_AskChoiceToFindDiffConnectionDevice)
                {
                    szMessage = string.Format("{0}: {1}", LanguageResources.GetString("Name"), connection.Name);
                }
            }

            // Order is fixed: the name line first, then the error or enquiry text.
            List<string> messages = new List<string>();

            if (!string.IsNullOrEmpty(szMessage))
            {
                messages.Add(szMessage);
            }

            if (!string.IsNullOrEmpty(szError))
            {
                messages.Add(szError);
            }

            return messages.ToArray();
        }

        /// <summary>
        /// Each entry stores a delegate, so the resource string is fetched when a message is
        /// requested rather than once when this static table initializes.
        /// </summary>
        private static readonly Dictionary<int, Func<string>> msgIdLocalizationMapping = new Dictionary<int, Func<string>>
        {
            { 0, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_0") },
            { -1, () => Melrovex.Globalization.LanguageResources.GetString("Error") },
            { -2, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_2") },
            { -98, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_98") },
            { -1001, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1001") },
            { -1002, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1002") },
            { -1003, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1003") },
            { -1004, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1004") },
            { -1005, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1005") },
            { -1006, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1006") },
            { -1010, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1010") },
            { -1014, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1014") },
            { -1016, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1016") },
            { -1018, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1018") },
            { -1020, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1020") },
            { -1021, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1021") },
            { -1022, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1022") },
            { -1023, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1023") },
            { -1024, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1024") },
            { -1026, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1026") },
            { -1027, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1027") },
            { -1028, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1028") },
            { -1029, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1029") },
            { -1030, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1030") },
            { -1032, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1032") },
            { -1033, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1033") },
            { -1035, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1035") },
            { -1036, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1036") },
            { -1037, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1037") },
            { -1038, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1038") },
            { -1039, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1039") },
            { -1040, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1040") },
            { -1041, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1041") },
            { -1042, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1042") },
            { -1043, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1043") },
            { -1044, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1044") },
            { -1045, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1045") },
            { -1046, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1046") },
            { -1048, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1048") },
            { -1049, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1049") },
            { -1050, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1050") },
            { -1051, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1051") },
            { -1052, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1052") },
            { -1053, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1053") },
            { -1054, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1054") },
            { -1055, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1055") },
            { -1056, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1056") },
            { -1057, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1057") },
            { -1058, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1058") },
            { -1059, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1059") },
            { -1060, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1060") },
            { -1061, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1061") },
            { -1062, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1062") },
            { -1063, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_1063") },
            { -3025, () => Melrovex.Globalization.LanguageResources.GetString("ExtPlatMsgQueue_Minus_3025") }
        };

        /// <summary>
        /// Translates an external-platform message id into localized text through the table above.
        /// </summary>
        public static string GetExtPlatformLocalizedMessage(int iMsgId)
        {
            // A missing id is not an error; TryGetValue simply selects the fallback branch.
            if (msgIdLocalizationMapping.TryGetValue(iMsgId, out Func<string> func))
            {
                return func();
            }
            else
            {
                // The fallback text is not localized and embeds the id; for example, id 5 has no
                // entry and yields "Localized message for the given id unavailable: 5.".
                return $"Localized message for the given id unavailable: {iMsgId}.";
            }
        }

        /// <summary>
        /// Find in data models for matching a hardware version and theindependent device type.
        /// </summary>
        /// <param name="dataFacade">IDataFacade instance.</param>
        /// <param name="deviceTypeRaw">Device type raw in IDE.</param>
        /// <param name="deviceReference">Device reference in IDE.</param>
        public static string FindInDataModelsCorrespondingDeviceType(
            IDataFacade dataFacade, string deviceTypeRaw, string deviceReference)
        {
            // A null facade or an empty raw type cannot match anything, so null is returned before
            // any device types are enumerated.
            if (dataFacade == null || string.IsNullOrEmpty(deviceTypeRaw))
            {
                return null;
            }

            // Types are checked in the order the facade returns them, and the first type that
            // satisfies both tests wins.
            foreach (ARelayType relayType
                in dataFacade.GetSupoortedDeviceTypes(1))
            {
                // Contains is a case-sensitive substring test, so any type name that includes the
                // raw type text qualifies, not only an exact match.
                if (relayType.Name.Contains(deviceTypeRaw))
                {
                    // The models are loaded before they are searched, because FirstOrDefault only
                    // sees entries that are present in the collection.
                    relayType.Models.Load();
                    // Model names are compared with string equality, which is ordinal and
                    // case-sensitive; a null reference matches only a model whose name is null.
                    if (relayType.Models.FirstOrDefault(x => x.Name == deviceReference)
                        != null)
                    {
                        // The returned name comes from the models collection's parent, cast to
                        // ARelayType, not from the loop variable directly.
                        return ((ARelayType)(relayType.Models.Parent)).Name;
                    }
                }
            }

            // Null is also returned when no type name contains the raw text or no model carries
            // the reference.
            return null;
        }

        /// <summary>
        /// Is Cyber Security char valid?
        /// </summary>
        public static bool IsCyberSecurityASCIIValidChar(char toCheck)
        {
            // Convert the char to a byte array
            byte[] vb = Encoding.ASCII.GetBytes(toCheck.ToString());

            // Convert back to string
            string converted = Encoding.ASCII.GetString(vb);

            // Make sure conversion succeeded
            if (toCheck.ToString() != converted)
                return false;

            // Make sure within required range
            foreach (byte b in vb)
            {
                // The accepted range is 33 to 122 inclusive, from '!' to 'z'. Space (32) fails,
                // and so do '{', '|', '}' and '~' (123–126), even though they are ASCII. A
                // non-ASCII character already fails the round-trip check above, because ASCII
                // encoding replaces it with '?'.
                if (b < 33 || b > 122)
                    return false;
            }

            // All is well
            return true;
        }
    }
}
