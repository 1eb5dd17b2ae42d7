/*
 * Keeps the program's connection state with one or three P746 devices in static fields and routes
 * every open, read, log-off and close through the single CourierWrapper in gCourierObj.
 * InitCourierSettings must run first to create that wrapper. InitCommunicationSettings then seeds
 * the front serial, rear serial and Ethernet schemes and the active settings from defaults.
 * UpdateGlobalSettings copies the chosen scheme into ActiveCommunicationSettings, and each
 * successful open pushes those transaction values to the wrapper. HandleConnectToP746 opens a
 * serial link or per-phase Ethernet links, reads model, box mode, phase, voltage check and zone
 * through ReadDeviceData, and rejects devices whose mode or IED type differ from the scheme. An
 * optional ping probe, switched by a registry value, gates each Ethernet open.
 */
using Courier_Wrapper;
using System;
using System.Net.NetworkInformation;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using MelbeZo.Communication_Settings;
using MelbeZo.Trace_model;
using Microsoft.Win32;
using MelbeZo.Globals;

namespace MelbeZo.Communication_Settings
{
    /// <summary>
    /// Every member is static, so the fields below act as program-wide shared state for whichever
    /// phase connections are currently open.
    /// </summary>
    public class Communication
    {
        /// <summary>
        /// Stays null until InitCourierSettings runs; every other method dereferences it without a
        /// check, so calling any of them first throws.
        /// </summary>
        public static CourierWrapper gCourierObj = null;
        /// <summary>
        /// Set by HandleConnectToP746 from HandleReadP746Data: true only when the device was read
        /// and its mode and IED type matched the scheme. The serial path writes only the phase A
        /// flag.
        /// </summary>
        public static bool gP746PhaseAConnectionStatus;
        public static bool gP746PhaseBConnectionStatus;
        public static bool gP746PhaseCConnectionStatus;
        /// <summary>
        /// Filled from the isSecure output of OpenEthernetPort. In LogOffDevice a true value skips
        /// logging off that phase. In three-box connect a false value makes the connection close
        /// right after a successful read.
        /// </summary>
        public static bool gP746PhaseAIsSecureConnection;
        public static bool gP746PhaseBIsSecureConnection;
        public static bool gP746PhaseCIsSecureConnection;
        /// <summary>
        /// Connection handle returned by OpenEthernetPort and later passed to
        /// CloseEthernetConnectionWithP746. HandleReadP746Data treats 0 as meaning there is no
        /// Ethernet handle and closes by the active communication type instead.
        /// </summary>
        public static uint gP746PhaseAPtrConnAddress;
        public static uint gP746PhaseBPtrConnAddress;
        public static uint gP746PhaseCPtrConnAddress;
        /// <summary>
        /// Poll interval in milliseconds; InitCommunicationSettings sets it to 2000.
        /// </summary>
        public static int gPollTimer;
        /// <summary>
        /// Trip latch period in milliseconds; InitCommunicationSettings sets it to 1000.
        /// </summary>
        public static int gTripLatchPeriod;

        /// <summary>
        /// Timestamps in milliseconds since local midnight, all seeded with the same value at
        /// initialisation.
        /// </summary>
        public static double gLastTripLatchPhaseA;
        public static double gLastTripLatchPhaseB;
        public static double gLastTripLatchPhaseC;

        /// <summary>
        /// Device data read for each phase. A serial connection only ever fills gDevicePhaseAData.
        /// </summary>
        public static DeviceData gDevicePhaseAData;
        public static DeviceData gDevicePhaseBData;
        public static DeviceData gDevicePhaseCData;

        /// <summary>
        /// Must be called before any method that touches gCourierObj. Calling it again replaces the
        /// wrapper without closing connections held by the old one.
        /// </summary>
        public static void InitCourierSettings()
        {
            gCourierObj = new CourierWrapper(new CybersecurityUIProvider());
        }

        /// <summary>
        /// Resets every scheme to its defaults and selects front serial as the active scheme, so
        /// after this call the active settings and the front serial settings hold the same values.
        /// </summary>
        public static void InitCommunicationSettings()
        {
            /* By default SERIAL Communication over Front COM port */
            ActiveCommunicationSettings.gActiveCommType = CommunicationType.SERIAL;
            ActiveCommunicationSettings.gActiveCommScheme = CommunicationScheme.FRONT_SERIAL;

            // The active RS232 and transaction values take the front serial defaults, matching the
            // FRONT_SERIAL scheme selected above.
            CopyToGlobalSettings(DefaultConnectionsSettings.SerialPortSettings);
            CopyToGlobalSettings(DefaultConnectionsSettings.FrontSerialTransactionValues);

            // Front and rear schemes share the same port defaults but receive different default
            // transaction values.
            CopyToFrontSerialScheme(DefaultConnectionsSettings.SerialPortSettings);
            CopyToFrontSerialScheme(DefaultConnectionsSettings.FrontSerialTransactionValues);

            CopyToRearSerialScheme(DefaultConnectionsSettings.SerialPortSettings);
            CopyToRearSerialScheme(DefaultConnectionsSettings.RearSerialTransactionValues);

            /* Default IP Address : '0.0.0.0' */
            CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr = "0.0.0.0";
            // With boFixedTcpPort false, OpenConnectionsWithP746Ethernet passes port 0 whatever
            // u16TcpPortNo holds. Likewise bBayAddr is sent only when boAttachedToBayUnit is true.
            CommunicationSettings.gEthernetSettingsPhaseA.boFixedTcpPort = false;
            CommunicationSettings.gEthernetSettingsPhaseA.u16TcpPortNo = 0;
            CommunicationSettings.gEthernetSettingsPhaseA.boAttachedToBayUnit = false;
            CommunicationSettings.gEthernetSettingsPhaseA.bBayAddr = 0;
            // Each phase defaults to device address 1.
            CommunicationSettings.gEthernetSettingsPhaseA.bDevAddress = 1;

            CommunicationSettings.gEthernetSettingsPhaseB.strIpAddr = "0.0.0.0";
            CommunicationSettings.gEthernetSettingsPhaseB.boFixedTcpPort = false;
            CommunicationSettings.gEthernetSettingsPhaseB.u16TcpPortNo = 0;
            CommunicationSettings.gEthernetSettingsPhaseB.boAttachedToBayUnit = false;
            CommunicationSettings.gEthernetSettingsPhaseB.bBayAddr = 0;
            CommunicationSettings.gEthernetSettingsPhaseB.bDevAddress = 1;

            CommunicationSettings.gEthernetSettingsPhaseC.strIpAddr = "0.0.0.0";
            CommunicationSettings.gEthernetSettingsPhaseC.boFixedTcpPort = false;
            CommunicationSettings.gEthernetSettingsPhaseC.u16TcpPortNo = 0;
            CommunicationSettings.gEthernetSettingsPhaseC.boAttachedToBayUnit = false;
            CommunicationSettings.gEthernetSettingsPhaseC.bBayAddr = 0;
            CommunicationSettings.gEthernetSettingsPhaseC.bDevAddress = 1;

            // Ethernet transaction values are shared by all three phases; there is no per-phase
            // copy.
            CopyToEthernetScheme(DefaultConnectionsSettings.EthernetTransactionValues);

            /* Default poll timer value is 2 sec */
            gPollTimer = 2000;

            /* Trip Latch Period default set to 1 sec */
            gTripLatchPeriod = 1000;
            // TimeOfDay.TotalMilliseconds counts from local midnight, so 13:00:00 gives
            // 46,800,000. The value restarts near zero after midnight.
            double dCurrentTime = System.DateTime.Now.TimeOfDay.TotalMilliseconds;
            gLastTripLatchPhaseC = dCurrentTime;
            gLastTripLatchPhaseB = dCurrentTime;
            gLastTripLatchPhaseA = dCurrentTime;
        }

        /// <summary>
        /// Uses the active RS232 settings, so UpdateGlobalSettings or InitCommunicationSettings
        /// must have filled them first. The bDevAddress field is not used to open the port.
        /// </summary>
        public static bool OpenConnectionsWithP746Serial()
        {
            var bConnStatus = gCourierObj.OpenComPort(
                ActiveCommunicationSettings.gRS232Settings.bComPortNo,
                ActiveCommunicationSettings.gRS232Settings.u16BaudRate,
                ActiveCommunicationSettings.gRS232Settings.cParity);

            /* If communication is opened then update the transaction values */
            if (bConnStatus)
            {
                // Transaction values are pushed only once the port is open. A failed open leaves
                // the wrapper's previous values in place.
                UpdateCourierTransactionValues();
            }

            return bConnStatus;
        }

        public static bool OpenConnectionsWithP746Ethernet(EthernetPortSettings stEthernetSettings, out bool isSecure, out uint connPtr)
        {
            // Both stay 0 unless the settings enable bay attachment or a fixed port, so a disabled
            // option always sends 0.
            byte bBayAddr = 0;
            ushort bTcpPort = 0;

            if (stEthernetSettings.boAttachedToBayUnit)
            {
                bBayAddr = stEthernetSettings.bBayAddr;
            }

            if (stEthernetSettings.boFixedTcpPort)
            {
                bTcpPort = stEthernetSettings.u16TcpPortNo;
            }

            // The open call blocks, so the wait cursor is shown for its duration and restored on
            // both the failure and the success path.
            Cursor.Current = Cursors.WaitCursor;

            // On failure the outputs isSecure and connPtr still hold whatever the wrapper
            // assigned, and the caller's fields bound to them are overwritten.
            if (!gCourierObj.OpenEthernetPort(stEthernetSettings.strIpAddr, bTcpPort, bBayAddr, stEthernetSettings.bDevAddress, out isSecure, out connPtr))
            {
                Cursor.Current = Cursors.Default;
                return false;
            }

            Cursor.Current = Cursors.Default;

            // As with serial, the active transaction values reach the wrapper only after a
            // successful open.
            UpdateCourierTransactionValues();

            return true;
        }

        /// <summary>
        /// Closes by the active communication type rather than by handle, so it is the close used
        /// for serial links and for the catch-all cleanup in LogOffDevice.
        /// </summary>
        public static void CloseConnectionsWithP746()
        {
            gCourierObj.CloseCommunications(ActiveCommunicationSettings.gActiveCommType);
        }

        /// <summary>
        /// Logs off each configured device by opening a fresh connection, sending the log-off and
        /// closing that connection again. Any exception is traced and followed by a close by active
        /// type.
        /// </summary>
        public static void LogOffDevice(teP746Mode gActiveSchemeP746Mode, teIED eSchemeIED)
        {
            try
            {
                if (CommunicationType.SERIAL == ActiveCommunicationSettings.gActiveCommType)
                {
                    /* Handling Serial Communication */
                    HMI_Trace.TraceLine("Opening SERIAL connection to P746 to logout device...");
                    if (OpenConnectionsWithP746Serial())
                    {
                        // The serial link is closed only when it opened; a failed open is just
                        // traced.
                        gCourierObj.LogOffDevice(ActiveCommunicationSettings.gRS232Settings.bDevAddress);
                        CloseConnectionsWithP746();
                    }
                    else
                    {
                        HMI_Trace.TraceLine("<- HandleConnectToP746", "Failed", "OpenConnectionWithP746Serial : LogOffDevice", "SERIAL_PORT_ERROR");
                    }
                }
                else
                {
                    /* Handling Ethernet Communication */

                    if (teP746Mode.One_Box_Mode == gActiveSchemeP746Mode)
                    {
                        // A phase whose last connection was secure is skipped entirely. Otherwise
                        // the open overwrites that phase's secure flag and handle fields.
                        if (!gP746PhaseAIsSecureConnection)
                        {
                            HMI_Trace.TraceLine("Opening ETHERNET 1 Box Mode connection to P746 to logout device...");
                            // The && short-circuits, so OpenConnectionsWithP746Ethernet is not
                            // attempted when the ping probe fails. Either failure leads to the
                            // same trace line.
                            if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseA, out gP746PhaseAIsSecureConnection, out gP746PhaseAPtrConnAddress))
                            {
                                gCourierObj.LogOffDevice(CommunicationSettings.gEthernetSettingsPhaseA.bDevAddress);
                                // Closes only this phase's handle, leaving any other open phase
                                // connections alone.
                                CloseEthernetConnectionWithP746(gP746PhaseAPtrConnAddress);
                            }
                            else
                            {
                                HMI_Trace.TraceLine("<- HandleConnectToP746", "Failed", "OpenConnectionWithP746Ethernet : LogOffDevice", "1 box", "TCP_PORT_ERROR");
                            }
                        }
                    }
                    else
                    {
                        /* Phase A Rear ETHERNET Connection */
                        if (!gP746PhaseAIsSecureConnection)
                        {
                            HMI_Trace.TraceLine("Opening ETHERNET 3 Box Mode Phase A connection to P746 to logout device...");
                            if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseA, out gP746PhaseAIsSecureConnection, out gP746PhaseAPtrConnAddress))
                            {
                                gCourierObj.LogOffDevice(CommunicationSettings.gEthernetSettingsPhaseA.bDevAddress);
                                CloseEthernetConnectionWithP746(gP746PhaseAPtrConnAddress);
                            }
                            else
                            {
                                HMI_Trace.TraceLine("<- HandleConnectToP746", "Failed", "OpenConnectionWithP746Ethernet : LogOffDevice", "3 box", "Phase A", "TCP_PORT_ERROR");
                            }
                        }

                        /* Phase B Rear ETHERNET Connection */
                        if (ActiveCommunicationSettings.gP746PhaseBEnabled)
                        {
                            if (!gP746PhaseBIsSecureConnection)
                            {
                                HMI_Trace.TraceLine("Opening ETHERNET 3 Box Mode Phase B connection to P746 to logout device...");
                                if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseB.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseB, out gP746PhaseBIsSecureConnection, out gP746PhaseBPtrConnAddress))
                                {
                                    gCourierObj.LogOffDevice(CommunicationSettings.gEthernetSettingsPhaseB.bDevAddress);
                                    CloseEthernetConnectionWithP746(gP746PhaseBPtrConnAddress);
                                }
                                else
                                {
                                    HMI_Trace.TraceLine("<- HandleConnectToP746", "Failed", "OpenConnectionWithP746Ethernet : LogOffDevice", "3 box", "Phase B", "TCP_PORT_ERROR");
                                }
                            }
                        }

                        /* Phase C Rear ETHERNET Connection */
                        if (ActiveCommunicationSettings.gP746PhaseCEnabled)
                        {
                            if (!gP746PhaseCIsSecureConnection)
                            {
                                HMI_Trace.TraceLine("Opening ETHERNET 3 Box Mode Phase C connection to P746 to logout device...");
                                if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseC.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseC, out gP746PhaseCIsSecureConnection, out gP746PhaseCPtrConnAddress))
                                {
                                    gCourierObj.LogOffDevice(CommunicationSettings.gEthernetSettingsPhaseC.bDevAddress);
                                    CloseEthernetConnectionWithP746(gP746PhaseCPtrConnAddress);
                                }
                                else
                                {
                                    HMI_Trace.TraceLine("<- HandleConnectToP746", "Failed", "OpenConnectionWithP746Ethernet : LogOffDevice", "3 box", "Phase C", "TCP_PORT_ERROR");
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // The trace carries only the exception message. The close after it works by active
                // type, not by the handle that may have been opened.
                HMI_Trace.TraceLine("Error occured during LogOffDevice(): Message: ", e.Message);
                CloseConnectionsWithP746();
            }
        }

        /// <summary>
        /// Closes only the connection identified by the handle, unlike CloseConnectionsWithP746,
        /// which closes by communication type.
        /// </summary>
        public static void CloseEthernetConnectionWithP746(uint ptrConnAddress)
        {
            gCourierObj.CloseCommunication(ptrConnAddress);
        }

        /// <summary>
        /// Returns the wrapper's result for switching to the connection identified by the handle.
        /// </summary>
        public static bool SwitchDefaultEthernetConnectionWithP746(uint ptrConnAddress)
        {
            return gCourierObj.SwitchCommunication(ptrConnAddress);
        }

        public static bool CheckDeviceStatus(byte bDeviceAddress)
        {
            byte bPresenceStatus = 0;

            // Succeeds only when the presence query call returns true and the wrapper's gCommErr
            // is 0 afterwards.
            if (gCourierObj.CheckIfDevPresent(bDeviceAddress, out bPresenceStatus) && gCourierObj.gCommErr == 0)
            {
                return true;
            }
            return false;
        }

        /* Show the communication setup dialog */
        public static void HandleCommSetup()
        {
            // ShowDialog is modal, so this call returns only after the user closes the setup
            // dialog.
            CommunicationSetupDialog commSetup = new CommunicationSetupDialog();
            commSetup.ShowDialog();
        }

        /// <summary>
        /// Reads, in this order, model number, description, serial number, box mode, protected
        /// phase, voltage check and zone, and stops at the first failure. bUserNotified reflects
        /// the last lower-level read attempted, which tells HandleReadP746Data whether it still
        /// needs to show its own message.
        /// </summary>
        private static bool ReadDeviceData(byte bDeviceAddress, out DeviceData stDeviceData, out bool bUserNotified)
        {
            stDeviceData = new DeviceData();
            bUserNotified = false;
            string strValue = null;

            if (!gCourierObj.GetSingleStringValue(bDeviceAddress, CELL_REF.MODEL_NUMBER, out strValue))
            {
                return false;
            }

            // A model number that reads but lacks the P746 prefix fails with bUserNotified false,
            // so the caller reports that no P746 was detected.
            if (strValue.StartsWith(CELL_VALUES.PREFIX_P746_MODEL_NO))
            {
                stDeviceData.strModelNo = strValue;
            }
            else
            {
                return false;
            }

            if (!gCourierObj.GetSingleStringValue(bDeviceAddress, CELL_REF.DEV_DESCRIPTION, out strValue))
            {
                return false;
            }
            stDeviceData.strDescription = strValue;

            if (!gCourierObj.GetSingleStringValue(bDeviceAddress, CELL_REF.SERIAL_NUMBER, out strValue))
            {
                return false;
            }
            stDeviceData.strSerialNo = strValue;

            teP746Mode eP746Mode = new teP746Mode();
            // Box mode is read before the phase because a one-box device protects all phases and
            // skips the phase read.
            if (!GetDeviceBoxMode(bDeviceAddress, out eP746Mode, out bUserNotified))
            {
                return false;
            }
            stDeviceData.eP746Mode = eP746Mode;

            teProtectedPhase eProtectedPhase = new teProtectedPhase();

            if (teP746Mode.One_Box_Mode == stDeviceData.eP746Mode)
            {
                stDeviceData.eProtectedPhase = teProtectedPhase.All_Phases;
            }
            else
            {
                if (!GetPhase(bDeviceAddress, out eProtectedPhase, out bUserNotified))
                {
                    return false;
                }
                stDeviceData.eProtectedPhase = eProtectedPhase;
            }

            bool bProtectionStatus = false;
            // Voltage check and zone are read from the cells of the device's active settings
            // group.
            if (!IsVoltageCheckEnabled(bDeviceAddress, out bProtectionStatus, out bUserNotified))
            {
                return false;
            }
            stDeviceData.bVoltageCheck = bProtectionStatus;

            teZoneType eZoneType = new teZoneType();
            if (!GetZone(bDeviceAddress, out eZoneType, out bUserNotified))
            {
                return false;
            }
            stDeviceData.eZoneType = eZoneType;

            return true;
        }

        /// <summary>
        /// Returns the raw string index cast to teSettingGroup, and Group_1 when the read fails. An
        /// index with no named member still casts, and callers' switches then keep their group 1
        /// default cell.
        /// </summary>
        private static teSettingGroup GetActiveSettingsGroup(byte bDeviceAddress, out bool bUserNotified)
        {
            ushort uiString = 0;
            if (!gCourierObj.GetStringIndex(bDeviceAddress, CELL_REF.ACTIVE_SETTINGS, out uiString, out bUserNotified))
            {
                return teSettingGroup.Group_1;
            }

            return (teSettingGroup)uiString;
        }

        private static bool GetPhase(byte bDeviceAddress, out teProtectedPhase ePhase, out bool bUserNotified)
        {
            // Group 1's cell is the fallback whenever the active group maps to none of the cases
            // below.
            ushort uiActiveGroup = CELL_REF.PROTECTED_PHASE_GROUP_1;

            // The bUserNotified value from this group read is overwritten by the read that
            // follows.
            switch (GetActiveSettingsGroup(bDeviceAddress, out bUserNotified))
            {
                case teSettingGroup.Group_1:
                    uiActiveGroup = CELL_REF.PROTECTED_PHASE_GROUP_1;
                    break;
                case teSettingGroup.Group_2:
                    uiActiveGroup = CELL_REF.PROTECTED_PHASE_GROUP_2;
                    break;
                case teSettingGroup.Group_3:
                    uiActiveGroup = CELL_REF.PROTECTED_PHASE_GROUP_3;
                    break;
                case teSettingGroup.Group_4:
                    uiActiveGroup = CELL_REF.PROTECTED_PHASE_GROUP_4;
                    break;
            }

            ushort uiString = 0;
            // Phase_A is the output whenever the method returns false.
            ePhase = teProtectedPhase.Phase_A;

            if (!gCourierObj.GetStringIndex(bDeviceAddress, uiActiveGroup, out uiString, out bUserNotified))
            {
                return false;
            }

            // Only the three known phase indices succeed. Any other index returns false with
            // Phase_A left in ePhase.
            if (uiString == CELL_VALUES.PHASE_A)
            {
                ePhase = teProtectedPhase.Phase_A;
            }
            else if (uiString == CELL_VALUES.PHASE_B)
            {
                ePhase = teProtectedPhase.Phase_B;
            }
            else if (uiString == CELL_VALUES.PHASE_C)
            {
                ePhase = teProtectedPhase.Phase_C;
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Refreshes only the protected phase of the passed data. On failure deviceData is left
        /// unchanged, and the notification flag is not passed back.
        /// </summary>
        public static bool UpdatePhase(byte bDeviceAddress, ref DeviceData deviceData)
        {
            teProtectedPhase ePhase;
            bool bUserNotified = false;
            if (!GetPhase(bDeviceAddress, out ePhase, out bUserNotified))
            {
                return false;
            }
            else
            {
                deviceData.eProtectedPhase = ePhase;
                return true;
            }
        }

        /// <summary>
        /// Refreshes only the zone type. On failure deviceData is left unchanged. GetZone also
        /// returns true with Zone_1 when its read fails.
        /// </summary>
        public static bool UpdateZoneType(byte bDeviceAddress, ref DeviceData deviceData)
        {
            teZoneType eZone;
            bool bUserNotified = false;
            if (!GetZone(bDeviceAddress, out eZone, out bUserNotified))
            {
                return false;
            }
            else
            {
                deviceData.eZoneType = eZone;
            }
            return true;
        }

        /// <summary>
        /// Refreshes only the voltage check flag, leaving deviceData unchanged when
        /// IsVoltageCheckEnabled returns false.
        /// </summary>
        public static bool UpdateVoltageCheckStatus(byte bDeviceAddress, ref DeviceData deviceData)
        {
            bool bVTEnabled = false;
            bool bUserNotified = false;
            if (!IsVoltageCheckEnabled(bDeviceAddress, out bVTEnabled, out bUserNotified))
            {
                return false;
            }
            else
            {
                deviceData.bVoltageCheck = bVTEnabled;
            }
            return true;
        }

        /// <summary>
        /// Reads the voltage check setting from the cell for the active settings group and converts
        /// its index to a bool.
        /// </summary>
        private static bool IsVoltageCheckEnabled(byte bDeviceAddress, out bool bVTEnabled, out bool bUserNotified)
        {
            ushort uiActiveGroup = CELL_REF.VOLTAGE_CHECK_GROUP_1;

            switch (GetActiveSettingsGroup(bDeviceAddress, out bUserNotified))
            {
                case teSettingGroup.Group_1:
                    uiActiveGroup = CELL_REF.VOLTAGE_CHECK_GROUP_1;
                    break;
                case teSettingGroup.Group_2:
                    uiActiveGroup = CELL_REF.VOLTAGE_CHECK_GROUP_2;
                    break;
                case teSettingGroup.Group_3:
                    uiActiveGroup = CELL_REF.VOLTAGE_CHECK_GROUP_3;
                    break;
                case teSettingGroup.Group_4:
                    uiActiveGroup = CELL_REF.VOLTAGE_CHECK_GROUP_4;
                    break;
            }
            bVTEnabled = false;
            ushort uiString;

            if (!gCourierObj.GetStringIndex(bDeviceAddress, uiActiveGroup, out uiString, out bUserNotified))
            {
                // On a failed read the result is true only when gCommErr equals 273. In that case
                // bVTEnabled stays false and the caller carries on. Any other error code returns
                // false.
                return gCourierObj.gCommErr == 273u;
            }
            // Convert.ToBoolean on a ushort gives false for 0 and true for any other value, so
            // index 1 or 2 both read as enabled.
            bVTEnabled = Convert.ToBoolean(uiString);

            return true;
        }

        /// <summary>
        /// Reads the zone setting from the cell for the active settings group and maps its index to
        /// one of four zones.
        /// </summary>
        private static bool GetZone(byte bDeviceAddress, out teZoneType eZone, out bool bUserNotified)
        {
            ushort uiActiveGroup = CELL_REF.VT_CONNECTED_TO_GROUP_1;

            switch (GetActiveSettingsGroup(bDeviceAddress, out bUserNotified))
            {
                case teSettingGroup.Group_1:
                    uiActiveGroup = CELL_REF.VT_CONNECTED_TO_GROUP_1;
                    break;
                case teSettingGroup.Group_2:
                    uiActiveGroup = CELL_REF.VT_CONNECTED_TO_GROUP_2;
                    break;
                case teSettingGroup.Group_3:
                    uiActiveGroup = CELL_REF.VT_CONNECTED_TO_GROUP_3;
                    break;
                case teSettingGroup.Group_4:
                    uiActiveGroup = CELL_REF.VT_CONNECTED_TO_GROUP_4;
                    break;
            }

            ushort uiString = 0;
            eZone = teZoneType.Zone_1;

            // A failed read returns true with Zone_1, so ReadDeviceData does not stop on it. Only
            // a read that succeeds with an unknown index returns false.
            if (!gCourierObj.GetStringIndex(bDeviceAddress, uiActiveGroup, out uiString, out bUserNotified))
            {
                return true;
            }

            if (uiString == CELL_VALUES.ZONE_1)
            {
                eZone = teZoneType.Zone_1;
            }
            else if (uiString == CELL_VALUES.ZONE_2)
            {
                eZone = teZoneType.Zone_2;
            }
            else if (uiString == CELL_VALUES.ZONE_3)
            {
                eZone = teZoneType.Zone_3;
            }
            else if (uiString == CELL_VALUES.ZONE_4)
            {
                eZone = teZoneType.Zone_4;
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only the one-box and three-box indices succeed. A failed read or any other index returns
        /// false with One_Box_Mode in the output.
        /// </summary>
        public static bool GetDeviceBoxMode(byte bDevAddr, out teP746Mode eP746Mode, out bool bUserNotified)
        {
            eP746Mode = teP746Mode.One_Box_Mode;
            ushort uiString = 0;

            if (!gCourierObj.GetStringIndex(bDevAddr, CELL_REF.DEV_BOX_MODE, out uiString, out bUserNotified))
            {
                return false;
            }

            if (uiString == CELL_VALUES.ONE_BOX_MODE)
            {
                eP746Mode = teP746Mode.One_Box_Mode;
            }
            else if (uiString == CELL_VALUES.THREE_BOX_MODE)
            {
                eP746Mode = teP746Mode.Three_Box_Mode;
            }
            else
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Reads the device and checks it against the scheme, closing the connection and returning
        /// false on either failure. connPtr 0 means no Ethernet handle, so the close goes by active
        /// type, which is how the serial path is cleaned up.
        /// </summary>
        private static bool HandleReadP746Data(teP746Mode eSchemeP746Mode, teIED eSchemeIED, byte bDeviceAddress, uint connPtr, out DeviceData stDeviceData)
        {
            bool bUserNotified = false;
            if (!ReadDeviceData(bDeviceAddress, out stDeviceData, out bUserNotified))
            {
                // The generic not-detected message is shown only when no lower-level read has
                // already told the user about the problem.
                if (!bUserNotified)
                {
                    MsgBox.Show(MSG.P746_NOT_DETECTED, MsgType.Error, MsgBoxButtons.Ok);
                }

                if (connPtr != 0)
                {
                    CloseEthernetConnectionWithP746(connPtr);
                }
                else
                {
                    CloseConnectionsWithP746();
                }
                return false;
            }

            // The IED type comes from the model number read above, through the three patterns in
            // IEDTypeObtainedFromModelNumber.
            teIED eDetectedIED = IEDTypeObtainedFromModelNumber(stDeviceData.strModelNo);

            // A mismatch in either box mode or IED type fails. The message lists the scheme's and
            // the device's IED and mode side by side before the connection is closed.
            if ((eSchemeP746Mode != stDeviceData.eP746Mode) || (eSchemeIED != eDetectedIED))
            {
                MsgBox.Show(string.Format("{0}\n\n{1}: {2}\n{3}: {4}\n\n{5}: {6}\n{7}: {8}", MSG.MODE_NOT_MATCHING, STR.SchemeIED, STR.ToCustomString(eSchemeIED), STR.SchemeMode, STR.ToCustomString(eSchemeP746Mode), STR.DeviceIED, STR.ToCustomString(eDetectedIED), STR.DeviceMode, STR.ToCustomString(stDeviceData.eP746Mode)), MsgType.Error, MsgBoxButtons.Ok);

                if (connPtr != 0)
                {
                    CloseEthernetConnectionWithP746(connPtr);
                }
                else
                {
                    CloseConnectionsWithP746();
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Opens and validates the configured connections and records the result in the per-phase
        /// status, handle and data fields. Serial mode uses only phase A. One-box Ethernet uses
        /// phase A's settings. Three-box Ethernet tries A and then the enabled B and C phases
        /// independently, and reports the phases that failed.
        /// </summary>
        public static void HandleConnectToP746(teP746Mode eSchemeP746Mode, teIED eSchemeIED)
        {
            /* Handling Serial Communication */
            if (CommunicationType.SERIAL == ActiveCommunicationSettings.gActiveCommType)
            {
                if (!OpenConnectionsWithP746Serial())
                {
                    // COM port number 0 is treated as no port selected and gets its own message.
                    if (0 == ActiveCommunicationSettings.gRS232Settings.bComPortNo)
                    {
                        MsgBox.Show(MSG.COM_PORT_NOT_SELECTED, MsgType.Error, MsgBoxButtons.Ok);
                    }
                    else
                    {
                        MsgBox.Show(MSG.COM_PORT_ERROR, MsgType.Error, MsgBoxButtons.Ok);
                    }
                    gP746PhaseAConnectionStatus = false;
                    return;
                }

                // Handle 0 routes any close in HandleReadP746Data to CloseConnectionsWithP746. On
                // success the serial link stays open.
                gP746PhaseAConnectionStatus = HandleReadP746Data(eSchemeP746Mode, eSchemeIED, ActiveCommunicationSettings.gRS232Settings.bDevAddress, 0, out gDevicePhaseAData);
                return;
            }

            /* Handling Ethernet Communication */
            if (teP746Mode.One_Box_Mode == eSchemeP746Mode)
            {
                // One-box mode uses only phase A's Ethernet settings and fields.
                if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseA, out gP746PhaseAIsSecureConnection, out gP746PhaseAPtrConnAddress))
                {
                    gP746PhaseAConnectionStatus = HandleReadP746Data(eSchemeP746Mode, eSchemeIED, CommunicationSettings.gEthernetSettingsPhaseA.bDevAddress, gP746PhaseAPtrConnAddress, out gDevicePhaseAData);
                }
                else
                {
                    MsgBox.Show(MSG.TCP_PORT_ERROR, MsgType.Error, MsgBoxButtons.Ok);
                    gP746PhaseAConnectionStatus = false;
                }

                /* Rollback if required */
                if (!gP746PhaseAConnectionStatus)
                {
                    gP746PhaseAIsSecureConnection = false;
                    gP746PhaseAPtrConnAddress = 0;
                }
            }
            else
            {
                // These flags record only that the ping and the open succeeded, not that the
                // device read or matched. They drive the messages at the end.
                bool bIsPhAConnected = false;
                bool bIsPhBConnected = false;
                bool bIsPhCConnected = false;

                /* Phase A Rear ETHERNET Connection */
                if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseA, out gP746PhaseAIsSecureConnection, out gP746PhaseAPtrConnAddress))
                {
                    bIsPhAConnected = true;
                    gP746PhaseAConnectionStatus = HandleReadP746Data(eSchemeP746Mode, eSchemeIED, CommunicationSettings.gEthernetSettingsPhaseA.bDevAddress, gP746PhaseAPtrConnAddress, out gDevicePhaseAData);

                    /* Only single authentication is allowed */
                    if (gP746PhaseAConnectionStatus && !gP746PhaseAIsSecureConnection)
                    {
                        CloseEthernetConnectionWithP746(gP746PhaseAPtrConnAddress);
                    }
                }

                /* Phase B Rear ETHERNET Connection */
                if (ActiveCommunicationSettings.gP746PhaseBEnabled)
                {
                    if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseB.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseB, out gP746PhaseBIsSecureConnection, out gP746PhaseBPtrConnAddress))
                    {
                        bIsPhBConnected = true;
                        gP746PhaseBConnectionStatus = HandleReadP746Data(eSchemeP746Mode, eSchemeIED, CommunicationSettings.gEthernetSettingsPhaseB.bDevAddress, gP746PhaseBPtrConnAddress, out gDevicePhaseBData);

                        /* Only single authentication is allowed */
                        if (gP746PhaseBConnectionStatus && !gP746PhaseBIsSecureConnection)
                        {
                            CloseEthernetConnectionWithP746(gP746PhaseBPtrConnAddress);
                        }
                    }
                }

                /* Phase C Rear ETHERNET Connection */
                if (ActiveCommunicationSettings.gP746PhaseCEnabled)
                {
                    if (TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseC.strIpAddr) && OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseC, out gP746PhaseCIsSecureConnection, out gP746PhaseCPtrConnAddress))
                    {
                        bIsPhCConnected = true;
                        gP746PhaseCConnectionStatus = HandleReadP746Data(eSchemeP746Mode, eSchemeIED, CommunicationSettings.gEthernetSettingsPhaseC.bDevAddress, gP746PhaseCPtrConnAddress, out gDevicePhaseCData);

                        /* Only single authentication is allowed */
                        if (gP746PhaseCConnectionStatus && !gP746PhaseCIsSecureConnection)
                        {
                            CloseEthernetConnectionWithP746(gP746PhaseCPtrConnAddress);
                        }
                    }
                }

                // When every attempt failed, the error lists phase A plus each enabled phase. For
                // example, with B enabled and C disabled it shows "(A)(B)" followed by the TCP
                // port error, using the STR phase names.
                if (!bIsPhAConnected && !bIsPhBConnected && !bIsPhCConnected)
                {
                    MsgBox.Show(string.Format("{0}{1}{2} {3}", "(" + STR.PHASE_A + ")", (ActiveCommunicationSettings.gP746PhaseBEnabled) ? "(" + STR.PHASE_B + ")" : "", (ActiveCommunicationSettings.gP746PhaseCEnabled ? "(" + STR.PHASE_C + ")" : ""), MSG.TCP_PORT_ERROR), MsgType.Error, MsgBoxButtons.Ok);
                }
                else if (!bIsPhAConnected || (!bIsPhBConnected && ActiveCommunicationSettings.gP746PhaseBEnabled) || (!bIsPhCConnected && ActiveCommunicationSettings.gP746PhaseCEnabled))
                {
                    MsgBox.Show(string.Format("{0}{1}{2} {3}", (!bIsPhAConnected) ? "(" + STR.PHASE_A + ")" : "", (ActiveCommunicationSettings.gP746PhaseBEnabled && !bIsPhBConnected) ? "(" + STR.PHASE_B + ")" : "", (ActiveCommunicationSettings.gP746PhaseCEnabled && !bIsPhCConnected) ? "(" + STR.PHASE_C + ")" : "", MSG.TCP_PORT_ERROR), MsgType.Warning, MsgBoxButtons.Ok);
                }
            }
        }

        /// <summary>
        /// Copies the port number, baud rate, parity and device address into the shared front
        /// serial settings. The four fields are replaced as a set.
        /// </summary>
        public static void CopyToFrontSerialScheme(SerialPortSettings stSerialSettings)
        {
            CommunicationSettings.gFrontSerialSettings.bComPortNo = stSerialSettings.bComPortNo;
            CommunicationSettings.gFrontSerialSettings.u16BaudRate = stSerialSettings.u16BaudRate;
            CommunicationSettings.gFrontSerialSettings.cParity = stSerialSettings.cParity;
            CommunicationSettings.gFrontSerialSettings.bDevAddress = stSerialSettings.bDevAddress;
        }

        /// <summary>
        /// Copies all seven timing and count values into the front serial transaction values.
        /// Nothing reaches the wrapper until UpdateGlobalSettings and an open run.
        /// </summary>
        public static void CopyToFrontSerialScheme(TransactionValues stTransactionValues)
        {
            CommunicationSettings.gFrontSerialTransactionValues.u16BusyHoldoffTime = stTransactionValues.u16BusyHoldoffTime;
            CommunicationSettings.gFrontSerialTransactionValues.u16BusyCount = stTransactionValues.u16BusyCount;
            CommunicationSettings.gFrontSerialTransactionValues.u16ResetResponseTime = stTransactionValues.u16ResetResponseTime;
            CommunicationSettings.gFrontSerialTransactionValues.u16ResponseTime = stTransactionValues.u16ResponseTime;
            CommunicationSettings.gFrontSerialTransactionValues.u16RetryCount = stTransactionValues.u16RetryCount;
            CommunicationSettings.gFrontSerialTransactionValues.u16TransmitDelayTime = stTransactionValues.u16TransmitDelayTime;
            CommunicationSettings.gFrontSerialTransactionValues.u16GlobalTransmitTime = stTransactionValues.u16GlobalTransmitTime;
        }

        /// <summary>
        /// Same field-by-field copy as the front variant, targeting the rear serial settings.
        /// </summary>
        public static void CopyToRearSerialScheme(SerialPortSettings stSerialSettings)
        {
            CommunicationSettings.gRearSerialSettings.bComPortNo = stSerialSettings.bComPortNo;
            CommunicationSettings.gRearSerialSettings.u16BaudRate = stSerialSettings.u16BaudRate;
            CommunicationSettings.gRearSerialSettings.cParity = stSerialSettings.cParity;
            CommunicationSettings.gRearSerialSettings.bDevAddress = stSerialSettings.bDevAddress;
        }

        /// <summary>
        /// Same seven-value copy as the front variant, targeting the rear serial transaction
        /// values.
        /// </summary>
        public static void CopyToRearSerialScheme(TransactionValues stTransactionValues)
        {
            CommunicationSettings.gRearSerialTransactionValues.u16BusyHoldoffTime = stTransactionValues.u16BusyHoldoffTime;
            CommunicationSettings.gRearSerialTransactionValues.u16BusyCount = stTransactionValues.u16BusyCount;
            CommunicationSettings.gRearSerialTransactionValues.u16ResetResponseTime = stTransactionValues.u16ResetResponseTime;
            CommunicationSettings.gRearSerialTransactionValues.u16ResponseTime = stTransactionValues.u16ResponseTime;
            CommunicationSettings.gRearSerialTransactionValues.u16RetryCount = stTransactionValues.u16RetryCount;
            CommunicationSettings.gRearSerialTransactionValues.u16TransmitDelayTime = stTransactionValues.u16TransmitDelayTime;
            CommunicationSettings.gRearSerialTransactionValues.u16GlobalTransmitTime = stTransactionValues.u16GlobalTransmitTime;
        }

        /// <summary>
        /// Copies the seven transaction values into the single Ethernet set shared by all phases.
        /// </summary>
        public static void CopyToEthernetScheme(TransactionValues stTransactionValues)
        {
            CommunicationSettings.gEthernetTransactionValues.u16BusyHoldoffTime = stTransactionValues.u16BusyHoldoffTime;
            CommunicationSettings.gEthernetTransactionValues.u16BusyCount = stTransactionValues.u16BusyCount;
            CommunicationSettings.gEthernetTransactionValues.u16ResetResponseTime = stTransactionValues.u16ResetResponseTime;
            CommunicationSettings.gEthernetTransactionValues.u16ResponseTime = stTransactionValues.u16ResponseTime;
            CommunicationSettings.gEthernetTransactionValues.u16RetryCount = stTransactionValues.u16RetryCount;
            CommunicationSettings.gEthernetTransactionValues.u16TransmitDelayTime = stTransactionValues.u16TransmitDelayTime;
            CommunicationSettings.gEthernetTransactionValues.u16GlobalTransmitTime = stTransactionValues.u16GlobalTransmitTime;
        }

        /// <summary>
        /// Overwrites the active RS232 settings that OpenConnectionsWithP746Serial, LogOffDevice
        /// and HandleConnectToP746 read.
        /// </summary>
        public static void CopyToGlobalSettings(SerialPortSettings stSerialSettings)
        {
            ActiveCommunicationSettings.gRS232Settings.bComPortNo = stSerialSettings.bComPortNo;
            ActiveCommunicationSettings.gRS232Settings.u16BaudRate = stSerialSettings.u16BaudRate;
            ActiveCommunicationSettings.gRS232Settings.cParity = stSerialSettings.cParity;
            ActiveCommunicationSettings.gRS232Settings.bDevAddress = stSerialSettings.bDevAddress;
        }

        /// <summary>
        /// Overwrites the active transaction values. The wrapper sees them only at the next
        /// UpdateCourierTransactionValues, which runs after each successful open.
        /// </summary>
        public static void CopyToGlobalSettings(TransactionValues stTransactionValues)
        {
            ActiveCommunicationSettings.gTransactionValues.u16BusyHoldoffTime = stTransactionValues.u16BusyHoldoffTime;
            ActiveCommunicationSettings.gTransactionValues.u16BusyCount = stTransactionValues.u16BusyCount;
            ActiveCommunicationSettings.gTransactionValues.u16ResetResponseTime = stTransactionValues.u16ResetResponseTime;
            ActiveCommunicationSettings.gTransactionValues.u16ResponseTime = stTransactionValues.u16ResponseTime;
            ActiveCommunicationSettings.gTransactionValues.u16RetryCount = stTransactionValues.u16RetryCount;
            ActiveCommunicationSettings.gTransactionValues.u16TransmitDelayTime = stTransactionValues.u16TransmitDelayTime;
            ActiveCommunicationSettings.gTransactionValues.u16GlobalTransmitTime = stTransactionValues.u16GlobalTransmitTime;
        }

        /// <summary>
        /// Makes the given scheme active by copying its settings into ActiveCommunicationSettings.
        /// Ethernet copies the transaction values and the three phase device addresses and leaves
        /// the RS232 settings as they were. Any scheme other than ETHERNET or FRONT_SERIAL is
        /// handled as rear serial.
        /// </summary>
        public static void UpdateGlobalSettings(CommunicationScheme eCommScheme)
        {
            if (CommunicationScheme.ETHERNET == eCommScheme)
            {
                ActiveCommunicationSettings.gActiveCommType = CommunicationType.ETHERNET;
                CopyToGlobalSettings(CommunicationSettings.gEthernetTransactionValues);

                ActiveCommunicationSettings.gDevicePhaseAAddress = CommunicationSettings.gEthernetSettingsPhaseA.bDevAddress;
                ActiveCommunicationSettings.gDevicePhaseBAddress = CommunicationSettings.gEthernetSettingsPhaseB.bDevAddress;
                ActiveCommunicationSettings.gDevicePhaseCAddress = CommunicationSettings.gEthernetSettingsPhaseC.bDevAddress;
            }
            else
            {
                ActiveCommunicationSettings.gActiveCommType = CommunicationType.SERIAL;

                if (CommunicationScheme.FRONT_SERIAL == eCommScheme)
                {
                    CopyToGlobalSettings(CommunicationSettings.gFrontSerialSettings);
                    CopyToGlobalSettings(CommunicationSettings.gFrontSerialTransactionValues);
                    // In serial mode only the phase A device address is updated; the B and C
                    // addresses keep their previous values.
                    ActiveCommunicationSettings.gDevicePhaseAAddress = CommunicationSettings.gFrontSerialSettings.bDevAddress;
                }
                else
                {
                    CopyToGlobalSettings(CommunicationSettings.gRearSerialSettings);
                    CopyToGlobalSettings(CommunicationSettings.gRearSerialTransactionValues);
                    ActiveCommunicationSettings.gDevicePhaseAAddress = CommunicationSettings.gRearSerialSettings.bDevAddress;
                }
            }
        }

        /// <summary>
        /// Pushes the seven active transaction values to the wrapper in one call. The open methods
        /// call it after a successful open so new connections use the current scheme's timing.
        /// </summary>
        public static void UpdateCourierTransactionValues()
        {
            gCourierObj.SetTransactionValues(ActiveCommunicationSettings.gTransactionValues.u16BusyHoldoffTime,
                                             ActiveCommunicationSettings.gTransactionValues.u16BusyCount,
                                             ActiveCommunicationSettings.gTransactionValues.u16ResetResponseTime,
                                             ActiveCommunicationSettings.gTransactionValues.u16ResponseTime,
                                             ActiveCommunicationSettings.gTransactionValues.u16RetryCount,
                                             ActiveCommunicationSettings.gTransactionValues.u16TransmitDelayTime,
                                             ActiveCommunicationSettings.gTransactionValues.u16GlobalTransmitTime);
        }

        /// <summary>
        /// Classifies a model number after trimming surrounding whitespace. Each pattern accepts
        /// exactly 15 characters: P or p, "746", any character, a digit, five any characters, a
        /// two-character code, then two any characters. The patterns are tried in order and the
        /// first match wins, so "P746x1yyyyyB3zz" skips the first pattern (B3 is not B0) and
        /// returns P746_1M_IED. A string matching none of them returns UNSUPPORTED.
        /// </summary>
        private static teIED IEDTypeObtainedFromModelNumber(string sModelNumber)
        {
            // With a 1 in the sixth position, codes 01-99, A0-A9 and B0 select the first type.
            string sADcModelNumberRegex = @"^[Pp]746.1.{5}(0[1-9]|[1-9][0-9]|[Aa][0-9]|[Bb]0).{2}$";
            // With a 1 in the sixth position, codes B1-B9 select the second type; these codes
            // cannot overlap the first pattern's.
            string sMModelNumberRegex = @"^[Pp]746.1.{5}[Bb][1-9].{2}$";
            // With a 2 in the sixth position, a letter C-Z in either case followed by a digit
            // selects the third type.
            string sRemoteIOModelNumberRegex = @"^[Pp]746.2.{5}[C-Zc-z][0-9].{2}$";
            string sModelNumberTrimmed = sModelNumber.Trim();

            Regex ept = new Regex(sADcModelNumberRegex);
            if (ept.IsMatch(sModelNumberTrimmed))
            {
                return teIED.P746_1K_IED;
            }

            Regex eptM = new Regex(sMModelNumberRegex);
            if (eptM.IsMatch(sModelNumberTrimmed))
            {
                return teIED.P746_1M_IED;
            }

            Regex eptRIO = new Regex(sRemoteIOModelNumberRegex);
            if (eptRIO.IsMatch(sModelNumberTrimmed))
            {
                return teIED.P746_2M_IED;
            }

            return teIED.UNSUPPORTED;
        }

        /// <summary>
        /// Returns true at once when pinging is disabled. Otherwise it sends up to three pings with
        /// a 1000 ms timeout each and stops at the first success, so an unreachable host costs
        /// about three seconds. Any exception from Send, such as an invalid address, is swallowed
        /// and yields false unless an earlier ping had already succeeded.
        /// </summary>
        public static bool TestEthernetConnection(string sEthernetAddress)
        {
            bool bConnStatus = false;
            int iRetryCount = 0;
            int iMaxRetryCount = 3;

            Ping ping = new Ping();
            try
            {
                if (IsPingEnabled() == false)
                {
                    return true;
                }
                do
                {
                    PingReply reply = ping.Send(sEthernetAddress, 1000);
                    if (reply != null && reply.Status == IPStatus.Success)
                    {
                        bConnStatus = true;
                    }
                    else
                    {
                        // Only unsuccessful replies count toward the three-attempt limit; a
                        // success ends the loop straight away.
                        iRetryCount++;
                    }
                }
                while (!bConnStatus && iRetryCount < iMaxRetryCount);
            }
            catch (Exception)
            {
            }
            finally
            {
                // Runs on every exit, including the early return when ping is disabled, so the
                // Ping object is always disposed.
                if (ping != null)
                {
                    ping.Dispose();
                }
            }
            return bConnStatus;
        }

        /// <summary>
        /// Pinging defaults to enabled. It turns off only when the registry value under the current
        /// user's key parses as false, which bool.TryParse checks case-insensitively.
        /// </summary>
        private static bool IsPingEnabled()
        {
            try
            {
                string strPing = string.Empty;
                bool isPing = false;
                RegistryKey parentGroup = Registry.CurrentUser.OpenSubKey(@"Software\Zallanex Electric\FennoZa S1 Studio");
                if (parentGroup != null)
                {
                    // The "true" default covers a missing value. A value stored as a non-string
                    // type becomes null through the as cast and so also counts as enabled.
                    strPing = parentGroup.GetValue("PingEnabled", "true") as string;
                }
                // A missing key, an empty string or unparsable text such as "no" all leave pinging
                // enabled.
                if (string.IsNullOrEmpty(strPing) || !bool.TryParse(strPing, out isPing))
                {
                    return true;
                }

                return isPing;
            }
            catch (Exception)
            {
                //ignored
            }

            // Reached only after an exception, such as a denied registry read, and again falls
            // back to ping enabled.
            return true;
        }
    }
}
