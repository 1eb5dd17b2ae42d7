/*
 * Fills the main form's menus, labels and status areas with text from the program's resource
 * manager and the Globals string tables, and starts device polling. RefreshCurrentLocalisation is
 * the entry point after a language change: it sets fixed captions through ChangeLanguage, asks
 * each Globals table to reload, then rebuilds the status labels that are built from those tables.
 * The status methods read shared static state in Communication and ActiveCommunicationSettings
 * (the active comm type, the per-phase connection flags and the device data) together with the
 * form's active scheme mode, P746 mode and IED. StartPolling either starts the poll timer and puts
 * the menus into a polling state, or, if dynamic synoptic initialisation fails, drops the
 * connections and reloads the scheme.
 */
namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
	using System.IO;
	using System.Drawing.Printing;
	using System.Data;
	using System.Security.Cryptography;
	using System.Windows.Forms;
	using Microsoft.Win32;
	using Syncfusion.Windows.Forms.Diagram;
	using Syncfusion.Windows.Forms.Diagram.Controls;
	using Syncfusion.Windows.Forms.Tools;
	using Syncfusion.Windows.Forms.Tools.XPMenus;
    using global::MelbeZo;
    using global::MelbeZo.Communication_Settings;
    using Main = global::MelbeZo.Main;
    using Utils = global::MelbeZo.Utils;
    using Globals = global::MelbeZo.Globals;
    using Communication_Settings = global::MelbeZo.Communication_Settings;
 

	public partial class MainForm : Form
	{
        /// <summary>
        /// Fetches each fixed caption from Main.Program.m_ResourceManager by key and assigns it. It
        /// only sets text, so it can run any number of times. Labels whose text depends on runtime
        /// state, such as the status labels and the mode switch item, are handled in
        /// RefreshCurrentLocalisation.
        /// </summary>
        private void ChangeLanguage()
        {
            //This method update all the  form controls text based current localization

            //-------------Form Title----
            //Title of main form
            this.Text = string.Format("{0} V{1}",Main.Program.m_ResourceManager.GetString("MF_01_Title"), Utils.AppAssemblyInfo.AssemblyVersionShort);

            //--------------MENU STRIP---------
            //--------File Menu--------
            mnuFile.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFile");
            //Menu title File
            mnuFileNew.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFileNew"); //Menu item Sub title new
            mnuFileOpen.Text  = Main.Program.m_ResourceManager.GetString("MF_mnuFileOpen");//Menu item Sub title open
            mnuFileClose.Text  = Main.Program.m_ResourceManager.GetString("MF_mnuFileClose"); //Menu item Sub title close
            mnuFilePageSetup.Text  = Main.Program.m_ResourceManager.GetString("MF_mnuFilePageSetup"); //Menu item Sub title page setup
            mnuFilePrint.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFilePrint");  //Menu item Sub title print
            mnuFilePrintPreview.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFilePrintPreview"); //Menu item Sub title print preview
            mnuFileSave.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFileSave"); //Menu item Sub title save
            mnuFileSaveAs.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFileSaveAs"); //Menu item Sub title save as
            mnuFileExit.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFileExit"); //Menu item Sub title exit
                      
            //--------Edit Menu--------
            mnuEdit.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEdit"); //Menu title Edit
            mnuEditClear.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditClear"); //Menu item Sub title clear
            mnuEditClearAll.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditClearAll"); //Menu item Sub title clear all
            mnuEditCopy.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditCopy"); //Menu item Sub title copy
            mnuEditCut.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditCut");//Menu item Sub title cut
            mnuEditPaste.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditPaste"); //Menu item Sub title paste
            mnuEditRedo.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditRedo"); //Menu item Sub title redo
            mnuEditSelectAll.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditSelectAll"); //Menu item Sub title select all
            mnuEditUndo.Text = Main.Program.m_ResourceManager.GetString("MF_mnuEditUndo"); //Menu item Sub title undo
           
           
            //-------------View Menu---------
            mnuView.Text = Main.Program.m_ResourceManager.GetString("MF_mnuView"); //Menu title View
            mnuViewToolbar.Text = Main.Program.m_ResourceManager.GetString("MF_mnuViewToolbar"); //Menu item  Sub title Toolbars
            //---mnuViewToolbar
            tlbStandard.Caption = Main.Program.m_ResourceManager.GetString("MF_tlbStandard");//Sub menu item sub title standard
            // Toolbars are labelled through Caption rather than Text, the same as tlbStandard just
            // above.
            tlbFormatting.Caption = Main.Program.m_ResourceManager.GetString("MF_tlbFormatting"); //Sub menu item sub title formatting
            mnuViewGrid.Text = Main.Program.m_ResourceManager.GetString("MF_mnuViewGrid"); //Menu item sub title Grid
            mnuViewZoomIn.Text = Main.Program.m_ResourceManager.GetString("MF_mnuViewZoomIn"); //Menu item sub title Zoom in
            mnuViewZoomOut.Text = Main.Program.m_ResourceManager.GetString("MF_mnuViewZoomOut"); //Menu item sub title Zoom out
            // Setting Text on the zoom combo box replaces the text it currently shows with the
            // localized string.
            cboZoomToPercent.Text = Main.Program.m_ResourceManager.GetString("MF_cboZoomToPercent"); //Menu item sub title Zoom to percent combo box
            
           
            //--------------Format Menu--------
            mnuFormat.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormat"); //Menu title Format
            mnuFormatAlign.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatAlign"); //Menu item sub title Align
            mnuFormatAlignBottom.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatAlignBottom"); //Sub menu item sub title align bottom
            mnuFormatAlignTop.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatAlignTop"); //Sub menu item sub title align top
            mnuFormatNudge.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatNudge"); // Menu item sub title Nudge
            mnuFormatNudgeDown.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatNudgeDown"); //Sub menu item sub title Nudge down  
            mnuFormatNudgeLeft.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatNudgeLeft"); //Sub menu item sub title Nudge left
            mnuFormatNudgeRight.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatNudgeRight"); //Sub menu item sub title Nudge right
            mnuFormatNudgeUp.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatNudgeUp"); //Sub menu item sub title Nudge Up
            mnuFormatZoom.Text = Main.Program.m_ResourceManager.GetString("MF_mnuFormatZoom"); //Menu item sub title Zoom
            
            //-----------------  Device Menu------------
            mnuDevice.Text = Main.Program.m_ResourceManager.GetString("MF_mnuDevice"); //Menu item title Device
            mnuDeviceCommSetup.Text = Main.Program.m_ResourceManager.GetString("MF_mnuDeviceCommSetup"); //Menu item sub title Communication setup
            mnuDeviceConnectToP746.Text = Main.Program.m_ResourceManager.GetString("MF_mnuDeviceConnectToP746"); //Sub menu item sub title Connect to P746
            mnuDeviceGetDevData.Text = Main.Program.m_ResourceManager.GetString("MF_mnuDeviceGetDevData"); //Sub menu item sub title Get device data
            mnuDeviceSetPollTmr.Text = Main.Program.m_ResourceManager.GetString("MF_mnuDeviceSetPollTmr"); //Sub menu item sub title Set polling timer
            // This caption uses an STP_ key rather than an MF_ key, so it shares its text with
            // that other resource entry.
            mnuDeviceSetTripLatchPeriod.Text = Main.Program.m_ResourceManager.GetString("STP_Set_Trip_Latch_Period");  
            mnuDeviceStartStopPolling.Text = Main.Program.m_ResourceManager.GetString("MF_mnuDeviceStartStopPolling"); //Sub menu item sub title Start polling
           
            //-----Language Menu
            mnuLanguage.Text = Main.Program.m_ResourceManager.GetString("MF_mnuLanguage"); //Menu item title Language

            //---------- Help Menu ------------
            mnuHelp.Text = Main.Program.m_ResourceManager.GetString("MF_mnuHelp"); //Menu item title Help
            mnuHelpAboutMelbeZo.Text = Main.Program.m_ResourceManager.GetString("MF_mnuHelpAboutMelbeZo"); //Menu item sub title About 
            mnuHelpUserGuide.Text = Main.Program.m_ResourceManager.GetString("MF_mnuHelpUserGuide"); //Menu item sub title user guide
      
            //--------- Mode Menu --------------
            mnuMode.Text = Main.Program.m_ResourceManager.GetString("MF_mnuMode"); //Menu item title Mode
      
            //------ Labels --------
            lblZoneMeasurements.Text = Main.Program.m_ResourceManager.GetString("MF_lblZoneMeasurements"); //Label title Zone measurements
            lblProtectionStatus.Text = Main.Program.m_ResourceManager.GetString("MF_lblProtectionStatus"); //Label title Protection status
            lblTripStatus.Text = Main.Program.m_ResourceManager.GetString("MF_lblTripStatus"); //Label title Trip status
            lblBlockedZone.Text = Main.Program.m_ResourceManager.GetString("MF_lblBlockedZone");//Label title Blocked zone
            lblTripZone.Text = Main.Program.m_ResourceManager.GetString("MF_lblTripZone");  //Label title Trip zone
            lblAlarmSignals.Text = Main.Program.m_ResourceManager.GetString("MF_lblAlarmSignals"); //Label title Alarm signals
            // All five phase label groups reuse the same three CS_tabEthPhase keys, so each phase
            // name is translated once and reads the same in every group.
            lblProtectionStatusPhaseA.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseA");
            lblProtectionStatusPhaseB.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseB");
            lblProtectionStatusPhaseC.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseC");
            lblTripStatusPhaseA.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseA");
            lblTripStatusPhaseB.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseB");
            lblTripStatusPhaseC.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseC");
            lblBlockedZonePhaseA.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseA");
            lblBlockedZonePhaseB.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseB");
            lblBlockedZonePhaseC.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseC");
            lblTripZonePhaseA.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseA");
            lblTripZonePhaseB.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseB");
            lblTripZonePhaseC.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseC");
            lblAlarmPhaseA.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseA");
            lblAlarmPhaseB.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseB");
            lblAlarmPhaseC.Text = Main.Program.m_ResourceManager.GetString("CS_tabEthPhaseC");

            //------- Context Menu ---------------
            mnuActivateTxtTool.Text = Main.Program.m_ResourceManager.GetString("MF_mnuActivateTxtTool"); //Context menu title Activate text tool

            //---------Message Box strings ----------
            FILE_OPEN_ERROR = Main.Program.m_ResourceManager.GetString("MF_FILE_OPEN_ERROR"); //Open error message 
            FILE_SAVE_ERROR = Main.Program.m_ResourceManager.GetString("MF_FILE_SAVE_ERROR"); //Save error message

            //------------------ docking title strings -----------------

            STR_DOCK_LABEL_TOOLBOX = Main.Program.m_ResourceManager.GetString("MF_Dock_Toolbox");
            STR_DOCK_LABEL_MEAS_DATA = Main.Program.m_ResourceManager.GetString("MF_Dock_MeasurementsData");
            //-------------------------------------------------------------
            //reset docking manager label
            DockingManager.SetDockLabel(toolBox, STR_DOCK_LABEL_TOOLBOX);
            DockingManager.SetDockLabel(grpCommonData, STR_DOCK_LABEL_MEAS_DATA);
        }

        /// <summary>
        /// The order matters. The Globals tables (MNU_TXT, PREFIX, MSG, STR, ALARM_TXT) are
        /// reloaded before the code that reads them, so the mode switch item, the status labels and
        /// the alarm texts are built from the new language and not the old one.
        /// </summary>
        private void RefreshCurrentLocalisation() //reload localisation
        {
            //update hmi control strings
            ChangeLanguage();

            //update control tool symbols
            UpdateToolBoxSymbolsName();

            //update context menu strings
            global::MelbeZo.Globals.MNU_TXT.ChangeLanguage();

            //update prefixes
            global::MelbeZo.Globals.PREFIX.ChangeLanguage();

            //update tool bar strings
            gTB.Changelanguage();

            //update mode switch menu item strings
            if (teActiveSchemeMode.DynamicSynopticMode == gActiveSchemeMode)
            {
                // This runs after MNU_TXT.ChangeLanguage, so the item shows the new language. In
                // dynamic synoptic mode it gets SWT_TO_SE_MODE; in any other mode it gets
                // SWT_TO_DS_MODE.
                mnuModeSwitchBwSeAndDs.Text = global::MelbeZo.Globals.MNU_TXT.SWT_TO_SE_MODE;
            }
            else
            {
                mnuModeSwitchBwSeAndDs.Text = global::MelbeZo.Globals.MNU_TXT.SWT_TO_DS_MODE;
            }

            //update message strings
            global::MelbeZo.Globals.MSG.ChangeLanguage();

            //update common strings
            global::MelbeZo.Globals.STR.ChangeLanguage();

            //update status strings
            UpdateCommunicationStatus();
            // Like the communication status call just above, these build their labels by joining
            // STR and PREFIX strings. They must come after STR.ChangeLanguage; run earlier, the
            // labels would keep prefixes in the old language.
            UpdateDeviceStatus();
            UpdateP746ModeAndVtZone();

            //update symbol strings
            if (ActiveDesignForm != null)
            {
                // Symbol texts are relabelled only when a design form is open; with no active
                // design form this step is skipped.
                ActiveDesignForm.ChangeLanguage();
            }

            //update alarm text
            global::MelbeZo.Globals.ALARM_TXT.ChangeLanguage();
            // Alarm texts are rebuilt only in dynamic synoptic mode. ALARM_TXT was reloaded just
            // before, so InitAlarmDdbSignals and the per-phase resets use the new strings.
            if (teActiveSchemeMode.DynamicSynopticMode == gActiveSchemeMode)
            {
                //initialise all alarms
                gDS.InitAlarmDdbSignals();

                //update alarms display based on connection with P746
                if (Communication_Settings.Communication.gP746PhaseAConnectionStatus)
                {
                    // A phase's alarm combo box, status label and display list are reset only if
                    // that phase is connected, using the measurement database instance for the
                    // same phase. Phases that are not connected keep their current alarm display.
                    gDS.ResetAlarmTextForCurrentLocalization(
                        Measurement_Data_Database.MDDB.GetInstance(global::MelbeZo.Globals.tePhase.Phase_A),
                        cboAlarmSignalsPhaseA,
                        lblAlarmStatusPhaseA,
                        gDS.gAlarmDispListPhaseA);
                }
                if (Communication_Settings.Communication.gP746PhaseBConnectionStatus)
                {
                    gDS.ResetAlarmTextForCurrentLocalization(
                        Measurement_Data_Database.MDDB.GetInstance(global::MelbeZo.Globals.tePhase.Phase_B),
                        cboAlarmSignalsPhaseB,
                        lblAlarmStatusPhaseB,
                        gDS.gAlarmDispListPhaseB);
                }
                if (Communication_Settings.Communication.gP746PhaseCConnectionStatus)
                {
                    gDS.ResetAlarmTextForCurrentLocalization(
                        Measurement_Data_Database.MDDB.GetInstance(global::MelbeZo.Globals.tePhase.Phase_C),
                        cboAlarmSignalsPhaseC,
                        lblAlarmStatusPhaseC,
                        gDS.gAlarmDispListPhaseC);
                }
            }
        }

        /// <summary>
        /// Starts periodic polling. The communication error count is cleared first, then dynamic
        /// synoptic mode is initialised with the active scheme, P746 mode, IED and zone value list.
        /// The timer starts only if that initialisation succeeds.
        /// </summary>
        private void StartPolling()
        {
            Communication_Settings.Communication.gCourierObj.gCommErr = 0;
            // A false result takes the rollback path below and returns without starting the timer
            // or changing any menu state.
            if (!(gDS.InitDynamicSynopticMode(ActiveScheme, gActiveSchemeP746Mode, gActiveSchemeIED, lvZonePhaseValues)))
            {
                    // Rollback: all device connections are closed and all three phase flags are
                    // cleared before UpdateDeviceStatus, so the indicators show every phase as not
                    // connected.
                    Communication_Settings.Communication.CloseConnectionsWithP746();
                    Communication_Settings.Communication.gP746PhaseAConnectionStatus = false;
                    Communication_Settings.Communication.gP746PhaseBConnectionStatus = false;
                    Communication_Settings.Communication.gP746PhaseCConnectionStatus = false;
                    UpdateDeviceStatus();
                // The scheme is unlocked before the reload and locked again once the file of the
                // same name has been reopened. Its event handlers are then unregistered, all its
                // controls are disabled and its grid is hidden, which leaves the scheme loaded but
                // inactive.
                UnlockScheme();
                ReloadFile(); //empty selected file
                ActiveDesignForm.OpenFile(ActiveDesignForm.FileName);
                LockScheme(ActiveDesignForm.FileName);
                ActiveDesignForm.UnRegisterEventHandlers();
                gDS.DisableAllControls(ActiveScheme);

                ActiveScheme.View.Grid.Visible = false;
                return;
            }

            // The status labels are refreshed only on success, so they show the connection flags
            // and device data as they stand after initialisation.
            UpdateDeviceStatus();
            UpdateP746ModeAndVtZone();

            gGuiUpdateStatus = true;
            gPollTmr.StartPollingTimer();
            gPollTmr.OnPollTmrElapsed += new PollTimer.PollTmrElapsed(gPollTmr_OnPollTmrElapsed);

            // All three alarm status labels are enabled. Each alarm signal combo box is enabled
            // only for a phase whose connection flag is set; for other phases it keeps its current
            // enabled state.
            lblAlarmStatusPhaseA.Enabled = true;
            lblAlarmStatusPhaseB.Enabled = true;
            lblAlarmStatusPhaseC.Enabled = true;
            if (Communication.gP746PhaseAConnectionStatus)
            {
                cboAlarmSignalsPhaseA.Enabled = true;
            }
            if (Communication.gP746PhaseBConnectionStatus)
            {
                cboAlarmSignalsPhaseB.Enabled = true;
            }
            if (Communication.gP746PhaseCConnectionStatus)
            {
                cboAlarmSignalsPhaseC.Enabled = true;
            }

            // While polling, the items that change communication setup, connection, poll period,
            // trip latch period or scheme mode are disabled. Only start/stop and getting device
            // data stay enabled, so polling can still be stopped.
            mnuDeviceCommSetup.Enabled = false;
            mnuDeviceConnectToP746.Enabled = false;
            mnuDeviceStartStopPolling.Enabled = true;
            mnuDeviceSetPollTmr.Enabled = false;
            mnuDeviceSetTripLatchPeriod.Enabled = false;
            mnuModeSwitchBwSeAndDs.Enabled = false;
            mnuDeviceGetDevData.Enabled = true;
        }

        /// <summary>
        /// Writes the VT zone text for one phase into labelToUpdate. A zone is shown only when the
        /// phase is connected and its device data has bVoltageCheck set. Callers pass an empty
        /// phasePrefix when a single phase is shown, so the text then begins with a space.
        /// </summary>
        private void UpdateP746VtZone(bool connectionStatus, DeviceData stDeviceData, string phasePrefix, Label labelToUpdate)
        {
            if (connectionStatus && stDeviceData.bVoltageCheck)
            {
                // Any zone type other than the four cases below leaves the label text unchanged.
                switch (stDeviceData.eZoneType)
                {
                    case global::MelbeZo.Globals.teZoneType.Zone_1:
                        // For P746_1K_IED, zones 1 and 2 use the dedicated VT_ZONE_1 and VT_ZONE_2
                        // strings. Other IEDs, and zones 3 and 4 for every IED, use
                        // BUSBAR_NODE_TEXT followed by the zone digit.
                        if (gActiveSchemeIED == global::MelbeZo.Globals.teIED.P746_1K_IED)
                        {
                            labelToUpdate.Text = string.Format("{0} {1}{2}", phasePrefix, global::MelbeZo.Globals.STR.VT_ZONE_PREFIX,
                                global::MelbeZo.Globals.STR.VT_ZONE_1);
                        }
                        else
                        {
                            // The digit is written directly into the format string. For example,
                            // phasePrefix P, VT_ZONE_PREFIX Z and BUSBAR_NODE_TEXT N give "P ZN1".
                            labelToUpdate.Text = string.Format("{0} {1}{2}1", phasePrefix, global::MelbeZo.Globals.STR.VT_ZONE_PREFIX,
                                global::MelbeZo.Globals.PREFIX.BUSBAR_NODE_TEXT);
                        }
                        break;

                    case global::MelbeZo.Globals.teZoneType.Zone_2:
                        if (gActiveSchemeIED == global::MelbeZo.Globals.teIED.P746_1K_IED)
                        {
                            labelToUpdate.Text = string.Format("{0} {1}{2}", phasePrefix, global::MelbeZo.Globals.STR.VT_ZONE_PREFIX,
                                global::MelbeZo.Globals.STR.VT_ZONE_2);
                        }
                        else
                        {
                            labelToUpdate.Text = string.Format("{0} {1}{2}2", phasePrefix, global::MelbeZo.Globals.STR.VT_ZONE_PREFIX,
                                global::MelbeZo.Globals.PREFIX.BUSBAR_NODE_TEXT);
                        }
                        break;

                    case global::MelbeZo.Globals.teZoneType.Zone_3:
                        labelToUpdate.Text = string.Format("{0} {1}{2}3", phasePrefix, global::MelbeZo.Globals.STR.VT_ZONE_PREFIX,
                            global::MelbeZo.Globals.PREFIX.BUSBAR_NODE_TEXT);
                        break;

                    case global::MelbeZo.Globals.teZoneType.Zone_4:
                        labelToUpdate.Text = string.Format("{0} {1}{2}4", phasePrefix, global::MelbeZo.Globals.STR.VT_ZONE_PREFIX,
                            global::MelbeZo.Globals.PREFIX.BUSBAR_NODE_TEXT);
                        break;
                }
            }
            else
            {
                // When the phase is not connected or has no voltage check, the zone is shown as a
                // fixed "..." that is not translated.
                labelToUpdate.Text = string.Format("{0} {1}{2}", phasePrefix, global::MelbeZo.Globals.STR.VT_ZONE_PREFIX, "...");
            }
        }

        /// <summary>
        /// Updates the P746 mode label and, if the active IED supports VTs, the active VT zone
        /// labels. The mode is shown only while at least one of the three phases is connected.
        /// </summary>
        private void UpdateP746ModeAndVtZone()
        {
            if (Communication_Settings.Communication.gP746PhaseAConnectionStatus ||
                Communication_Settings.Communication.gP746PhaseBConnectionStatus ||
                Communication_Settings.Communication.gP746PhaseCConnectionStatus)
            {
                // Any mode other than One_Box_Mode is shown with the THREE_BOX_MODE text.
                if (gActiveSchemeP746Mode == global::MelbeZo.Globals.teP746Mode.One_Box_Mode)
                {
                    lblP746Mode.Text = global::MelbeZo.Globals.STR.P746_MODE_PREFIX + global::MelbeZo.Globals.STR.ONE_BOX_MODE;
                }
                else
                {
                    lblP746Mode.Text = global::MelbeZo.Globals.STR.P746_MODE_PREFIX + global::MelbeZo.Globals.STR.THREE_BOX_MODE;
                }
            }
            else
            {
                // With no phase connected, the mode is shown as the same "..." used for the zone
                // labels.
                lblP746Mode.Text = global::MelbeZo.Globals.STR.P746_MODE_PREFIX + "..."; //show default values
            }

            // For IEDs without VT support, the zone labels are left untouched.
            if (global::MelbeZo.Globals.IEDFeaturesInfo.IsVTsSupported(gActiveSchemeIED))
            {
                if (gActiveSchemeP746Mode == global::MelbeZo.Globals.teP746Mode.Three_Box_Mode)
                {
                    // Only three-box mode over Ethernet shows all three phases, each labelled with
                    // its phase name. Every other combination updates only phase A's label, with
                    // no phase prefix.
                    if (ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
                    {
                        UpdateP746VtZone(Communication.gP746PhaseAConnectionStatus, Communication.gDevicePhaseAData,
                            global::MelbeZo.Globals.STR.PHASE_A, lblActiveZonePhaseA);

                        UpdateP746VtZone(Communication.gP746PhaseBConnectionStatus, Communication.gDevicePhaseBData,
                            global::MelbeZo.Globals.STR.PHASE_B, lblActiveZonePhaseB);

                        UpdateP746VtZone(Communication.gP746PhaseCConnectionStatus, Communication.gDevicePhaseCData,
                            global::MelbeZo.Globals.STR.PHASE_C, lblActiveZonePhaseC);
                    }
                    else
                    {
                        UpdateP746VtZone(Communication.gP746PhaseAConnectionStatus, Communication.gDevicePhaseAData,
                         string.Empty, lblActiveZonePhaseA);
                    }
                }
                else
                {
                    UpdateP746VtZone(Communication.gP746PhaseAConnectionStatus, Communication.gDevicePhaseAData,
                         string.Empty, lblActiveZonePhaseA);
                }
            }
        }

        /// <summary>
        /// Rebuilds the communication settings label and the device address label from the active
        /// communication type and settings.
        /// </summary>
        private void UpdateCommunicationStatus()
        {
            if (Communication_Settings.ActiveCommunicationSettings.gActiveCommType == CommunicationType.SERIAL)
            {
                //Update RS232 settings
                if (Communication_Settings.ActiveCommunicationSettings.gRS232Settings.bComPortNo == 0)
                {
                    // A port number of 0 shows the prefix followed by '-'. Any other port shows
                    // the port and baud rate; for example, port 3 at 19200 baud gives the prefix
                    // followed by "COM3, 19200".
                    lblComSettingStatus.Text = global::MelbeZo.Globals.STR.COMM_SETTINGS_PREFIX + '-';
                }
                else
                {
                    lblComSettingStatus.Text = global::MelbeZo.Globals.STR.COMM_SETTINGS_PREFIX + "COM" +
                        Communication_Settings.ActiveCommunicationSettings.gRS232Settings.bComPortNo.ToString() +
                        ", " + Communication_Settings.ActiveCommunicationSettings.gRS232Settings.u16BaudRate.ToString();
                }

               //Update device address                
                lblDevAddrStatus.Text = global::MelbeZo.Globals.STR.DEVICE_ADDRESS_PREFIX +
                    Communication_Settings.ActiveCommunicationSettings.gDevicePhaseAAddress.ToString();
            }
            else //Ethernet or GPRS
            {

                // Covers every type that is not SERIAL. In dynamic synoptic three-box mode both
                // labels are blanked; in that mode UpdateDeviceStatus shows a separate status
                // panel for each phase instead.
                if ((teActiveSchemeMode.DynamicSynopticMode == gActiveSchemeMode) &&
                        (global::MelbeZo.Globals.teP746Mode.Three_Box_Mode == gActiveSchemeP746Mode))
                {
                    lblComSettingStatus.Text = string.Empty;
                    lblDevAddrStatus.Text = string.Empty;
                }
                else
                {
                    //Update network settings
                    lblComSettingStatus.Text = global::MelbeZo.Globals.STR.COMM_SETTINGS_PREFIX + global::MelbeZo.Globals.STR.IP_ADDR_PREFIX +
                        Communication_Settings.CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr;

                    // The IP address comes from CommunicationSettings.gEthernetSettingsPhaseA. A
                    // TCP port is appended only when boFixedTcpPort is set; for example, port
                    // 20000 adds ", " + TCP_PORT_PREFIX + "20000".
                    if (Communication_Settings.CommunicationSettings.gEthernetSettingsPhaseA.boFixedTcpPort)
                    {
                        lblComSettingStatus.Text += ", " + global::MelbeZo.Globals.STR.TCP_PORT_PREFIX +
                            Communication_Settings.CommunicationSettings.gEthernetSettingsPhaseA.u16TcpPortNo.ToString();
                    }

                    //Update device address                    
                    lblDevAddrStatus.Text = global::MelbeZo.Globals.STR.DEVICE_ADDRESS_PREFIX +
                        Communication_Settings.ActiveCommunicationSettings.gDevicePhaseAAddress.ToString();
                }
            }
        }
        /// <summary>
        /// Sets the status bitmap and text for each device phase from the connection flags. It is
        /// public, so callers outside the form can refresh the indicators after changing those
        /// flags.
        /// </summary>
        public void UpdateDeviceStatus()
        {
            // Over serial, the phase B and C panels are hidden and phase A uses the
            // DEV_STATUS_CONNECTED or DEV_STATUS_DISCONNECTED text.
            if (Communication_Settings.ActiveCommunicationSettings.gActiveCommType == CommunicationType.SERIAL)
            {
                pnlDevPhaseBStatus.Visible = false;
                pnlDevPhaseCStatus.Visible = false;

                //Update phase A  status
                if (Communication_Settings.Communication.gP746PhaseAConnectionStatus)
                {
                    picDevicePhaseAStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_NOT_ACTIVE;
                    lblDevPhaseAStatus.Text = global::MelbeZo.Globals.STR.DEV_STATUS_CONNECTED;
                }
                else
                {
                    picDevicePhaseAStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_ACTIVE;
                    lblDevPhaseAStatus.Text = global::MelbeZo.Globals.STR.DEV_STATUS_DISCONNECTED;
                }
            }
            else
            {
                //Update phase A status
                if (Communication_Settings.Communication.gP746PhaseAConnectionStatus)
                {
                    picDevicePhaseAStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_NOT_ACTIVE;
                    // For types other than serial, the phase A text is built from STATUS, a colon,
                    // P746, PHASE_A and CONNECTED or NOT_CONNECTED, separated by double spaces.
                    lblDevPhaseAStatus.Text = global::MelbeZo.Globals.STR.STATUS + ":  " + global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_A
                        + "  " + global::MelbeZo.Globals.STR.CONNECTED;
                }
                else
                {
                    picDevicePhaseAStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_ACTIVE;
                    lblDevPhaseAStatus.Text = global::MelbeZo.Globals.STR.STATUS + ":  " + global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_A
                        + "  " + global::MelbeZo.Globals.STR.NOT_CONNECTED;
                }

                // The phase B and C panels are filled in and shown only in dynamic synoptic
                // three-box mode; in every other case they are hidden.
                if ((teActiveSchemeMode.DynamicSynopticMode == gActiveSchemeMode) && (global::MelbeZo.Globals.teP746Mode.Three_Box_Mode == gActiveSchemeP746Mode))
                {
                    //Update phase B status
                    if (Communication_Settings.ActiveCommunicationSettings.gP746PhaseBEnabled)
                    {
                        if (Communication_Settings.Communication.gP746PhaseBConnectionStatus)
                        {
                            picDevicePhaseBStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_NOT_ACTIVE;
                            lblDevPhaseBStatus.Text = global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_B + "  " +
                                global::MelbeZo.Globals.STR.CONNECTED;
                        }
                        else
                        {
                            picDevicePhaseBStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_ACTIVE;
                            lblDevPhaseBStatus.Text = global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_B + "  " +
                                global::MelbeZo.Globals.STR.NOT_CONNECTED;
                        }
                    }
                    else
                    {
                        picDevicePhaseBStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_DISABLED;
                        lblDevPhaseBStatus.Text = global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_B + "  " + global::MelbeZo.Globals.STR.DISABLED;
                    }

                    //Update phase C status
                    if (Communication_Settings.ActiveCommunicationSettings.gP746PhaseCEnabled)
                    {
                        if (Communication_Settings.Communication.gP746PhaseCConnectionStatus)
                        {
                            picDevicePhaseCStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_NOT_ACTIVE;
                            lblDevPhaseCStatus.Text = global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_C + "  " +
                                global::MelbeZo.Globals.STR.CONNECTED;
                        }
                        else
                        {
                            picDevicePhaseCStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_ACTIVE;
                            lblDevPhaseCStatus.Text = global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_C + "  " +
                                global::MelbeZo.Globals.STR.NOT_CONNECTED;
                        }
                    }
                    else
                    {
                        picDevicePhaseCStatus.BackgroundImage = global::MelbeZo.Globals.BMP.STATUS_DISABLED;
                        lblDevPhaseCStatus.Text = global::MelbeZo.Globals.STR.P746 + "  " + global::MelbeZo.Globals.STR.PHASE_C + "  " + global::MelbeZo.Globals.STR.DISABLED;
                    }

                    // The panels are made visible only after both phases' bitmaps and texts are
                    // set.
                    pnlDevPhaseBStatus.Visible = true;
                    pnlDevPhaseCStatus.Visible = true;
                }
                else
                {
                    pnlDevPhaseBStatus.Visible = false;
                    pnlDevPhaseCStatus.Visible = false;
                }
            }
		}

	}
}
