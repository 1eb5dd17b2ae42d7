using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Diagram;
using Syncfusion.Windows.Forms.Tools;
using Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic;
using Syncfusion.Windows.Forms.Diagram.ToolBox;
using Syncfusion.Windows.Forms.Diagram.Scheme_Validation;

using MelbeZo.Globals;
using MelbeZo;
using MelbeZo.Communication_Settings;



namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
	/// <summary>
	/// Main window of the application.
	/// </summary>
    public partial class MainForm : System.Windows.Forms.Form
    {
        private string gRecentFolder; // Holds the recent folder accessed in the saving/opening dialog

        private string gRecentFile;   // Holds the name of the recently accessed scheme file

                                      //Holds the mode of the scheme oepned currently in the scheme editor
        private teActiveSchemeMode gActiveSchemeMode;

        //Holds the IED type of the scheme opened currently in the scheme editor
        private global::MelbeZo.Globals.teIED gActiveSchemeIED;

        //Holds the P746 mode of the scheme opened currently in the scheme editor
        private global::MelbeZo.Globals.teP746Mode gActiveSchemeP746Mode;

        //Holds the version of the scheme opened currently in the scheme editor
        private global::MelbeZo.Globals.teSchemeVersion gActiveSchemeVersion;

        //Holds the Dynamic Synoptic class
        private classDynamicSynoptic gDS = new classDynamicSynoptic();

        //Holds the Poll timer clas
        private PollTimer.classPollTimer gPollTmr = new PollTimer.classPollTimer();

        //Holds the toolbox class
        private TB gTB = new TB();

        //Holds the updating status
        private bool gGuiUpdateStatus = true;

        //For Group the schemes in MDI children windows
        private TabbedMDIManager tabMDIManager = new TabbedMDIManager();

        //For holding the TargetView Group
        private Syncfusion.Windows.Forms.Diagram.Controls.PaletteGroupView gViewFeederGroups;
        private Syncfusion.Windows.Forms.Diagram.Controls.PaletteGroupView gViewBusbarGroups;
        private Syncfusion.Windows.Forms.Diagram.Controls.PaletteGroupView gViewBusbars;

        //Holds the Validation class
        private classSchemeValidation gSV = new classSchemeValidation();

        //Holds the SuperToolTip class
        private Syncfusion.Windows.Forms.Tools.SuperToolTip gSuperToolTip;

        //Holds the ToolTipInfo class
        private Syncfusion.Windows.Forms.Tools.ToolTipInfo gToolTipInfo;

        //Holds the Design sample form File Stream class
        private FileStream gFsFileHandle;

        //Holds the FILE_OPEN_ERROR string
        private string FILE_OPEN_ERROR = "The scheme with the file name specified cannot be opened, since it is in use by some other program. Please verify...";

        //Holds the FILE_SAVE_ERROR string
        private string FILE_SAVE_ERROR = "The scheme cannot be saved with the file name specified, since a file with the same name is in use by some other program. Please verify...";

        //Holds the gCloseApplication status
        private bool gCloseApplication = false;

        //Holds the Application Combo Text String
        private string STR_DOCK_LABEL_TOOLBOX = "Toolbox";
        //Holds the Measurements Data Windos Combo Text String
        private string STR_DOCK_LABEL_MEAS_DATA = "Measurements Data";
        //Holds the MEAS_DATA_WINDOW_TWO_ZONES_WIDTH
        private int MEAS_DATA_WINDOW_TWO_ZONES_WIDTH = 273;
        //Holds the MEAS_DATA_WINDOW_FOUR_ZONES_WIDTH
        private int MEAS_DATA_WINDOW_FOUR_ZONES_WIDTH = 380;

        //Holds the MEAS_DATA_TABLE_VTS_SUPPORTED_HEIGHT
        private int MEAS_DATA_TABLE_VTS_SUPPORTED_HEIGHT = 238;
        //Holds the MEAS_DATA_TABLE_VTS_NOT_SUPPORTED_HEIGHT
        private int MEAS_DATA_TABLE_VTS_NOT_SUPPORTED_HEIGHT = 142;

        //Holds the Undo and Redo operation depth
        private int DEPTH_UNDO_REDO_OPERATION = 1;
        /// <summary>
        /// One description entry per undo/redo step, sized by DEPTH_UNDO_REDO_OPERATION.
        /// </summary>
        private string[] gstrUndoRedoDesc; // Holds the name of the undo / redo operation

        private IContainer components;
        public System.Windows.Forms.ImageList smBarItemImages;

        private System.Windows.Forms.ImageList smallImageList;
        private Syncfusion.Windows.Forms.Tools.XPMenus.MainFrameBarManager MenuandToolbarManager;
        private Syncfusion.Windows.Forms.Tools.XPMenus.Bar MainMenu;

        private Syncfusion.Windows.Forms.Tools.XPMenus.Bar tlbStandard;
        private Syncfusion.Windows.Forms.Tools.XPMenus.Bar tlbFormatting;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuFile;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuEdit;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuView;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuFormat;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuDevice;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuMode;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuHelp;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuFormatAlign;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuFormatNudge;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFileNew;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFileOpen;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFileSave;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFileSaveAs;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFilePageSetup;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFilePrint;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFilePrintPreview;

        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFileExit;

        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditUndo;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditRedo;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditCut;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditCopy;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditPaste;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditSelectAll;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditClear;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuEditClearAll;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ToolbarListBarItem mnuViewToolbar;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuViewStatusBar;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuViewGrid;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuViewGridProperties;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuFormatZoom;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuViewZoomIn;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuViewZoomOut;

        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFormatAlignTop;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFormatAlignBottom;

        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFormatNudgeUp;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFormatNudgeDown;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFormatNudgeLeft;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFormatNudgeRight;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuDeviceCommSetup;

        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuDeviceConnectToP746;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuDeviceSetPollTmr;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuDeviceStartStopPolling;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuModeSwitchBwSeAndDs;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuHelpAboutMelbeZo;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuHelpUserGuide;
        private System.Windows.Forms.OpenFileDialog ofdOpenScheme;
        private System.Windows.Forms.SaveFileDialog sfdSaveScheme;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ComboBoxBarItem cboZoomToPercent;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuDeviceGetDevData;

        private System.Windows.Forms.Label lblDevPhaseAStatus;
        private System.Windows.Forms.Label lblComSettingStatus;

        private Syncfusion.Windows.Forms.Diagram.Controls.PaletteGroupBar toolBox;
        private Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem mnuLanguage;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuLanguageEnglish;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuLanguageFrench;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuLanguageSpanish;
        private System.Windows.Forms.ImageList imgLstFeederGroups;
        private System.Windows.Forms.ImageList imgLstBusbars;
        private System.Windows.Forms.ImageList imgLstBusbarGroups;
        private System.Windows.Forms.Panel pnlDeviceAddrStatus;
        private System.Windows.Forms.Label lblDevAddrStatus;
        private System.Windows.Forms.PictureBox picDevicePhaseAStatus;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuFileClose;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuLanguageGerman;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuLanguageRussian;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuLanguageChinese;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuActivateTxtTool;
        private System.Windows.Forms.Panel grpCommonData;
        private System.Windows.Forms.Label lblActiveZonePhaseA;
        private System.Windows.Forms.Label lblZoneMeasurements;
        private System.Windows.Forms.Label lblP746Mode;
        private System.Windows.Forms.ColumnHeader clmName;
        private System.Windows.Forms.ColumnHeader clmCzValues;
        private System.Windows.Forms.ColumnHeader clmZ1Values;
        private System.Windows.Forms.ColumnHeader clmZ2Values;
        private System.Windows.Forms.PageSetupDialog dlgPageSetup;
        private Syncfusion.Windows.Forms.Tools.DockingManager DockingManager;

        private System.Windows.Forms.TableLayoutPanel tlpMeasData;
        private System.Windows.Forms.ListView lvZonePhaseValues;
        private System.Windows.Forms.ColumnHeader clmZ3Values;
        private System.Windows.Forms.ColumnHeader clmZ4Values;
        private System.Windows.Forms.TableLayoutPanel pnlStatusBar;
        private System.Windows.Forms.TableLayoutPanel pnlDevPhaseAStatus;
        private System.Windows.Forms.TableLayoutPanel pnlDevPhaseCStatus;
        private System.Windows.Forms.PictureBox picDevicePhaseCStatus;
        private System.Windows.Forms.Label lblDevPhaseCStatus;
        private System.Windows.Forms.TableLayoutPanel pnlDevPhaseBStatus;
        private System.Windows.Forms.PictureBox picDevicePhaseBStatus;
        private System.Windows.Forms.Label lblDevPhaseBStatus;
        private System.Windows.Forms.Label lblActiveZonePhaseB;
        private System.Windows.Forms.Label lblActiveZonePhaseC;
        private System.Windows.Forms.Label lblProtectionStatus;
        private System.Windows.Forms.Label lblTripStatus;
        private System.Windows.Forms.Label lblBlockedZone;
        private System.Windows.Forms.Label lblTripZone;
        private System.Windows.Forms.Label lblAlarmSignals;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelProtectionStatus;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTripStatus;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelBlockedZone;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTripZone;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelAlarm;
        private System.Windows.Forms.Label lblProtectionStatusPhaseA;
        private System.Windows.Forms.Label lblProtectionStatusPhaseB;
        private System.Windows.Forms.Label lblProtectionStatusPhaseC;
        private System.Windows.Forms.Label lblTripStatusPhaseA;
        private System.Windows.Forms.Label lblTripStatusPhaseB;
        private System.Windows.Forms.Label lblTripStatusPhaseC;
        private System.Windows.Forms.Label lblBlockedZonePhaseC;
        private System.Windows.Forms.Label lblBlockedZonePhaseA;
        private System.Windows.Forms.Label lblBlockedZonePhaseB;
        private System.Windows.Forms.Label lblTripZonePhaseC;
        private System.Windows.Forms.Label lblTripZonePhaseA;
        private System.Windows.Forms.Label lblTripZonePhaseB;
        private System.Windows.Forms.Label lblAlarmPhaseC;
        private System.Windows.Forms.Label lblAlarmPhaseA;
        private System.Windows.Forms.Label lblAlarmPhaseB;
        private System.Windows.Forms.Label lblAlarmStatusPhaseA;
        private System.Windows.Forms.Label lblAlarmStatusPhaseB;
        private System.Windows.Forms.Label lblAlarmStatusPhaseC;
        private System.Windows.Forms.ComboBox cboAlarmSignalsPhaseA;
        private System.Windows.Forms.ComboBox cboAlarmSignalsPhaseB;
        private System.Windows.Forms.ComboBox cboAlarmSignalsPhaseC;
        private System.Windows.Forms.Label lblZ1TripStatusPhaseC;
        private System.Windows.Forms.Label lblZ2TripStatusPhaseC;
        private System.Windows.Forms.Label lblZ3TripStatusPhaseC;
        private System.Windows.Forms.Label lblZ4TripStatusPhaseC;
        private System.Windows.Forms.Label lblZ1TripStatusPhaseA;
        private System.Windows.Forms.Label lblZ2TripStatusPhaseA;
        private System.Windows.Forms.Label lblZ3TripStatusPhaseA;
        private System.Windows.Forms.Label lblZ1TripStatusPhaseB;
        private System.Windows.Forms.Label lblZ2TripStatusPhaseB;
        private System.Windows.Forms.Label lblZ3TripStatusPhaseB;
        private System.Windows.Forms.Label lblZ4TripStatusPhaseB;
        private System.Windows.Forms.Label lblZ4TripStatusPhaseA;
        private System.Windows.Forms.Label lblCZBlockedStatusPhaseA;
        private System.Windows.Forms.Label lblCZBlockedStatusPhaseC;
        private System.Windows.Forms.Label lblCZBlockedStatusPhaseB;
        private System.Windows.Forms.Label lblZ1BlockedStatusPhaseA;
        private System.Windows.Forms.Label lblZ1BlockedStatusPhaseC;
        private System.Windows.Forms.Label lblZ2BlockedStatusPhaseB;
        private System.Windows.Forms.Label lblZ1BlockedStatusPhaseB;
        private System.Windows.Forms.Label lblZ2BlockedStatusPhaseC;
        private System.Windows.Forms.Label lblZ2BlockedStatusPhaseA;
        private System.Windows.Forms.Label lblZ3BlockedStatusPhaseC;
        private System.Windows.Forms.Label lblZ4BlockedStatusPhaseC;
        private System.Windows.Forms.Label lblZ3BlockedStatusPhaseB;
        private System.Windows.Forms.Label lblZ4BlockedStatusPhaseB;
        private System.Windows.Forms.Label lblZ4BlockedStatusPhaseA;
        private System.Windows.Forms.Label lblZ3BlockedStatusPhaseA;
        private System.Windows.Forms.Label lbl87BBProtStatusPhaseA;
        private System.Windows.Forms.Label lbl87BBProtStatusPhaseB;
        private System.Windows.Forms.Label lbl87BBProtStatusPhaseC;
        private System.Windows.Forms.Label lbl87BBTripStatusPhaseA;
        private System.Windows.Forms.Label lbl87BBTripStatusPhaseB;
        private System.Windows.Forms.Label lbl87BBTripStatusPhaseC;
        private System.Windows.Forms.Label lbl50BFProtStatusPhaseA;
        private System.Windows.Forms.Label lbl50BFProtStatusPhaseB;
        private System.Windows.Forms.Label lbl50BFProtStatusPhaseC;
        private System.Windows.Forms.Label lbl50BFTripStatusPhaseA;
        private System.Windows.Forms.Label lbl50BFTripStatusPhaseB;
        private System.Windows.Forms.Label lbl50BFTripStatusPhaseC;
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarItem mnuDeviceSetTripLatchPeriod;


		public MainForm(global::MelbeZo.Splash_Screen.SplashScreen frmSplashScr)
		{
            //Load form invisible 
            this.Hide();

            // Required for Windows Form Designer support
            InitializeComponent();

            //Apply the current language
            ChangeLanguage();

            //Initialise the common error string array
            STR.InitialzeCommErr();

            //Register idle event handler
            RegisterIdleEventHandler();

            //Initialise the controls
            InitialiseControls();

            //Close splash screen
            frmSplashScr.Close();

            HideMeasurementsWindow();
        }
        
        //When the window of the Application is fully loaded, Vertical scroll bar of
        //Measurement Data window sometimes gets added and due to this a part of the 
        //table data layout is not shown. Hence the Application window is hidden 
        //initially and it is made visible at this Form Load Event.
        //This ensures that the Window of the Application is fully loaded
        //before making it visible, thus the vertical scroll bar is not added in 
        //the Measurement data windows affecting the Measurement Data window layout
        private void MainForm_Load(object sender, System.EventArgs e)
        {
            //Hide measurement data window
            HideMeasurementsWindow();
        }


        /// <summary>
        /// The handler is added once in the constructor; UnregisterIdleEventHandler must remove the
        /// same method, because adding it twice would run OnIdle twice per idle cycle.
        /// </summary>
        private void RegisterIdleEventHandler()
        {
            //Add event handler
            Application.Idle += new EventHandler(OnIdle);
        }
        
 
        private void UnregisterIdleEventHandler()
        {
            //Remove event handler
            Application.Idle -= new EventHandler(OnIdle);
        }

        /// <summary>
        /// Runs on every poll-timer tick. Polling stops and an error is shown only when all three
        /// phases are disconnected; one live phase is enough to keep polling.
        /// </summary>
        private void gPollTmr_OnPollTmrElapsed(System.Object sender, System.EventArgs evtArgs)
        {
            // if no device is connected, stop timer and show error message
            if ((!Communication.gP746PhaseAConnectionStatus) &&
                (!Communication.gP746PhaseBConnectionStatus) &&
                (!Communication.gP746PhaseCConnectionStatus))
            {
                // disable start/stop polling menu item
                mnuDeviceStartStopPolling.Enabled = false;

                // stop cyclic timer
                StopPolling();

                // Show the specific communication error when a known one is reported
                if (global::MelbeZo.Communication_Settings.Communication.gCourierObj.gCommErr != Communication_API.teCommErr.Communication_Error_OK &&
                    global::MelbeZo.Communication_Settings.Communication.gCourierObj.gCommErr < Communication_API.teCommErr.Max_Communication_Errors)
                {
                    // Show Error Message
                    MsgBox.Show(STR.gCommErrStrList[(int)Communication.gCourierObj.gCommErr],
                                MsgType.Error,
                                MsgBoxButtons.Ok);
                }
                else
                {
                    // Show Error Message
                    MsgBox.Show(STR.gCommErrStrList[(int)Communication_API.teCommErr.Communication_Error_Other],
                                MsgType.Error,
                                MsgBoxButtons.Ok);
                }
            }
            else
            {
                // Device status is refreshed on every tick, even when the scheme redraw is skipped
                // because the previous update has not finished.
                UpdateDeviceStatus();

                // Stop time elapse status
                gPollTmr.StopPollingTimer();

                // Update Dynamic Synoptic Window only when previous update is completed to avoid application hang
                // due to moron key presses
                try
                {
                    // Re-entry guard: the flag is cleared before UpdateGUI runs and set back to
                    // true at the end of UpdateGUI, so a tick that arrives while an update is
                    // still in progress skips the redraw instead of stacking a second one.
                    if (gGuiUpdateStatus == true)
                    {
                        // The flag must be cleared before the call, not after, so the guard holds
                        // for the whole duration of UpdateGUI.
                        gGuiUpdateStatus = false; // Stop call back
                        UpdateGUI();
                    }
                }
                catch (Exception)
                {
                    // If UpdateGUI throws before it reaches its own reset, the flag is restored
                    // here; without this every later tick would skip the update and the live
                    // scheme would freeze.
                    gGuiUpdateStatus = true;
                }

                //Restart the polling timer
                gPollTmr.StartPollingTimer();
            }
        }

        private void UpdateGUI()
        {
            // The start and stop times bracket one UpdateGUI pass for timing; neither value is
            // used further.
            double startTimeMilliseconds = System.DateTime.Now.TimeOfDay.TotalMilliseconds;

            // Each stage has its own empty catch so a failure in one stage (scheme, zone status,
            // alarms) does not stop the stages after it from running.
            try
            {
                // Update P746 mode and TV Zone
                UpdateP746ModeAndVtZone();

                // When the synoptic update reports failure, the zone-status and alarm stages are
                // skipped for this tick, and gGuiUpdateStatus is reset before this early return
                // so later ticks still run the update.
                if (!gDS.UpdateScheme(ActiveScheme))
                {
                    gGuiUpdateStatus = true;
                    return;
                }
            }
            catch
            {
            }

            try
            {
                // In three-box mode over Ethernet each phase is a separate relay with its own
                // connection, so each phase is updated only when its own link is up; in every
                // other case only phase A's data is shown.
                if (gActiveSchemeP746Mode == teP746Mode.Three_Box_Mode &&
                    ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
                {
                    // Skipping a disconnected phase leaves its labels and latch showing the last
                    // values read.
                    if (Communication.gP746PhaseAConnectionStatus == true)
                    {
                        //Update zone status
                        UpdateZoneStatus(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_A),
                                         ref gDS.gZoneStatusPhaseA,
                                         ref Communication.gLastTripLatchPhaseA,
                                         lbl87BBProtStatusPhaseA, lbl50BFProtStatusPhaseA,
                                         lbl87BBTripStatusPhaseA, lbl50BFTripStatusPhaseA,
                                         lblCZBlockedStatusPhaseA,
                                         lblZ1BlockedStatusPhaseA, lblZ2BlockedStatusPhaseA,
                                         lblZ3BlockedStatusPhaseA, lblZ4BlockedStatusPhaseA,
                                         lblZ1TripStatusPhaseA, lblZ2TripStatusPhaseA,
                                         lblZ3TripStatusPhaseA, lblZ4TripStatusPhaseA);
                    }

                    if (Communication.gP746PhaseBConnectionStatus == true)
                    {
                        //Update zone status
                        UpdateZoneStatus(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_B),
                                         ref gDS.gZoneStatusPhaseB,
                                         ref Communication.gLastTripLatchPhaseB,
                                         lbl87BBProtStatusPhaseB, lbl50BFProtStatusPhaseB,
                                         lbl87BBTripStatusPhaseB,
                                         lbl50BFTripStatusPhaseB,
                                         lblCZBlockedStatusPhaseB,
                                         lblZ1BlockedStatusPhaseB, lblZ2BlockedStatusPhaseB,
                                         lblZ3BlockedStatusPhaseB, lblZ4BlockedStatusPhaseB,
                                         lblZ1TripStatusPhaseB, lblZ2TripStatusPhaseB,
                                         lblZ3TripStatusPhaseB, lblZ4TripStatusPhaseB);
                    }

                    if (Communication.gP746PhaseCConnectionStatus == true)
                    {
                        //Update zone status
                        UpdateZoneStatus(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_C),
                                         ref gDS.gZoneStatusPhaseC,
                                         ref Communication.gLastTripLatchPhaseC,
                                         lbl87BBProtStatusPhaseC, lbl50BFProtStatusPhaseC,
                                         lbl87BBTripStatusPhaseC,
                                         lbl50BFTripStatusPhaseC,
                                         lblCZBlockedStatusPhaseC,
                                         lblZ1BlockedStatusPhaseC, lblZ2BlockedStatusPhaseC,
                                         lblZ3BlockedStatusPhaseC, lblZ4BlockedStatusPhaseC,
                                         lblZ1TripStatusPhaseC, lblZ2TripStatusPhaseC,
                                         lblZ3TripStatusPhaseC, lblZ4TripStatusPhaseC);
                    }
                }
                else
                {
                    //Update zone status
                    UpdateZoneStatus(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_A),
                                     ref gDS.gZoneStatusPhaseA,
                                     ref Communication.gLastTripLatchPhaseA,
                                     lbl87BBProtStatusPhaseA, lbl50BFProtStatusPhaseA,
                                     lbl87BBTripStatusPhaseA, lbl50BFTripStatusPhaseA,
                                     lblCZBlockedStatusPhaseA,
                                     lblZ1BlockedStatusPhaseA, lblZ2BlockedStatusPhaseA,
                                     lblZ3BlockedStatusPhaseA, lblZ4BlockedStatusPhaseA,
                                     lblZ1TripStatusPhaseA, lblZ2TripStatusPhaseA,
                                     lblZ3TripStatusPhaseA, lblZ4TripStatusPhaseA);
                }
            }
            catch
            {
            }

            try
            {
                // Same per-phase rule as the zone-status stage: separate alarm lists per phase
                // only in three-box Ethernet mode, otherwise phase A alone.
                if (gActiveSchemeP746Mode == teP746Mode.Three_Box_Mode &&
                    ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
                {
                    if (Communication.gP746PhaseAConnectionStatus == true)
                    {
                        gDS.UpdateAlarmSignals(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_A),
                                               cboAlarmSignalsPhaseA,
                                               lblAlarmStatusPhaseA,
                                               gDS.gAlarmDispListPhaseA);
                    }

                    if (Communication.gP746PhaseBConnectionStatus == true)
                    {
                        gDS.UpdateAlarmSignals(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_B),
                                               cboAlarmSignalsPhaseB,
                                               lblAlarmStatusPhaseB,
                                               gDS.gAlarmDispListPhaseB);
                    }

                    if (Communication.gP746PhaseCConnectionStatus == true)
                    {
                        gDS.UpdateAlarmSignals(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_C),
                                               cboAlarmSignalsPhaseC,
                                               lblAlarmStatusPhaseC,
                                               gDS.gAlarmDispListPhaseC);
                    }
                }
                else
                {
                    //Update alarm status
                    gDS.UpdateAlarmSignals(Measurement_Data_Database.MDDB.GetInstance(tePhase.Phase_A),
                                           cboAlarmSignalsPhaseA,
                                           lblAlarmStatusPhaseA,
                                           gDS.gAlarmDispListPhaseA);
                }
            }
            catch
            {
            }
            
            // Initialise GUI Status flag
            gGuiUpdateStatus = true;

            // for status elapse check
            double stopTimeMilliseconds = System.DateTime.Now.TimeOfDay.TotalMilliseconds;
        }

        private void InitialiseControls()
        {
            //To add the bitmap controls in controls collection
            BMP.InitBitmapCollection();

            //Format mnu doesn't used in the first release of Designer
            mnuFormat.Visible = false;

            //Save file dialog - To set filter property for scheme files
            sfdSaveScheme.Filter = "Scheme Files|*.scheme";

            //Open file dialog - To set filter property for scheme files
            ofdOpenScheme.Filter = "Scheme Files|*.scheme";

            //Load feeders and other palette items to toolbar
            LoadToolBox();

            //Set communication status
            UpdateCommunicationStatus();

            //MenuColors - To Synchronize the backcolor of Main menu & command bar with the forms backcolor
            MenuColors.MainMenuBackColor = BackColor;
            // Menu and command-bar colours follow the form's BackColor so they match the rest of
            // the window.
            MenuColors.CommandBarBackColor = BackColor;
            
            //To change the color of the toolbox according to the appearance of the application.
            toolBox.BackColor = BackColor;

            //Instantiating ToolTipInfo class
            gToolTipInfo = new ToolTipInfo();

            //To set the backcolor of the tooltip same as that of the form
            gToolTipInfo.BackColor = BackColor;

            //For displaying the textual information
            gSuperToolTip = new SuperToolTip();

            //Update strings based on localisation
            RefreshCurrentLocalisation();

            //Activate txt tool
            mnuModeSwitchBwSeAndDs.Text = MNU_TXT.SWT_TO_DS_MODE;

            //Maximize the main form
            WindowState = FormWindowState.Maximized;

            //Update Device Status
            UpdateDeviceStatus();
        }
        
        private DesignForm ActiveDesignForm
		{
			get
			{
				DesignForm df=null;
				// Returns null when no MDI child is open or the active child is not a DesignForm.
				if(this.ActiveMdiChild != null)
				{
					df = this.ActiveMdiChild as DesignForm;
				}
				return df;
			}
		}


		/// <summary>
		/// Returns null under the same conditions as ActiveDesignForm; UpdateGUI passes this to
		/// UpdateScheme, so a tick with no open scheme goes to that call with null.
		/// </summary>
		private Syncfusion.Windows.Forms.Diagram.Controls.Diagram ActiveScheme
		{
			get
			{
				Syncfusion.Windows.Forms.Diagram.Controls.Diagram diag = null;
				if(this.ActiveMdiChild != null)
				{
					DesignForm df =this.ActiveMdiChild as DesignForm;
					if(df != null)
						diag = df.Scheme;
				}
				return diag;
			}
		}



		/// <summary>
		/// This event handler allows the user to create a new scheme.
		/// The scheme can be either full IED or single breaker (splitted) version.
		/// This event can be invoked from a menu or a toolbar button.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFileNew_Click(object sender, System.EventArgs e)
		{
			//Only one ,diagram per window is permitted. if any exists already close it?
			if(this.ActiveScheme!= null)
			{
                // Only one scheme may be open at a time; the user must close the current one
                // before a new one can be created.
                MsgBox.Show(MSG.CLOSE_SCHEME_BEFORE_CREATE_NEW_SCHEME, MsgType.Error, MsgBoxButtons.Ok);
				return;
			}
            // Nothing is created and no state changes if the mode dialog is cancelled.
            ModeSelectionDialog newMode = new global::MelbeZo.Communication_Settings.ModeSelectionDialog();

            if (newMode.ShowDialog(this) == DialogResult.OK)
            {
                //Create Design from if a diagram does not exist already
                DesignForm df = new DesignForm();
                // The form must be an MDI child and shown before ActiveDesignForm below can return
                // it, since that property reads ActiveMdiChild.
                df.MdiParent = this;
                // The closing handler is attached before Show so closing the new scheme always
                // passes through DesignForm_FormClosing.
                df.FormClosing += new FormClosingEventHandler(DesignForm_FormClosing);
                df.Show();

                //Mark that the scheme is created in scheme editor mode
                gActiveSchemeMode = teActiveSchemeMode.SchemeEditorMode;
                // The mode and IED type chosen in the dialog become the active-scheme state used
                // by UpdateGUI to choose between per-phase and phase-A-only updates.
                gActiveSchemeP746Mode = newMode.gSelP746Mode;
                gActiveSchemeIED = newMode.gSelIED;

                //Currently the full version of Melrovex P746 HMI is available.
                //However this can be changed in the later versions
                gActiveSchemeVersion = teSchemeVersion.Version_2_0;

                //Based on the P746 mode and IED Type set the constraint on P746Label object
                ActiveDesignForm.DefineSchemeEditorConstraints(gActiveSchemeP746Mode, gActiveSchemeIED);

                //Insert the P746 mode in the History table
                ActiveDesignForm.InsertSchemeMode(gActiveSchemeP746Mode);
                
                //Insert IED Type in the History table
                ActiveDesignForm.InsertIEDType(gActiveSchemeIED);

                //Insert scheme version in the History table
                ActiveDesignForm.InsertSchemeVersion(gActiveSchemeVersion);

                //To avoid the unsaved scheme while opening this will not ask to save the scheme.
                ActiveDesignForm.Scheme.Model.Modified = false;

                //Enable the mode button
                mnuModeSwitchBwSeAndDs.Enabled = true;

                //Update Communcation Status
                UpdateCommunicationStatus();

                //Update Device Status
                UpdateDeviceStatus();

                // Set the zoom value of the new schema to 100%
                InitialiseZoomPercent();
            }//if(newMode.ShowDialog(this) == DialogResult.OK)

        }

        /// <summary>
        /// Sets only the combo box text to "100%"; this is called for every new scheme so it does
        /// not keep the zoom of the previous one.
        /// </summary>
        private void InitialiseZoomPercent()
        {
            //to reset the zoom to the initial default 100 % 
            this.cboZoomToPercent.TextBoxValue = "100%";

        }
	}
}
