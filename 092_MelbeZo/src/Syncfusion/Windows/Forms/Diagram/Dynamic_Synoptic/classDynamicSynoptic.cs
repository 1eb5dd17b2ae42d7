/*
 * Drives a live Syncfusion diagram of feeder groups and busbar tie groups from measurement data.
 * Setup walks the diagram nodes and records each group's shapes in arrays: feeder slots are
 * indexed by the number in the group's Tag, tie-group slots by the order they are found. It then
 * places a small ListView beside each CT, starts the query handler's polling thread, and
 * subscribes to the parser's state-change events. CheckForEnoughSpaceAndInfoListControls must run
 * first, because it sets the mode, the IED and the array sizes that InitDynamicSynopticMode and
 * every later update use. UpdateScheme then writes CT currents, zone differential and bias
 * currents and zone voltages into the ListViews, with the parser retexturing breaker, CT and
 * isolator shapes in between. The alarm methods compare a block of DDB signals with a caller-owned
 * flag array and keep a ComboBox in step.
 */
using System;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using System.Threading;
using MelbeZo.Globals;
using MelbeZo.Communication_Settings;
using Measurement_Data_Database;
using Syncfusion.Windows.Forms.Diagram.Controls;
using Syncfusion.Windows.Forms.Diagram;
using Data_Query_Handler;

namespace Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic
{
    using Diagram = Syncfusion.Windows.Forms.Diagram.Controls.Diagram;

    /// <summary>
    /// Keeps all state for one diagram session: node arrays, per-slot flags handed to the query
    /// handler and parser, and the zone table reference. Instance methods share these fields
    /// without locking, except the zone table, which is guarded by Monitor on the ListView itself.
    /// </summary>
    class classDynamicSynoptic
    {
        //***************************************************
        // Defines used in the local procedures
        private int gDsMaxNoOfFdrs = 0;
        /// <summary>
        /// Set in CheckForEnoughSpaceAndInfoListControls: 1 for P746_1K_IED, otherwise 6. It sizes
        /// gBbGrpNodesList, gDsBbGrpNodesInfo and gDsAscTieGroupsList, and bounds every tie-group
        /// loop. gDsMaxNoOfFdrs above plays the same role for feeder arrays.
        /// </summary>
        private int gDsMaxNoOfTieGrps = 0;
        /// <summary>
        /// Next free tie-group slot. UpdateBbGrpNodesList hands out its current value and then
        /// increments it, so slots follow diagram node order. It is reset to 0 before each
        /// BuildNodesList so a rebuild starts again at slot 0.
        /// </summary>
        private int gDsNoOfTieGrpsPresent = 0;

        /// <summary>
        /// Receives the feeder and tie-group flag arrays and the tie-group info in
        /// InitDynamicSynopticMode. Its polling thread runs until StopDynamicSynopticMode.
        /// </summary>
        classDataQueryHandler gDQH = new classDataQueryHandler();
		/// <summary>
		/// Gets the same slot arrays in InitDynamicSynopticMode. UpdateScheme calls ProcessP746Data
		/// on each cycle, and the events it exposes are routed to the gDP_On... handlers below.
		/// </summary>
		classDataParser gDP = new classDataParser();

        /// <summary>
        /// Written only by CheckForEnoughSpaceAndInfoListControls. It decides between one-box paths
        /// (four phase rows from one database) and three-box paths (one phase row per device) in
        /// both the CT list layout and the updates.
        /// </summary>
        private teP746Mode gDsActiveP746Mode;
        /// <summary>
        /// Also written only by CheckForEnoughSpaceAndInfoListControls. It is passed to
        /// IEDFeaturesInfo to decide whether zone 3/4 and voltage rows exist, and P746_1M_IED
        /// shifts the voltage rows down by one.
        /// </summary>
        private teIED gDsActiveIED;
        
        //--------------------------------------------------
        // Constant defines for CT information display.
        private const int CT_INFO_NAME_FLD_WIDTH = 23;
        /// <summary>
        /// Column widths of each CT list; CreateCtInfoList applies them to the name column and the
        /// value column.
        /// </summary>
        private const int CT_INFO_VALUE_FIELD_WIDTH = 39;

        /// <summary>
        /// Size of each CT ListView. The placement code treats the pin point as the control's
        /// centre, so it uses half the height (60) to put the control's edge beside a group.
        /// </summary>
        private const int CT_INFO_HEIGHT = 120;
        private const int CT_INFO_WIDTH = 60;
        
        /// <summary>
        /// Gap between a group edge and its CT list. With the values here, a list pinned below a
        /// group whose bottom is at 300 gets its centre at 300 + 60 + 20 = 380 and spans 320 to
        /// 440.
        /// </summary>
        private const int CT_INFO_OFFSET = 20;
        /// <summary>
        /// Smaller gap for busbar CT lists, and the tolerance band used when testing whether a
        /// busbar node's bottom edge crosses a CT list.
        /// </summary>
        private const int CT_INFO_SLIGHT_OFFSET = 2;

        //--------------------------------------------------
        // Font used in ListView for CT info. Introduced to allow change font size in ListView (to avoid '.e.' in cstm enviroment
        private static Font CTValuesFontDefault = new Font("Arial", 8, FontStyle.Bold, GraphicsUnit.Point, 0);
        /// <summary>
        /// Shared by every CT list item. CheckAndChangeFontSizeForLvItem swaps an item between
        /// these two fonts instead of creating a font on each update.
        /// </summary>
        private static Font CTValuesFontSmall   = new Font("Arial", 7, FontStyle.Bold, GraphicsUnit.Point, 0);
        // Limit value to change used font to the smaller one
        private static float MinValueForFontSizeChange = 1000;

		//--------------------------------------------------
        // Global datastructure signifying ascii values of feeders used in IED
		public bool[]					gDsAscFdrList;
		/// <summary>
		/// One flag per tie-group slot, true when UpdateBbGrpNodesList filled that slot. Built by
		/// InitAscTieGroupList and passed to the query handler.
		/// </summary>
		public bool[]					gDsAscTieGroupsList;
		/// <summary>
		/// Per feeder slot, true when the two isolator name Tags were in descending order and were
		/// swapped so that Iso1 holds the lower busbar number.
		/// </summary>
		public bool[]					gDsIsoSwapped;

		/// <summary>
		/// Busbar numbers taken from the isolator name Tags, per feeder slot, after the ordering
		/// described above. The value 0 remains for feeders without that isolator.
		/// </summary>
		public int[]					gDsIso1ConnectedBusbar;
		public int[]					gDsIso2ConnectedBusbar;

		/// <summary>
		/// Lookup tables indexed by a group's type index. They give the child-node positions for
		/// the CB, CT, lines, isolators and names, and which components the group type has.
		/// </summary>
		public classFdrGrpCfg 			gFdrGrpCfg = new classFdrGrpCfg();
		public classBbGrpCfg 			gBbGrpCfg = new classBbGrpCfg();
  
		//--------------------------------------------------
		// Local datastructures
		private tstBbGrpNodesInfo[]		gDsBbGrpNodesInfo;

		//--------------------------------------------------
        // Global protection zone parameters
		public tstZoneStatus           	gZoneStatusPhaseA;
		/// <summary>
		/// Public per-phase zone status records; callers pass them by ref into UpdateZoneStatus.
		/// </summary>
		public tstZoneStatus           	gZoneStatusPhaseB;
		public tstZoneStatus           	gZoneStatusPhaseC;

        // Global alarm parameters
        public bool[] gAlarmDdbSignals   = new bool[42] ;
        /// <summary>
        /// All four arrays have 42 entries. gAlarmDdbSignals holds the latest read of DDB signals
        /// 309 to 350. Callers pass the per-phase display lists to UpdateAlarmSignals, which
        /// updates them in place. InitAlarmDdbSignals clears all four.
        /// </summary>
        public bool[] gAlarmDispListPhaseA = new bool[42];
        public bool[] gAlarmDispListPhaseB = new bool[42];
        public bool[] gAlarmDispListPhaseC = new bool[42];

		//--------------------------------------------------
		// Local data structures
		private ListView 				gZonePhaseValues;
		/// <summary>
		/// Feeder slots indexed by the feeder group's Tag minus one, so slot 0 is feeder 1. Entries
		/// with boIsFdrAscWithP746 false have no diagram group.
		/// </summary>
		tstFdrGrpNodes[] 				gFdrGrpNodesList;
		/// <summary>
		/// Tie-group slots in the order BuildNodesList meets busbar groups. The parser's event
		/// indexes refer to these same slots.
		/// </summary>
		tstBbGrpNodes[] 				gBbGrpNodesList;

		//--------------------------------------------------
		// Minimal space needed for CT info control
		private int                     MIN_SPACE = 120;

        //-----------------------------------------------------------------------
		// Public function to refresh all dynamic values of the scheme
		//-----------------------------------------------------------------------
        public bool UpdateScheme(Diagram scheme)
		{     
            // Primary CT rows come from a single database. In three-box Ethernet mode it is the
            // first connected device in A, B, C order, and if none is connected this step writes
            // nothing. Every other mode reads the Phase A database.
            if ((teP746Mode.Three_Box_Mode == gDsActiveP746Mode) &&
                (ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET))
            {
                if (Communication.gP746PhaseAConnectionStatus)
                {
                    UpdateCtPrimaryValues(MDDB.GetInstance(tePhase.Phase_A));
                }
                else if (Communication.gP746PhaseBConnectionStatus)
                {
                    UpdateCtPrimaryValues(MDDB.GetInstance(tePhase.Phase_B));
                }
                else if (Communication.gP746PhaseCConnectionStatus)
                {
                    UpdateCtPrimaryValues(MDDB.GetInstance(tePhase.Phase_C));
                }
            }
            else
            {
                UpdateCtPrimaryValues(MDDB.GetInstance(tePhase.Phase_A));
            }
            // Each stage ends by redrawing the diagram and calling ProcessWindowsMsgQueue, so the
            // screen shows partial progress between stages.
            scheme.Refresh();
            global::MelbeZo.Globals.OS.ProcessWindowsMsgQueue();

            // The parser events registered in RegisterStateChangeEventHandlers retexture CB, CT
            // and isolator shapes. Any that fire during this call appear at the next refresh.
            gDP.ProcessP746Data();

            global::MelbeZo.Globals.OS.ProcessWindowsMsgQueue();
            // One-box mode reads all four phase values of each feeder from the Phase A database.
            // Three-box Ethernet mode gives each connected device only the row of the phase it
            // protects.
            if (teP746Mode.One_Box_Mode == this.gDsActiveP746Mode)
            {
                this.UpdateOneBoxModeCtValues(MDDB.GetInstance(tePhase.Phase_A));
            }
            else if (ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
            {
                // Marks protected phases already written so that two devices reporting the same
                // phase do not both write it; the earlier device in A, B, C order wins. For
                // example, if devices A and B both report Phase_B, only A's database fills the IB
                // rows. C is checked last, so nothing needs marking after it.
                bool[] aProtectedPhase = new bool[3];

                if (Communication.gP746PhaseAConnectionStatus &&
                    (false == aProtectedPhase[(int)Communication.gDevicePhaseAData.eProtectedPhase]))
                {
                    this.UpdateThreeBoxModeCtValues(MDDB.GetInstance(tePhase.Phase_A),
                                                    Communication.gDevicePhaseAData.eProtectedPhase);

                    aProtectedPhase[(int)Communication.gDevicePhaseAData.eProtectedPhase] = true;
                }
                if (Communication.gP746PhaseBConnectionStatus &&
                    (false == aProtectedPhase[(int)Communication.gDevicePhaseBData.eProtectedPhase]))
                {
                    this.UpdateThreeBoxModeCtValues(MDDB.GetInstance(tePhase.Phase_B),
                                                    Communication.gDevicePhaseBData.eProtectedPhase);

                    aProtectedPhase[(int)Communication.gDevicePhaseBData.eProtectedPhase] = true;
                }
                if (Communication.gP746PhaseCConnectionStatus &&
                    (false == aProtectedPhase[(int)Communication.gDevicePhaseCData.eProtectedPhase]))
                {

                    this.UpdateThreeBoxModeCtValues(MDDB.GetInstance(tePhase.Phase_C),
                                                    Communication.gDevicePhaseCData.eProtectedPhase);
                }
            }
            else
            {
                // Three-box mode over a non-Ethernet link uses only the Phase A device's database,
                // placed on the row of the phase that device reports.
                this.UpdateThreeBoxModeCtValues(MDDB.GetInstance(tePhase.Phase_A),
                                                Communication.gDevicePhaseAData.eProtectedPhase);
            }
            scheme.Refresh();
            global::MelbeZo.Globals.OS.ProcessWindowsMsgQueue();
            // Tie-group CT rows follow the same mode and first-device-wins rules as the feeder
            // rows above.
            if (teP746Mode.One_Box_Mode == this.gDsActiveP746Mode)
            {
                this.UpdateOneBoxModeTieGrpsCtValues(MDDB.GetInstance(tePhase.Phase_A));
            }
            else if (ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
            {
                // Fresh marker array, so the tie-group pass does not depend on which phases the
                // feeder pass marked.
                bool[] aProtectedPhase = new bool[3];
                if (Communication.gP746PhaseAConnectionStatus &&
                    (false == aProtectedPhase[(int)Communication.gDevicePhaseAData.eProtectedPhase]))
                {
                    this.UpdateThreeBoxModeTieGrpsCtValues(MDDB.GetInstance(tePhase.Phase_A),
                                                           Communication.gDevicePhaseAData.eProtectedPhase);

                    aProtectedPhase[(int)Communication.gDevicePhaseAData.eProtectedPhase] = true;
                }
                if (Communication.gP746PhaseBConnectionStatus &&
                    (false == aProtectedPhase[(int)Communication.gDevicePhaseBData.eProtectedPhase]))
                {
                    this.UpdateThreeBoxModeTieGrpsCtValues(MDDB.GetInstance(tePhase.Phase_B),
                                                           Communication.gDevicePhaseBData.eProtectedPhase);

                    aProtectedPhase[(int)Communication.gDevicePhaseBData.eProtectedPhase] = true;
                }
                if (Communication.gP746PhaseCConnectionStatus &&
                    (false == aProtectedPhase[(int)Communication.gDevicePhaseCData.eProtectedPhase]))
                {

                    this.UpdateThreeBoxModeTieGrpsCtValues(MDDB.GetInstance(tePhase.Phase_C),
                                                           Communication.gDevicePhaseCData.eProtectedPhase);
                }
            }
            else
            {
                this.UpdateThreeBoxModeTieGrpsCtValues(MDDB.GetInstance(tePhase.Phase_A),
                                                       Communication.gDevicePhaseAData.eProtectedPhase);
            }
            global::MelbeZo.Globals.OS.ProcessWindowsMsgQueue();
            // Rebuilds the zone table every cycle. Every value cell goes back to "..." and
            // gZonePhaseValues is reassigned, so rows no device writes below show "..." rather
            // than stale numbers.
            InitZonePhaseValuesList(gZonePhaseValues);

			// Phase info
			if (teP746Mode.Three_Box_Mode == gDsActiveP746Mode &&
                ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
			{
                // Devices are written in C, B, A order. Later writes replace earlier ones on any
                // row they share, so the Phase A device's values prevail, for instance when it
                // reports All_Phases and fills all six current rows.
                if (Communication.gP746PhaseCConnectionStatus)
                {
                    UpdateZonePhaseCurrentsValues(MDDB.GetInstance(tePhase.Phase_C),
                                                  Communication.gDevicePhaseCData.eProtectedPhase);
                }
                if (Communication.gP746PhaseBConnectionStatus)
                {
                    UpdateZonePhaseCurrentsValues(MDDB.GetInstance(tePhase.Phase_B),
                                                  Communication.gDevicePhaseBData.eProtectedPhase);
                }                
                if (Communication.gP746PhaseAConnectionStatus)
                {
                    UpdateZonePhaseCurrentsValues(MDDB.GetInstance(tePhase.Phase_A),
                                                  Communication.gDevicePhaseAData.eProtectedPhase);
                }
			}
			else
			{
                // Single-device path: the Phase A database fills the rows of the phase reported by
                // the Phase A device, or all six rows for All_Phases.
                UpdateZonePhaseCurrentsValues(MDDB.GetInstance(tePhase.Phase_A),
                                              Communication.gDevicePhaseAData.eProtectedPhase);
			}

			// Voltage Info
			if (teP746Mode.Three_Box_Mode == gDsActiveP746Mode &&
                ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
			{
                // Voltages are written into the column of the device's zone type. When connected
                // devices share a zone type, only the one whose eProtectedPhase compares lowest
                // writes, so each zone column is filled once. Devices with distinct zones each
                // write their own column.
                if (Communication.gP746PhaseAConnectionStatus)
                {
                    if (Communication.gP746PhaseBConnectionStatus)
                    {
                        if (Communication.gP746PhaseCConnectionStatus)          // All 3 phases
                        {
                            // All three devices share one zone. The branch picks the minimum of
                            // three protected phases, with ties going to the earlier letter. For
                            // example, if A and C report the same phase and B a higher one, A <= B
                            // and A <= C, so A writes.
                            if ((Communication.gDevicePhaseAData.eZoneType == Communication.gDevicePhaseBData.eZoneType) &&
                                (Communication.gDevicePhaseAData.eZoneType == Communication.gDevicePhaseCData.eZoneType))
                            {
                                if (Communication.gDevicePhaseAData.eProtectedPhase <= Communication.gDevicePhaseBData.eProtectedPhase)
                                {
                                    if (Communication.gDevicePhaseAData.eProtectedPhase <= Communication.gDevicePhaseCData.eProtectedPhase)         // A < B && A < C
                                    {
                                        UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                                    }
                                    else                                        // A < B && A >= C
                                    {
                                        UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                                    }
                                }
                                else if(Communication.gDevicePhaseBData.eProtectedPhase <= Communication.gDevicePhaseCData.eProtectedPhase)     // A >= B && B <= C
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                                }
                                else                                            // A >= B && B > C
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                                }
                            }
                            else if (Communication.gDevicePhaseAData.eZoneType == Communication.gDevicePhaseBData.eZoneType)
                            {
                                if (Communication.gDevicePhaseAData.eProtectedPhase <= Communication.gDevicePhaseBData.eProtectedPhase)
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                                }
                                else
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                                }

                                UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                                
                            }
                            else if (Communication.gDevicePhaseAData.eZoneType == Communication.gDevicePhaseCData.eZoneType)
                            {
                                if (Communication.gDevicePhaseAData.eProtectedPhase <= Communication.gDevicePhaseCData.eProtectedPhase)
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                                }
                                else
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                                }

                                UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);

                            }
                            else if (Communication.gDevicePhaseBData.eZoneType == Communication.gDevicePhaseCData.eZoneType)
                            {
                                if (Communication.gDevicePhaseBData.eProtectedPhase <= Communication.gDevicePhaseCData.eProtectedPhase)
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                                }
                                else
                                {
                                    UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                                }

                                UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);

                            }
                            else
                            {
                                // Three different zones, so each device fills its own column.
                                UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                                UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                                UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                            }
                        }
                        else
                        {        
                            // Only A and B are connected. Different zones give two writes; the
                            // same zone gives one write by the lower protected phase, with a tie
                            // going to A.
                            if (Communication.gDevicePhaseAData.eZoneType != Communication.gDevicePhaseBData.eZoneType)
                            {
                                UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                                UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                            }
                            else if (Communication.gDevicePhaseAData.eProtectedPhase <= Communication.gDevicePhaseBData.eProtectedPhase)
                            {
                                UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                            }
                            else
                            {
                                UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                            }
                        }
                    }
                    else if (Communication.gP746PhaseCConnectionStatus)
                    {
                        // A and C connected, B not: same pairing rule as for A and B.
                        if (Communication.gDevicePhaseAData.eZoneType != Communication.gDevicePhaseCData.eZoneType)
                        {
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                        } 
                        else if (Communication.gDevicePhaseAData.eProtectedPhase <= Communication.gDevicePhaseCData.eProtectedPhase)
                        {
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                        }
                        else
                        {
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                        }
                    }
                    else
                    {
                        // Only A connected among the three.
                        UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
                    }
                }
                else if (Communication.gP746PhaseBConnectionStatus)
                {
                    // A is disconnected: B and C are paired by the same rule, or B is written
                    // alone.
                    if (Communication.gP746PhaseCConnectionStatus)
                    {
                        if (Communication.gDevicePhaseBData.eZoneType != Communication.gDevicePhaseCData.eZoneType)
                        {
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                        }
                        else if (Communication.gDevicePhaseBData.eProtectedPhase <= Communication.gDevicePhaseCData.eProtectedPhase)
                        {
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                        }
                        else
                        {
                            UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                        }
                    }
                    else
                    {
                        UpdateZonePhaseVoltagesValues(tePhase.Phase_B, Communication.gDevicePhaseBData.eZoneType);
                    }
                }
                else if (Communication.gP746PhaseCConnectionStatus)
                {                    
                    // Only C connected.
                    UpdateZonePhaseVoltagesValues(tePhase.Phase_C, Communication.gDevicePhaseCData.eZoneType);
                }

			}
			else
			{
                // One-box or non-Ethernet mode uses the Phase A database and zone type.
                // UpdateZonePhaseVoltagesValues still requires gP746PhaseAConnectionStatus and
                // that device's bVoltageCheck, so otherwise the voltage rows stay "...".
                UpdateZonePhaseVoltagesValues(tePhase.Phase_A, Communication.gDevicePhaseAData.eZoneType);
			}

			scheme.Refresh();
			global::MelbeZo.Globals.OS.ProcessWindowsMsgQueue();

			return true;
		}

        //-----------------------------------------------------------------------
		// Private function which removes all registered state change hanlders
		//-----------------------------------------------------------------------
        private void UnregisterStateChangeEventHanlders()
        {
            // Each -= builds a new delegate for the same method on this instance. C# delegate
            // equality matches it to the one added in RegisterStateChangeEventHandlers and removes
            // it.
            gDP.OnCbStateChanged -= new classDataParser.CbStateChangeHandler(gDP_OnCbStateChanged);
            gDP.OnCtStateChanged -= new classDataParser.CtStateChangeHandler(gDP_OnCtStateChanged);
            gDP.OnIsolatorStateChanged -= new classDataParser.IsolatorStateChangeHandler(gDP_OnIsolatorStateChanged);
            gDP.OnBusCouplerStateChanged -= new classDataParser.BusCouplerStateChangeHandler(gDP_OnBusCouplerStateChanged);
            gDP.OnBusbarCtStateChanged -= new classDataParser.BusCtStateChangeHandler(gDP_OnBusbarCtStateChanged);
            gDP.OnBusbarIsolatorStateChanged -= new classDataParser.BusIsolatorStateChangeHandler(gDP_OnBusbarIsolatorStateChanged);
        }

		//-----------------------------------------------------------------------
		// Private function which registers the state change hanlders
		//-----------------------------------------------------------------------
        private void RegisterStateChangeEventHandlers()
        {
            // The six handlers index gFdrGrpNodesList and gBbGrpNodesList. InitDynamicSynopticMode
            // subscribes only after BuildNodesList has filled those arrays and InitProcessData has
            // given the parser the slot arrays.
            gDP.OnCbStateChanged += new classDataParser.CbStateChangeHandler(gDP_OnCbStateChanged);
            gDP.OnCtStateChanged += new classDataParser.CtStateChangeHandler(gDP_OnCtStateChanged);
            gDP.OnIsolatorStateChanged += new classDataParser.IsolatorStateChangeHandler(gDP_OnIsolatorStateChanged);
            gDP.OnBusCouplerStateChanged += new classDataParser.BusCouplerStateChangeHandler(gDP_OnBusCouplerStateChanged);
            gDP.OnBusbarCtStateChanged += new classDataParser.BusCtStateChangeHandler(gDP_OnBusbarCtStateChanged);
            gDP.OnBusbarIsolatorStateChanged += new classDataParser.BusIsolatorStateChangeHandler(gDP_OnBusbarIsolatorStateChanged);
        }
       
       //--------------------------------------------
       // Handler updating the busbar isolator state image
       //--------------------------------------------
        void gDP_OnBusbarIsolatorStateChanged(BusIsolatorStateChangeEventArgs evtArgs)
        {
            // Selects the tie group's Iso1 or Iso2 switch shape. Any eIsolator value other than
            // Iso_Type_1 selects Iso2. i32TieGrpIndex is a tie-group slot in discovery order.
            Rectangle rnIsoNode = null      ;

            // ensure visual state is correct
            if (Diagram_Wrapper.teIsoType.Iso_Type_1 == evtArgs.eIsolator)
            {
                rnIsoNode = gBbGrpNodesList[evtArgs.i32TieGrpIndex].rnIso1SwtNode;
            }
            else
            {
                rnIsoNode = gBbGrpNodesList[evtArgs.i32TieGrpIndex].rnIso2SwtNode;
            }

            // ensure node is valid
            if (null == rnIsoNode)
            {
                // The shape stays null when the group type has no such isolator, because
                // InitBbGrpNodesList nulls it and UpdateBbGrpNodesList sets it only when present.
                return;
            }
            

            // set the isolator icon
            switch (evtArgs.eBusIsolatorNewState)
            {
                // The cast exposes FillStyle for the texture. ISO_UNKNOWN, ISO_TIMED_OUT and
                // unlisted states leave the previous bitmap, so the last known position stays on
                // screen.
                case teIsoState.ISO_OPEN:
                    ((FilledPath)rnIsoNode).FillStyle.Texture = BMP.BG_Q_OPEN;
                    break;
                case teIsoState.ISO_CLOSED:
                    ((FilledPath)rnIsoNode).FillStyle.Texture = BMP.BG_Q_CLOSED;
                    break;
                case teIsoState.ISO_ALARM:
                    ((FilledPath)rnIsoNode).FillStyle.Texture = BMP.BG_Q_ALARM;
                    break;
                case teIsoState.ISO_UNKNOWN:
                case teIsoState.ISO_TIMED_OUT:
                default:
                    break;
            }
        }

        //--------------------------------------------
        // Handler updating the busbar CT state image
        //--------------------------------------------
        void gDP_OnBusbarCtStateChanged(BusCtStateChangeEventArgs evtArgs)
        {
            // i32CtIndex is used as a tie-group slot, and eBbCtType picks CT1 or CT2 within that
            // group. Any type other than Bb_Ct_Type_1 selects CT2.
            Line   lnCtLineNode = null;
            Ellipse enCtNode    = null;

            // ensure visual state is correct
            if (Diagram_Wrapper.teBbCtType.Bb_Ct_Type_1 == evtArgs.eBbCtType)
            {
                lnCtLineNode = gBbGrpNodesList[evtArgs.i32CtIndex].lnCt1LineNode;
                enCtNode     = gBbGrpNodesList[evtArgs.i32CtIndex].enCt1Node;
            }
            else
            {
                lnCtLineNode = gBbGrpNodesList[evtArgs.i32CtIndex].lnCt2LineNode;
                enCtNode     = gBbGrpNodesList[evtArgs.i32CtIndex].enCt2Node;
            }

            // ensure node is valid
            if ((null == lnCtLineNode) ||
                (null == enCtNode))
            {
                // Both the overlay line and the ellipse are restyled, so a missing one, as in a
                // group without that CT, makes the event a no-op.
                return;
            }



            // set the feeder icon
            switch (evtArgs.eBusCtNewState)
            {
                // Healthy and error both hide the line, remove the outline and clamp the texture
                // so the bitmap is drawn once rather than tiled. Unknown and timed-out states
                // change nothing.
                case teCtState.CT_HEALTHY:
                    lnCtLineNode.Visible = false;
                    enCtNode.LineStyle.LineColor = Color.Transparent;
                    enCtNode.FillStyle.Type = FillStyleType.Texture;
                    enCtNode.FillStyle.TextureWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp;
                    enCtNode.FillStyle.Texture = BMP.BG_CT_HEALTHY;
                    break;
                case teCtState.CT_ERROR:
                    lnCtLineNode.Visible = false;
                    enCtNode.LineStyle.LineColor = Color.Transparent;
                    enCtNode.FillStyle.Type = FillStyleType.Texture;
                    enCtNode.FillStyle.TextureWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp;
                    enCtNode.FillStyle.Texture = BMP.BG_CT_ERROR;
                    break;
                case teCtState.CT_UNKNOWN:
                case teCtState.CT_TIMED_OUT:
                default:
                    break;
            }
        }

        //--------------------------------------------
        // Handler updating the bus coupler state image
        //--------------------------------------------
        void gDP_OnBusCouplerStateChanged(BusCouplerStateChangeEventArgs evtArgs)
        {
            // ensure node is not null
            if ((null == gBbGrpNodesList[evtArgs.i32BusCouplerIndex].lnCbLineNode) ||
                (null == gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode))
            {
                // Groups without a bus coupler keep both nodes null from InitBbGrpNodesList, so
                // the event is ignored.
                return;
            }

            // disable line
            gBbGrpNodesList[evtArgs.i32BusCouplerIndex].lnCbLineNode.Visible = false;
            // The texture styling is applied before the state switch. A state outside the five
            // listed cases therefore still hides the line and switches to texture fill, but keeps
            // whatever bitmap was set before.
            gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.LineStyle.LineColor = Color.Transparent;
            gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.FillStyle.Type = FillStyleType.Texture;
            gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.FillStyle.TextureWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp;

            // set the bus coupler icon
            switch(evtArgs.eBusCouplerNewState)
            {
                case teBusCouplerState.BUS_COUPLER_NOT_READY_OPEN:
                    gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.FillStyle.Texture = BMP.BG_CB_NOT_READY_AND_OPEN;
                    break;
                case teBusCouplerState.BUS_COUPLER_NOT_READY_CLOSED:
                    gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.FillStyle.Texture = BMP.BG_CB_NOT_READY_AND_CLOSED;
                    break;
                case teBusCouplerState.BUS_COUPLER_READY_OPEN:
                    gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.FillStyle.Texture = BMP.BG_CB_READY_AND_OPEN;
                    break;
                case teBusCouplerState.BUS_COUPLER_READY_CLOSED:
                    gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.FillStyle.Texture = BMP.BG_CB_READY_AND_CLOSED;
                    break;
                case teBusCouplerState.BUS_COUPLER_ALARM:
                    gBbGrpNodesList[evtArgs.i32BusCouplerIndex].rnCbNode.FillStyle.Texture = BMP.BG_CB_ALARM;
                    break;
            }
        }

        //--------------------------------------------
        // Handler updating the feeder CB state image
        //--------------------------------------------
        void gDP_OnCbStateChanged(CbStateChangeEventArgs evtArgs)
        {
            // ensure visual state is correct
            gFdrGrpNodesList[evtArgs.i32CbIndex].lnCbLineNode.Visible = false;
            // i32CbIndex is a feeder slot (Tag minus one). The styling runs for every event, so
            // CB_UNKNOWN also hides the line and shows the previous bitmap. The transparent fill
            // colour keeps the area around the bitmap unpainted.
            gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.LineStyle.LineColor = Color.Transparent;
            gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.Color = Color.Transparent;
            gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.Type = FillStyleType.Texture;
            gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.TextureWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp;

            switch (evtArgs.eCbNewState)
            {
                case teCbState.CB_OPEN:
                    gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.Texture = BMP.FG_CB_OPEN;
                    break;
                case teCbState.CB_OPEN_UNHEALTHY:
                    gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.Texture = BMP.FG_CB_OPEN_UNHEALTHY;
                    break;
                case teCbState.CB_CLOSED:
                    gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.Texture = BMP.FG_CB_CLOSED;
                    break;
                case teCbState.CB_CLOSED_UNHEALTHY:
                    gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.Texture = BMP.FG_CB_CLOSED_UNHEALTHY;
                    break;
                case teCbState.CB_ALARM:
                    gFdrGrpNodesList[evtArgs.i32CbIndex].rnCbNode.FillStyle.Texture = BMP.FG_CB_ALARM;
                    break;
                case teCbState.CB_UNKNOWN:
                default:
                    break;
           }
            
        }

        //--------------------------------------------
        // Handler updating the feeder CT state image
        //--------------------------------------------
        void gDP_OnCtStateChanged(CtStateChangeEventArgs evtArgs)
        {
            // ensure visual state is correct
            switch (evtArgs.eCtNewState)
            {
                // Healthy and error switch the feeder CT to a bitmap. Unknown and timed-out keep
                // the current look. Any other value restores the drawn look: line visible, black
                // outline and colour fill.
                case teCtState.CT_HEALTHY:
                    gFdrGrpNodesList[evtArgs.i32CtIndex].lnCtLineNode.Visible = false;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.LineStyle.LineColor = Color.Transparent;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.FillStyle.Type = FillStyleType.Texture;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.FillStyle.Texture = BMP.FG_CT_HEALTHY;
                    break;
                case teCtState.CT_ERROR:
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.LineStyle.LineColor = Color.Transparent;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].lnCtLineNode.Visible = false;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.FillStyle.Type = FillStyleType.Texture;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.FillStyle.Texture = BMP.FG_CT_ERROR;
                    break;
                case teCtState.CT_UNKNOWN:
                case teCtState.CT_TIMED_OUT:
                    break;
                default:
                    gFdrGrpNodesList[evtArgs.i32CtIndex].lnCtLineNode.Visible = true;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.LineStyle.LineColor = Color.Black;
                    gFdrGrpNodesList[evtArgs.i32CtIndex].enCtNode.FillStyle.Type = FillStyleType.Color;
                    break;
            }
        }

        //--------------------------------------------
        // Handler updating the feeder isolator state image
        //--------------------------------------------
        void gDP_OnIsolatorStateChanged(IsolatorStateChangeEventArgs evtArgs)
        {
            // Same selection and null rule as the busbar isolator handler, but on feeder slots and
            // with the foreground bitmap set.
            Rectangle rnIsoNode = null;

            // ensure visual state is correct
            if (Diagram_Wrapper.teIsoType.Iso_Type_1 == evtArgs.eIsolator)
            {
                rnIsoNode = gFdrGrpNodesList[evtArgs.i32IsolatorIndex].rnIso1Node;
            }
            else
            {
                rnIsoNode = gFdrGrpNodesList[evtArgs.i32IsolatorIndex].rnIso2Node;
            }

            // ensure node is valid
            if (null == rnIsoNode)
            {
                return;
            }
                

            // set the isolator icon
            switch (evtArgs.eIsolatorNewState)
            {
                case teIsoState.ISO_OPEN:
                    ((FilledPath)rnIsoNode).FillStyle.Texture = BMP.FG_Q_OPEN;
                    break;
                case teIsoState.ISO_CLOSED:
                    ((FilledPath)rnIsoNode).FillStyle.Texture = BMP.FG_Q_CLOSED;
                    break;
                case teIsoState.ISO_ALARM:
                    ((FilledPath)rnIsoNode).FillStyle.Texture = BMP.FG_Q_ALARM;
                    break;
                case teIsoState.ISO_UNKNOWN:
                case teIsoState.ISO_TIMED_OUT:
                default:
                    break;
            }
        }

        //-----------------------------------------------------------------------
		// private function to format currents to string
		//-----------------------------------------------------------------------
		private string GetCurrentStrFormat(float sCurrentValue)
		{      	
			// F0 formatting rounds to a whole number with no group separator, using the current
			// culture; 12.7 becomes "13".
			return (String.Format("{0:f0}", sCurrentValue));
		}

		//-----------------------------------------------------------------------
		// private function to format voltages to string
		//-----------------------------------------------------------------------        
		private string GetVoltsStrFormat(float sVoltsValue)
		{
			// Same rounding with a " V" suffix; 230.4 becomes "230 V".
			return (String.Format("{0:f0} V", sVoltsValue));
		}

        //-----------------------------------------------------------------------
		// private function to upadte 'primary' CT value.
		// Introduced to make 'real time' updates of this value
		//-----------------------------------------------------------------------
        private void UpdateCtPrimaryValues(MDDB measurementData)
        {
            // Populate ASC Feekders
            tstAnalogVals stAnalogValue = new tstAnalogVals();
            // Feeder slot i reads analog record i, so record numbers match feeder slots. Only
            // slots with a diagram group are touched, because the CT row reference exists only for
            // them.
            for (int i = 0; i < gDsAscFdrList.Length; i++)
            {
                if (gDsAscFdrList[i])
                {
                    measurementData.ReadAnalogRecord(i, out stAnalogValue);
                    gFdrGrpNodesList[i].stCtInfoNode.lvItmCtPrimaryInfo.SubItems[1].Text = GetCurrentStrFormat(stAnalogValue.sCellValue);
                    // Update font size if needed (if value is too long)
                    CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtPrimaryInfo, stAnalogValue.sCellValue);
                }
            }

            // Populate ASC Tie Groups
            for (int i = 0; i < gDsMaxNoOfTieGrps; i++)
            {
                // Tie-group CTs read gAnalogDb directly at the CT's own number minus one, taken
                // from the CT name Tag. For example, a CT named with Tag 5 reads gAnalogDb[4].
                if (gDsAscTieGroupsList[i])
                {
                    int i32CtCreated = 0;
                    bool boCt1Present = gDsBbGrpNodesInfo[i].stCt1Info.boCtPresent;
                    bool boCt2Present = gDsBbGrpNodesInfo[i].stCt2Info.boCtPresent;
                    // Slot 0 holds CT1's database index and slot 1 holds CT2's. The loop below
                    // runs over the count of present CTs and matches stCtInfoNodes, which was
                    // sized to the same count.
                    int[] i32AscCt = new int[2];

                    if (boCt1Present)
                    {
                        i32CtCreated++;
                        i32AscCt[0] = gDsBbGrpNodesInfo[i].stCt1Info.i32AscCt;
                    }
                    if (boCt2Present)
                    {
                        i32CtCreated++;
                        i32AscCt[1] = gDsBbGrpNodesInfo[i].stCt2Info.i32AscCt;
                    }

                    if (i32CtCreated != 0)
                    {
                        for (int j = 0; j < i32CtCreated; j++)
                        {
                            float sCurrentValue = measurementData.gAnalogDb[i32AscCt[j]].sCellValue;
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtPrimaryInfo, sCurrentValue);
                            gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtPrimaryInfo.SubItems[1].Text = this.GetCurrentStrFormat(sCurrentValue);
                        }
                    }
                }
            }   
        }

        //-----------------------------------------------------------------------
		// private function to update feeder current values for 1-Box mode
		//-----------------------------------------------------------------------
		private void UpdateOneBoxModeCtValues(MDDB measurementData)
		{
			float sIaCurrentValue;
			float sIbCurrentValue;
			float sIcCurrentValue;
			float sInCurrentValue;
			int i32AscIndex;

            for (int i = 0; i < this.gDsMaxNoOfFdrs; i++)
            {
                if (gDsAscFdrList[i])
                {
                    // Each feeder owns four consecutive fields starting at 21 + 4i, holding Ia,
                    // Ib, Ic and In. Slot 0 reads 21 to 24 and slot 2 reads 29 to 32. The unboxing
                    // casts below need the field to hold a boxed float, or InvalidCastException is
                    // thrown.
                    i32AscIndex = (21 + (i * 4));
                    // Read CT Current Ia
                    object objCurrentValue;

                    measurementData.ReadAnalogField(i32AscIndex,
                                                 teDbFieldType.CellValue,
                                                 out objCurrentValue);
                    sIaCurrentValue = (float)objCurrentValue;
                    // Update font size if needed (if value is too long)
                    CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIaInfo, sIaCurrentValue);


                    // Read CT Current Ib
                    measurementData.ReadAnalogField(i32AscIndex + 1,
                                                 teDbFieldType.CellValue,
                                                 out objCurrentValue);
                    sIbCurrentValue = (float)objCurrentValue;
                    // Update font size if needed (if value is too long)
                    CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIbInfo, sIbCurrentValue);

                    // Read CT Current Ic
                    measurementData.ReadAnalogField(i32AscIndex + 2,
                                                 teDbFieldType.CellValue,
                                                 out objCurrentValue);
                    sIcCurrentValue = (float)objCurrentValue;
                    // Update font size if needed (if value is too long)
                    CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIcInfo, sIcCurrentValue);

                    // Read CT Current In
                    measurementData.ReadAnalogField(i32AscIndex + 3,
                                                 teDbFieldType.CellValue,
                                                 out objCurrentValue);
                    sInCurrentValue = (float)objCurrentValue;
                    // Update font size if needed (if value is too long)
                    CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtInInfo, sInCurrentValue);

                    // Texts are written only after all four reads succeed, so a failed read leaves
                    // the whole row group unchanged.
                    gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIaInfo.SubItems[1].Text = this.GetCurrentStrFormat(sIaCurrentValue);
                    gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIbInfo.SubItems[1].Text = this.GetCurrentStrFormat(sIbCurrentValue);
                    gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIcInfo.SubItems[1].Text = this.GetCurrentStrFormat(sIcCurrentValue);
                    gFdrGrpNodesList[i].stCtInfoNode.lvItmCtInInfo.SubItems[1].Text = this.GetCurrentStrFormat(sInCurrentValue);
                }
			}
		}

		//-----------------------------------------------------------------------
		// private function to upadte feeder current in for 3-Box mode
		//-----------------------------------------------------------------------
		private void UpdateThreeBoxModeCtValues(MDDB measurementData, teProtectedPhase eProtectedPhase)
		{
			float sCurrentValue;
			for (int i = 0; i < this.gDsMaxNoOfFdrs; i++)
			{
				if(gDsAscFdrList[i])
				{
                    // Read CT Current Ia
					object objCurrentValue;
                    // Three-box feeders have one value each, at field 49 + slot; slot 0 reads 49
                    // and slot 20 reads 69. The switch places it on the protected phase's row, and
                    // a value outside Phase_A to Phase_C writes nothing.
                    measurementData.ReadAnalogField(49 + i,
                                                    teDbFieldType.CellValue, 
                                                    out objCurrentValue);
					sCurrentValue = (float)objCurrentValue;
					switch(eProtectedPhase)
					{
						case    teProtectedPhase.Phase_A:
                            gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIaInfo.SubItems[1].Text = GetCurrentStrFormat(sCurrentValue);
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIaInfo, sCurrentValue);
							break;
						case    teProtectedPhase.Phase_B:
                            gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIbInfo.SubItems[1].Text = GetCurrentStrFormat(sCurrentValue);
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIbInfo, sCurrentValue);
							break;
						case    teProtectedPhase.Phase_C:
                            gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIcInfo.SubItems[1].Text = GetCurrentStrFormat(sCurrentValue);
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gFdrGrpNodesList[i].stCtInfoNode.lvItmCtIcInfo, sCurrentValue);
							break;
					}
				}
			}
		}

		//-----------------------------------------------------------------------
		// private function to update Bus group tie current values for 1-Box mode
		//-----------------------------------------------------------------------
		private void UpdateOneBoxModeTieGrpsCtValues(MDDB measurementData)
		{
			for(int i = 0; i < gDsMaxNoOfTieGrps; i++)
			{
				if (gDsAscTieGroupsList[i])
				{
					int i32CtCreated = 0;    
					bool boCt1Present = gDsBbGrpNodesInfo[i].stCt1Info.boCtPresent;
					bool boCt2Present = gDsBbGrpNodesInfo[i].stCt2Info.boCtPresent;
					int[] i32AscCt = new int[2];
					
					if (boCt1Present)
					{
						i32CtCreated++;     
						i32AscCt[0] = gDsBbGrpNodesInfo[i].stCt1Info.i32AscCt;
					}

					if (boCt2Present)
					{
						i32CtCreated++;    
						i32AscCt[1] = gDsBbGrpNodesInfo[i].stCt2Info.i32AscCt;
					}

					if (0 != i32CtCreated)
					{
						int i32AscIndex = 0;
						float	sIaCurrentValue = 0;
						float	sIbCurrentValue = 0;
						float	sIcCurrentValue = 0;
						float	sInCurrentValue = 0;
						for (int j = 0; j < i32CtCreated; j++)
						{
							// A tie-group CT reads the same four-field block as the feeder slot
							// equal to its CT index. A CT with index 2 reads fields 29 to 32, and
							// each post-increment below steps to the next phase.
							i32AscIndex = (21 + (i32AscCt[j]*4));
							sIaCurrentValue = measurementData.gAnalogDb[i32AscIndex++].sCellValue;
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIaInfo, sIaCurrentValue);

							sIbCurrentValue = measurementData.gAnalogDb[i32AscIndex++].sCellValue;
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIbInfo, sIbCurrentValue);

							sIcCurrentValue = measurementData.gAnalogDb[i32AscIndex++].sCellValue;
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIcInfo, sIcCurrentValue);

							sInCurrentValue = measurementData.gAnalogDb[i32AscIndex++].sCellValue;
                            // Update font size if needed (if value is too long)
                            CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtInInfo, sInCurrentValue);
		
							gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIaInfo.SubItems[1].Text = GetCurrentStrFormat(sIaCurrentValue);
							gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIbInfo.SubItems[1].Text = GetCurrentStrFormat(sIbCurrentValue);
							gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIcInfo.SubItems[1].Text = GetCurrentStrFormat(sIcCurrentValue);
							gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtInInfo.SubItems[1].Text = GetCurrentStrFormat(sInCurrentValue);
						}
					}
				}
			}
		}

		//------------------------------------------------------------------------
		// private function to update Bus group tie current values for 3 - Box mode
		//------------------------------------------------------------------------ 
		private void UpdateThreeBoxModeTieGrpsCtValues(MDDB measurementData, teProtectedPhase eProtectedPhase)
		{
			for(int i = 0; i < gDsMaxNoOfTieGrps; i++)
			{
				if(this.gDsAscTieGroupsList[i])
				{
					int i32CtCreated = 0;    
					bool boCt1Present = this.gDsBbGrpNodesInfo[i].stCt1Info.boCtPresent;
					bool boCt2Present = this.gDsBbGrpNodesInfo[i].stCt2Info.boCtPresent;
					int[] i32AscCt = new int[2];

					if(boCt1Present)
					{
						i32CtCreated++;     
						i32AscCt[0] = gDsBbGrpNodesInfo[i].stCt1Info.i32AscCt;
					}

					if(boCt2Present)
					{
						i32CtCreated++;    
						i32AscCt[1] = gDsBbGrpNodesInfo[i].stCt2Info.i32AscCt;
					}

					if(0 != i32CtCreated)
					{
						float	sCurrentValue = 0;
						for(int j = 0; j < i32CtCreated; j++)
						{
							// The three-box tie-group CT value sits at field 49 plus the CT index,
							// the same field a feeder with that slot number uses.
							sCurrentValue = measurementData.gAnalogDb[49 + i32AscCt[j]].sCellValue;
							switch(eProtectedPhase)
							{
								case teProtectedPhase.Phase_A:
									gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIaInfo.SubItems[1].Text = GetCurrentStrFormat(sCurrentValue);
                                    // Update font size if needed (if value is too long)
                                    CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIaInfo, sCurrentValue);
									break;
								case teProtectedPhase.Phase_B:
									gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIbInfo.SubItems[1].Text = GetCurrentStrFormat(sCurrentValue);
                                    // Update font size if needed (if value is too long)
                                    CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIbInfo, sCurrentValue);
									break;
								case teProtectedPhase.Phase_C:
									gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIcInfo.SubItems[1].Text = GetCurrentStrFormat(sCurrentValue);
                                    // Update font size if needed (if value is too long)
                                    CheckAndChangeFontSizeForLvItem(gBbGrpNodesList[i].stCtInfoNodes[j].lvItmCtIcInfo, sCurrentValue);
									break;
							}
						}
					}
				}
			}
		}

		//------------------------------------------------------------------------
		// private function to update zone phase currents.
		//------------------------------------------------------------------------
		private void UpdateZonePhaseCurrentsValues(MDDB measurementData, teProtectedPhase eProtectedPhase)
		{
            // Column indexes in the zone table: 0 is the row label, 1 the primary value, and 2 to
            // 5 zones 1 to 4.
            const int prim = 1;
            const int zone1 = 2;
            const int zone2 = 3;
            const int zone3 = 4;
            const int zone4 = 5;

            object objCurrentValue = null;
            float fCurrentValue = 0;
            
            int iDisplayIndex= 0;

			switch (eProtectedPhase)
			{
                case teProtectedPhase.Phase_A:
                    // Rows 0 to 2 are the A, B and C differential rows and rows 3 to 5 the
                    // matching bias rows. Phase_B therefore selects rows 1 and 4.
                    iDisplayIndex = 0;
                    break;
                case teProtectedPhase.Phase_B:
                    iDisplayIndex = 1;
                    break;
                case teProtectedPhase.Phase_C:
                    iDisplayIndex = 2;
                    break;
            }

            // Serialises with UpdateZonePhaseVoltagesValues and any other code that locks this
            // ListView. The finally block releases the lock even when a read or cast throws.
            System.Threading.Monitor.Enter(gZonePhaseValues);
            try
            {
                // All_Phases writes all six rows. Otherwise only the two rows of the selected
                // phase are written, and the other phases keep what another device wrote.
                for (int zone = 0; zone < 6; zone++)
                {
                    // Override all other phases and just update the correct display
                    if ((teProtectedPhase.All_Phases == eProtectedPhase) || 
                        (zone == iDisplayIndex) || 
                        (zone == (iDisplayIndex+3)))
                    {
                        // Each table row has its own field in five blocks of six: zone 1 at 70 +
                        // row, zone 2 at 76, zone 3 at 82, zone 4 at 88 and primary at 94. Row 4
                        // (IB bias) reads 74, 80, 86, 92 and 98.
                        measurementData.ReadAnalogField((70 + zone), teDbFieldType.CellValue, out objCurrentValue);
                        fCurrentValue = (float)objCurrentValue;
                        gZonePhaseValues.Items[zone].SubItems[zone1].Text = GetCurrentStrFormat(fCurrentValue);

                        measurementData.ReadAnalogField((76 + zone), teDbFieldType.CellValue, out objCurrentValue);
                        fCurrentValue = (float)objCurrentValue;
                        gZonePhaseValues.Items[zone].SubItems[zone2].Text = GetCurrentStrFormat(fCurrentValue);

                        // Two-zone IEDs build the table with columns 0 to 3 only, so columns 4 and
                        // 5 exist only when four zones are supported.
                        if (IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
                        {
                            measurementData.ReadAnalogField((82 + zone), teDbFieldType.CellValue, out objCurrentValue);
                            fCurrentValue = (float)objCurrentValue;
                            gZonePhaseValues.Items[zone].SubItems[zone3].Text = GetCurrentStrFormat(fCurrentValue);

                            measurementData.ReadAnalogField((88 + zone), teDbFieldType.CellValue, out objCurrentValue);
                            fCurrentValue = (float)objCurrentValue;
                            gZonePhaseValues.Items[zone].SubItems[zone4].Text = GetCurrentStrFormat(fCurrentValue);
                        }

                        measurementData.ReadAnalogField((94 + zone), teDbFieldType.CellValue, out objCurrentValue);
                        fCurrentValue = (float)objCurrentValue;
                        gZonePhaseValues.Items[zone].SubItems[prim].Text = GetCurrentStrFormat(fCurrentValue);
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(gZonePhaseValues);
            }
		}

		//------------------------------------------------------------------------
		// private function to update zone phase voltages.
		//------------------------------------------------------------------------
		private void UpdateZonePhaseVoltagesValues(tePhase ePhase, teZoneType eZoneType)
		{
            // Voltages come from the database of the given phase's device, not the device that
            // wrote the currents.
            MDDB measurementData = MDDB.GetInstance(ePhase);
            int zone1 = 2;
            int zone2 = 3;
            int zone3 = 4;
            int zone4 = 5;

            object objCurrentValue = null;
            float fCurrentValue = 0;  

            System.Threading.Monitor.Enter(gZonePhaseValues);
            try
            {
                // Without VT support InitZonePhaseValuesList adds no voltage rows, so nothing is
                // written.
                if (IEDFeaturesInfo.IsVTsSupported(gDsActiveIED))
                {
                    // A voltage write happens only if that phase's device is connected and reports
                    // bVoltageCheck. Any other case returns early, and the finally block still
                    // releases the lock.
                    bool bEnableVoltageCheckAccodingToPhase = false;
                    switch (ePhase)
                    {
                        case tePhase.Phase_A:
                            if (Communication.gP746PhaseAConnectionStatus)
                            {
                                bEnableVoltageCheckAccodingToPhase =
                                                   Communication.gDevicePhaseAData.bVoltageCheck;
                            }
                            break;
                        case tePhase.Phase_B:
                            if (Communication.gP746PhaseBConnectionStatus)
                            {
                                bEnableVoltageCheckAccodingToPhase =
                                                   Communication.gDevicePhaseBData.bVoltageCheck;
                            }
                            break;
                        case tePhase.Phase_C:
                            if (Communication.gP746PhaseCConnectionStatus)
                            {
                                bEnableVoltageCheckAccodingToPhase =
                                                   Communication.gDevicePhaseCData.bVoltageCheck;
                            }
                            break;
                    }
                    if (bEnableVoltageCheckAccodingToPhase == false)
                    {
                        return;
                    }

                    int i32Zone = 0;
                    // Maps the zone type to columns 2 to 5. An unlisted zone type leaves 0, the
                    // label column.
                    switch (eZoneType)
                    {
                        case teZoneType.Zone_1:
                            i32Zone = zone1;
                            break;
                        case teZoneType.Zone_2:
                            i32Zone = zone2;
                            break;
                        case teZoneType.Zone_3:
                            i32Zone = zone3;
                            break;
                        case teZoneType.Zone_4:
                            i32Zone = zone4;
                            break;
                    }

                    int i32offset;
                    // The voltage rows follow the six current rows and a blank header row.
                    // P746_1M_IED also has a busbar header row, so VA sits at row 8 instead of 7.
                    if (gDsActiveIED == teIED.P746_1M_IED)
                    {
                        i32offset = 8;
                    }
                    else
                    {
                        i32offset = 7;
                    }

                    // Fields 100 to 103 fill the VA, VB, VC and VN rows. For a 1M IED in Zone_2,
                    // rows 8 to 11 of column 3 are written.
                    for (int i = 0; i < 4; i++)
                    {
                        measurementData.ReadAnalogField(100 + i, teDbFieldType.CellValue, out objCurrentValue);
                        fCurrentValue = (float)objCurrentValue;
                        gZonePhaseValues.Items[i + i32offset].SubItems[i32Zone].Text = GetVoltsStrFormat(fCurrentValue);
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(gZonePhaseValues);
            }
		}

		//------------------------------------------------------------------------
		// private function to update zone status.
		//------------------------------------------------------------------------
		public void UpdateZoneStatus(MDDB measurementData, ref tstZoneStatus zoneStatus, ref double tripLatchTime)
		{
            // 87 BB Protection Status for 2LoS
            zoneStatus.bo87BBProtStatus = measurementData.gDdbSigDb[292].boCellValue ||
                                          measurementData.gDdbSigDb[293].boCellValue ||
                                          measurementData.gDdbSigDb[296].boCellValue;

            // The status fields are plain ORs of DDB booleans, and four-zone IEDs OR in the extra
            // zone signals. zoneStatus is passed by ref, so the caller's record is updated
            // directly.
            if(IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
            {
                // 87 BB Protection Status for 4LoS
                zoneStatus.bo87BBProtStatus |= measurementData.gDdbSigDb[294].boCellValue ||
                                               measurementData.gDdbSigDb[295].boCellValue;
            }

            // 50 BF Protection Status for 2LoS
            zoneStatus.bo50BFProtStatus = measurementData.gDdbSigDb[297].boCellValue ||
                                          measurementData.gDdbSigDb[298].boCellValue;

            // 50 BF Protection Status for 4LoS
            if (IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
            {
                zoneStatus.bo50BFProtStatus |= measurementData.gDdbSigDb[299].boCellValue ||
                                               measurementData.gDdbSigDb[300].boCellValue;
            }

            //  87 Blocked Status
            zoneStatus.boCZBlockedStatus = measurementData.gDdbSigDb[296].boCellValue;

            // 87 Alarm Status
            zoneStatus.boCZAlmStatus = measurementData.gDdbSigDb[313].boCellValue;
            
            // Zone 1 Blocked Status
            zoneStatus.boZ1BlockedStatus = measurementData.gDdbSigDb[292].boCellValue ||
                                           measurementData.gDdbSigDb[297].boCellValue;
            // Zone 2 Blocked Status
            zoneStatus.boZ2BlockedStatus = measurementData.gDdbSigDb[293].boCellValue ||
                                           measurementData.gDdbSigDb[298].boCellValue;
            // Zone 3 and 4 Blocked Status
            if (IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
            {
                zoneStatus.boZ3BlockedStatus = measurementData.gDdbSigDb[294].boCellValue ||
                                               measurementData.gDdbSigDb[299].boCellValue;

                zoneStatus.boZ4BlockedStatus = measurementData.gDdbSigDb[295].boCellValue ||
                                               measurementData.gDdbSigDb[300].boCellValue;
            }
            
            // Milliseconds since midnight. A negative difference means midnight passed. For
            // example, latch 86,399,000 and now 500 gives -86,398,500 + 86,400,000 = 1,500 ms.
            double i64CurrentTime = DateTime.Now.TimeOfDay.TotalMilliseconds;
            double dElapsedTime = i64CurrentTime - tripLatchTime;
            if (dElapsedTime < 0)
            {
                dElapsedTime += TimeSpan.FromDays(1).TotalMilliseconds;
            }
			// Protection, blocked and alarm flags above refresh on every call. Trip flags are
			// recomputed only after gTripLatchPeriod ms have passed since the last trip change, so
			// a new trip state stays on screen at least that long.
			if (dElapsedTime > Communication.gTripLatchPeriod)
			{
				// Save current status
				bool boPrev87BBTripStatus = zoneStatus.bo87BBTripStatus;
				bool boPrev50BFTripStatus = zoneStatus.bo50BFTripStatus;

				// Snapshots taken before recomputing, used to detect any trip change. On two-zone
				// IEDs Z3 and Z4 are not reassigned, so they compare equal.
				bool boPrevZ1TripStatus = zoneStatus.boZ1TripStatus;
				bool boPrevZ2TripStatus = zoneStatus.boZ2TripStatus;
				bool boPrevZ3TripStatus = zoneStatus.boZ3TripStatus;
				bool boPrevZ4TripStatus = zoneStatus.boZ4TripStatus;

                //--------------------------------------
                // 87 BB Trip Status for 2LoS
				zoneStatus.bo87BBTripStatus = measurementData.gDdbSigDb[305].boCellValue ||
                                              measurementData.gDdbSigDb[306].boCellValue;

                // 87 BB Trip Status for 4LoS
                if (IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
                {
                    zoneStatus.bo87BBTripStatus |= measurementData.gDdbSigDb[307].boCellValue ||
                                                   measurementData.gDdbSigDb[308].boCellValue;
                }
                //--------------------------------------
                // 50 BF Trip Status for 2LoS
				zoneStatus.bo50BFTripStatus = measurementData.gDdbSigDb[301].boCellValue ||                                               
                                              measurementData.gDdbSigDb[302].boCellValue;
                // 50 BF Trip Status for 4LoS
                if (IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
                {
                    zoneStatus.bo50BFTripStatus |= measurementData.gDdbSigDb[303].boCellValue ||
                                                   measurementData.gDdbSigDb[304].boCellValue;
                }
                //------------------------------------------
                // Zone 1 Trip Status
                zoneStatus.boZ1TripStatus = measurementData.gDdbSigDb[305].boCellValue ||
                                            measurementData.gDdbSigDb[301].boCellValue;
                // Zone 2 Trip Status
                zoneStatus.boZ2TripStatus = measurementData.gDdbSigDb[306].boCellValue ||
                                            measurementData.gDdbSigDb[302].boCellValue;
                // Zone 3 and 4 Trip Status
                if (IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
                {
                    zoneStatus.boZ3TripStatus = measurementData.gDdbSigDb[307].boCellValue ||
                                                measurementData.gDdbSigDb[303].boCellValue;

                    zoneStatus.boZ4TripStatus = measurementData.gDdbSigDb[308].boCellValue ||
                                                measurementData.gDdbSigDb[304].boCellValue;
                }

				// Compare current to previous status
                if ((boPrev87BBTripStatus != zoneStatus.bo87BBTripStatus) || 
                    (boPrev50BFTripStatus != zoneStatus.bo50BFTripStatus) ||
					(boPrevZ1TripStatus != zoneStatus.boZ1TripStatus) ||
					(boPrevZ2TripStatus != zoneStatus.boZ2TripStatus) ||
                    (boPrevZ3TripStatus != zoneStatus.boZ3TripStatus) ||
                    (boPrevZ4TripStatus != zoneStatus.boZ4TripStatus))
				{
					// Restarts the latch only on a change, so the trip state just read is held for
					// the next period.
					tripLatchTime = i64CurrentTime;
				}
			}
		}

		//-----------------------------------------------------------------------
		// Private function to get the number of active alarms
		//-----------------------------------------------------------------------
		private int GetNumberOfAlarms(int i32NewAlarmIndex, bool[] alarmDispList)
		{
            // Counts active flags before the given index. That count is the ComboBox position that
            // keeps alarm texts in signal-index order: with flags true, false, true, a new alarm
            // at index 3 goes in at position 2.
            int NoOfActiveAlarms = 0;
			for(int i=0;i<i32NewAlarmIndex;i++)
			{
                if(alarmDispList[i] == true)
				{
					NoOfActiveAlarms++;
				}
			}
			return NoOfActiveAlarms;
		}

		//-----------------------------------------------------------------------
		// Private function to read DDb signals for alarm (from MDDB)
		//-----------------------------------------------------------------------
		private void ProcessAlarmDdbSignals(MDDB measurementData)
		{
            // Reads 42 consecutive DDB signals, 309 to 350, one per gAlarmDdbSignals entry. Each
            // field must hold a boxed bool for the cast to succeed.
            int i32AlarmDdbSignalsStartIndex = 309;
			object objCurrentValue = null;
			int i, i32AlarmDdbSignalsSize = gAlarmDdbSignals.Length;
			for(i = 0 ; i < i32AlarmDdbSignalsSize ; i++)
			{
				measurementData.ReadDdbField((i + i32AlarmDdbSignalsStartIndex), 
											 teDdbSigField.CellValue, 
											 out objCurrentValue);
				gAlarmDdbSignals[i] = (bool)objCurrentValue;
			}
		}


		//-----------------------------------------------------------------------
		// Public function to update alarm signals
		//-----------------------------------------------------------------------
		public void UpdateAlarmSignals(MDDB measurementData, ComboBox cboAlarmSignals, System.Windows.Forms.Label picAlarmStatus, bool[] alarmDispSignals)
		{
			// The fresh DDB snapshot is compared with the caller's display flags, and only changed
			// entries touch the ComboBox. The caller's array is updated in place, so it stays the
			// record of what is listed.
			ProcessAlarmDdbSignals(measurementData);

			int i32AlarmDdbSignalsSize = gAlarmDdbSignals.Length;
			for(int i = 0 ; i < i32AlarmDdbSignalsSize ; i++)
			{
				if((gAlarmDdbSignals[i]) != (alarmDispSignals[i]))
				{
					alarmDispSignals[i] = gAlarmDdbSignals[i];
					// A newly active signal is inserted at its ordered position. The position is
					// valid as long as the ComboBox holds exactly the active alarms.
					if(alarmDispSignals[i])
					{
						int i32NoOfActiveAlarms = GetNumberOfAlarms(i, alarmDispSignals);
                        if (0 != i32NoOfActiveAlarms)
						{
							cboAlarmSignals.Items.Insert(i32NoOfActiveAlarms,
													 (string)ALARM_TXT.ALARM_SIG[i]);
						} 
						else
						{
							cboAlarmSignals.Items.Insert(i32NoOfActiveAlarms,
													 (string)ALARM_TXT.ALARM_SIG[i]);
						}
					}
					else
					{
						// Before removal the drop-down is closed and the selection cleared if it
						// shows the cleared alarm. Items.Remove deletes the first item equal to
						// that text.
						cboAlarmSignals.DroppedDown = false;
						if ((string)cboAlarmSignals.SelectedItem == (string)ALARM_TXT.ALARM_SIG[i])
						{
							cboAlarmSignals.SelectedIndex = -1;
						}
						cboAlarmSignals.Items.Remove((string)ALARM_TXT.ALARM_SIG[i]);
					}
				}
			}
			// An empty list shows the inactive status image. Otherwise the first alarm is selected
			// when none is and the active image is shown.
			if (0 == cboAlarmSignals.Items.Count)
			{
                cboAlarmSignals.DroppedDown = false;
				cboAlarmSignals.SelectedIndex = (-1);
				picAlarmStatus.Image = BMP.STATUS_NOT_ACTIVE;

                Trace.WriteLine("no items - cboAlarmSignals.SelectedIndex: " + cboAlarmSignals.SelectedIndex);
            }
			else
			{
                Trace.WriteLine("else -> if (0 == i32NoOfActiveAlarmSignals)...");
                // Drop-down height in pixels whenever alarms are listed.
                cboAlarmSignals.DropDownHeight = 106;
				Trace.WriteLine("cboAlarmSignals.Items.Count: " + cboAlarmSignals.Items.Count);
				Trace.WriteLine("cboAlarmSignals.SelectedIndex: " + cboAlarmSignals.SelectedIndex);
                if (cboAlarmSignals.SelectedIndex == -1)
				{
					cboAlarmSignals.SelectedIndex = 0;
				}
                picAlarmStatus.Image = BMP.STATUS_ACTIVE;
                Trace.WriteLine("else -> if (0 == i32NoOfActiveAlarmSignals) - done");
			}

            Trace.WriteLine("pre refresh - cboAlarmSignals.SelectedIndex: " + cboAlarmSignals.SelectedIndex);            
            try 
            {
                // Any exception from Refresh is caught and its message written to Trace, so it
                // does not escape the update.
                cboAlarmSignals.Refresh();
            }
            catch(Exception e)
            {
                Trace.WriteLine("Refresh problem catched.");
                Trace.WriteLine(e.Message);
            }
        }

        //-----------------------------------------------------------------------
		// Public function for refreshing list of alarms with transalted text
		//-----------------------------------------------------------------------
        public void ResetAlarmTextForCurrentLocalization(MDDB measurementData, ComboBox cboAlarmSignals, System.Windows.Forms.Label picAlarmStatus, bool[] alarmDispSignals)
        {
            // After the clear, UpdateAlarmSignals inserts only signals whose DDB value differs
            // from the entry in alarmDispSignals, using the current ALARM_SIG texts.
            cboAlarmSignals.Items.Clear();
            UpdateAlarmSignals(measurementData, cboAlarmSignals, picAlarmStatus, alarmDispSignals);
        }

        #region Feeder group ct info list control methods
		//-----------------------------------------------------------------------
		// Public Fn to initialize the dynamic synoptic mode
		//-----------------------------------------------------------------------
		public bool InitDynamicSynopticMode(Diagram scheme, teP746Mode eP746Mode, teIED eIED, ListView lvZoneInfo)
		{
            // To make sure that method is called
            gDsNoOfTieGrpsPresent = 0;
			// Build the list
            InitIsoSwapStatesAndBusbarsConnectionInfo();
            // Relies on gDsActiveP746Mode, gDsActiveIED and the max counts already set by
            // CheckForEnoughSpaceAndInfoListControls. The arrays are reallocated and
            // BuildNodesList refills them before CT controls are created, so the stored row
            // references point at the newly built ListViews.
            InitBbGrpNodesList();
            InitFdrGrpNodesList();
            BuildNodesList(scheme.Model.Nodes);
			InitFdrGrpCtInfoListControls(scheme);
            InitBbGrpCtInfoListControls(scheme);
            InitZonePhaseValuesList(lvZoneInfo);

            // Clears any selection left from editing before live mode starts.
            scheme.View.SelectionList.Clear();

            // The flag arrays are derived from the node lists, so they must follow BuildNodesList.
            // The same array references go to the query handler and the parser below.
            InitAscFdrList();
            InitAscTieGroupList();

            // Initialize the data query handler
            this.gDQH.InitDataQueryHandler(gDsAscFdrList, gDsAscTieGroupsList, this.gDsActiveP746Mode, gDsBbGrpNodesInfo, gDsActiveIED);
            // The polling thread starts only after the handler has its slot arrays.
            // StopDynamicSynopticMode stops it.
            this.gDQH.StartPollingThread();

			// Initialize data parser
            gDP.InitProcessData(gDsAscFdrList, gDsIsoSwapped, gDsIso1ConnectedBusbar, gDsIso2ConnectedBusbar, gDsActiveP746Mode, gDsBbGrpNodesInfo, gDsActiveIED);
            // Handlers are subscribed after InitProcessData, once the node arrays they index
            // exist.
            RegisterStateChangeEventHandlers();

            // Resets the DDB snapshot and all three per-phase display lists, so the first
            // UpdateAlarmSignals adds every active alarm.
            InitAlarmDdbSignals();

			return true;
		}

		//-----------------------------------------------------------------------
		// Public Fn to check the space for and create the CT info controls
		//-----------------------------------------------------------------------
		public bool CheckForEnoughSpaceAndInfoListControls(Diagram scheme, teP746Mode eP746Mode, teIED eIED)
		{
            // These two fields drive every later sizing and layout decision, including those made
            // by InitDynamicSynopticMode.
            gDsActiveP746Mode = eP746Mode;
            gDsActiveIED = eIED;

            // Init max number of feeders
            if(eIED == teIED.P746_2M_IED)
            {
                if (gDsActiveP746Mode == teP746Mode.One_Box_Mode)
                {
                    // Feeder slot count for P746_2M_IED: 7 in one-box mode, 21 otherwise. Any
                    // other IED gets 6 or 18.
                    gDsMaxNoOfFdrs = 7;
                }
                else
                {
                    gDsMaxNoOfFdrs = 21;
                }
            }
            else
            {
                if (gDsActiveP746Mode == teP746Mode.One_Box_Mode)
                {
                    gDsMaxNoOfFdrs = 6;
                }
                else
                {
                    gDsMaxNoOfFdrs = 18;
                }
            }

            if(eIED == teIED.P746_1K_IED)
            {
                // P746_1K_IED allows one tie group; every other IED allows 6.
                gDsMaxNoOfTieGrps = 1;
            }
            else
            {
                gDsMaxNoOfTieGrps = 6;
            }
            
            // To make sure that method is called
            gDsNoOfTieGrpsPresent = 0;
			// Build the list
            InitIsoSwapStatesAndBusbarsConnectionInfo();
            // Node lists must be built before the space check, because it reads group bounds from
            // them.
            InitBbGrpNodesList();
            InitFdrGrpNodesList();
            BuildNodesList(scheme.Model.Nodes);
		
            // Returns false at the first failed step: too little margin, or a CT list that cannot
            // be placed free of other nodes.
            if(!CheckForEnoughSpace(scheme))
			{
				return false;
			}
			if(!InitFdrGrpCtInfoListControls(scheme))
			{
				return false;
			}
            if(!InitBbGrpCtInfoListControls(scheme))
            {
                return false;
            }
			return true;
		}

		//-----------------------------------------------------------------------
		// Public Fn to stop the dynamic synoptic mode
		//-----------------------------------------------------------------------
		public void StopDynamicSynopticMode()
		{
            // Only the polling thread is stopped; diagram nodes and event subscriptions stay as
            // they are.
            gDQH.StopPollingThread();
		}

        //-----------------------------------------------------------------------
		// Private function to create CtInfoList control
		//-----------------------------------------------------------------------
		private ListView CreateCtInfoList(int i32AscCt, ref tstCtNode stCtNode)
		{
			// The caller's tstCtNode is passed by ref, so the row references set here land
			// directly in the caller's array element for later updates.
			ListView lvCtInfo = new ListView();
			// This two lines makes it undraggable
			ColumnHeader columnHeader1 = new ColumnHeader();
			ColumnHeader columnHeader2 = new ColumnHeader();
			// A blank name column and a value column headed with the CT number, for example "CT3".
			columnHeader1.Width = CT_INFO_NAME_FLD_WIDTH;
			columnHeader1.Text = "";
			columnHeader1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			columnHeader2.Width = CT_INFO_VALUE_FIELD_WIDTH;
			columnHeader2.Text = "CT" + i32AscCt;
			columnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			lvCtInfo.Columns.AddRange(new ColumnHeader[] {
							columnHeader1, columnHeader2});

			lvCtInfo.GridLines = true;
			lvCtInfo.View = System.Windows.Forms.View.Details;
			lvCtInfo.Size = new System.Drawing.Size(CT_INFO_WIDTH, CT_INFO_HEIGHT);
            lvCtInfo.BackColor = Color.FromArgb(0xEE,0xEE,0xEE);
			lvCtInfo.BorderStyle = System.Windows.Forms.BorderStyle.None;
			lvCtInfo.FullRowSelect = true;
			lvCtInfo.Scrollable = false;
            // Each list gets its own 8-point font. Update code later swaps item fonts between the
            // two shared static fonts.
            lvCtInfo.Font = new System.Drawing.Font("Arial", 8, FontStyle.Bold, GraphicsUnit.Point, 0);
			
			// "..." stays in the value cell until the first update writes a number.
			string[] astrCtIAInfoString = {"IA", "..."};
			string[] astrCtIBInfoString = {"IB", "..."};
			string[] astrCtICInfoString = {"IC", "..."};
			string[] astrCtINInfoString = {"IN", "..."};
			string[] astrCtPrimInfoString = {"CT", "..."};
			
			ListViewItem lvItmCtIAInfo = new ListViewItem(astrCtIAInfoString);
			ListViewItem lvItmCtIBInfo = new ListViewItem(astrCtIBInfoString);
			ListViewItem lvItmCtICInfo = new ListViewItem(astrCtICInfoString);
			ListViewItem lvItmCtINInfo = new ListViewItem(astrCtINInfoString);
			ListViewItem lvItmCtPrim = new ListViewItem(astrCtPrimInfoString);

            lvItmCtIAInfo.ForeColor = COLORS.PHASE_A;
            lvItmCtIBInfo.ForeColor = COLORS.PHASE_B;
            lvItmCtICInfo.ForeColor = COLORS.PHASE_C;
            lvItmCtINInfo.ForeColor = COLORS.PHASE_N;
            lvItmCtPrim.ForeColor = COLORS.CT_PRIMARY;
            
			// Three-box Ethernet mode adds one row per phase protected by any connected device.
			// Rows always appear in A, B, C order: devices protecting C and A give rows IA, IC and
			// then CT. No IN row exists here.
			if((teP746Mode.Three_Box_Mode == gDsActiveP746Mode) &&
			   (CommunicationType.ETHERNET == ActiveCommunicationSettings.gActiveCommType))
			{
                if ((Communication.gP746PhaseAConnectionStatus &&
                     (teProtectedPhase.Phase_A == Communication.gDevicePhaseAData.eProtectedPhase)) ||
                    (Communication.gP746PhaseBConnectionStatus &&
                     (teProtectedPhase.Phase_A == Communication.gDevicePhaseBData.eProtectedPhase)) ||
                    (Communication.gP746PhaseCConnectionStatus &&
                     (teProtectedPhase.Phase_A == Communication.gDevicePhaseCData.eProtectedPhase)))
				{
					lvCtInfo.Items.Add(lvItmCtIAInfo);
					stCtNode.lvItmCtIaInfo = lvCtInfo.Items[lvCtInfo.Items.Count - 1];
				}
                if ((Communication.gP746PhaseAConnectionStatus &&
                    (teProtectedPhase.Phase_B == Communication.gDevicePhaseAData.eProtectedPhase)) ||
                    (Communication.gP746PhaseBConnectionStatus &&
                     (teProtectedPhase.Phase_B == Communication.gDevicePhaseBData.eProtectedPhase)) ||
                    (Communication.gP746PhaseCConnectionStatus &&
                     (teProtectedPhase.Phase_B == Communication.gDevicePhaseCData.eProtectedPhase)))
				{
					lvCtInfo.Items.Add(lvItmCtIBInfo);
					stCtNode.lvItmCtIbInfo = lvCtInfo.Items[lvCtInfo.Items.Count - 1];
				}
                if ((Communication.gP746PhaseAConnectionStatus &&
                     (teProtectedPhase.Phase_C == Communication.gDevicePhaseAData.eProtectedPhase)) ||
                    (Communication.gP746PhaseBConnectionStatus &&
                     (teProtectedPhase.Phase_C == Communication.gDevicePhaseBData.eProtectedPhase)) ||
                    (Communication.gP746PhaseCConnectionStatus &&
                     (teProtectedPhase.Phase_C == Communication.gDevicePhaseCData.eProtectedPhase)))
				{
					lvCtInfo.Items.Add(lvItmCtICInfo);
					stCtNode.lvItmCtIcInfo = lvCtInfo.Items[lvCtInfo.Items.Count - 1];
				}
			}
			else
			{
                // Otherwise only the Phase A device's protected phase counts. All_Phases gives the
                // four IA, IB, IC and IN rows that the one-box updates need.
                switch (Communication.gDevicePhaseAData.eProtectedPhase)
				{
					case teProtectedPhase.Phase_A:
						lvCtInfo.Items.Add(lvItmCtIAInfo);
						stCtNode.lvItmCtIaInfo = lvCtInfo.Items[0];
						break;
					case teProtectedPhase.Phase_B:
						lvCtInfo.Items.Add(lvItmCtIBInfo);
						stCtNode.lvItmCtIbInfo = lvCtInfo.Items[0];
						break;
					case teProtectedPhase.Phase_C:
						lvCtInfo.Items.Add(lvItmCtICInfo);
						stCtNode.lvItmCtIcInfo = lvCtInfo.Items[0];
						break;
					case teProtectedPhase.All_Phases:
						lvCtInfo.Items.Add(lvItmCtIAInfo);
						lvCtInfo.Items.Add(lvItmCtIBInfo);
						lvCtInfo.Items.Add(lvItmCtICInfo);
						lvCtInfo.Items.Add(lvItmCtINInfo);
						stCtNode.lvItmCtIaInfo = lvCtInfo.Items[0];
						stCtNode.lvItmCtIbInfo = lvCtInfo.Items[1];
						stCtNode.lvItmCtIcInfo = lvCtInfo.Items[2];
						stCtNode.lvItmCtInInfo = lvCtInfo.Items[3];
						break;
				}
			}
			// The primary CT row is always last, whatever phase rows precede it.
			lvCtInfo.Items.Add(lvItmCtPrim);
			stCtNode.lvItmCtPrimaryInfo = lvCtInfo.Items[lvCtInfo.Items.Count - 1];
			return lvCtInfo;
		}
		
		//-----------------------------------------------------------------------
		// Private function to set pin point for feeder grp ct info list control
		//-----------------------------------------------------------------------
		private bool SetFeederGrpCtInfoPinPoint(Diagram scheme, Group gnFdrGrp,  ControlNode cnCtInfo)
		{
			// Type indexes 0 to 7 put the list below the group, others above. Above, the list's
			// bottom edge meets the group's top with no gap; below, a 20-unit gap is left.
			int i32FdrGrpType = Diagram_Wrapper.DW.GetFdrGrpTypeIndex(gnFdrGrp);
            PointF PinPoint;
            if (i32FdrGrpType >= 0 && i32FdrGrpType <= 7)      // Positions 1 - 8
			{
                PinPoint = new PointF(gnFdrGrp.BoundingRectangle.Left + gnFdrGrp.Size.Width / 2,
                                        gnFdrGrp.BoundingRectangle.Bottom + CT_INFO_HEIGHT / 2 + CT_INFO_OFFSET);
			}
            else                                                // Positions 9 - 16
            {
                PinPoint = new PointF(gnFdrGrp.BoundingRectangle.Left + gnFdrGrp.Size.Width / 2,
                                        gnFdrGrp.BoundingRectangle.Top - CT_INFO_HEIGHT / 2);
            }
            cnCtInfo.PinPoint = PinPoint;

            // Any model node counts as an obstacle, including CT lists already appended for
            // earlier feeders, so later feeders may be pushed to the other side.
            bool boOverlap = false;
            for (int i = 0; i < scheme.Model.Nodes.Count; i++)
            {
                if (scheme.Model.Nodes[i].BoundingRectangle.IntersectsWith(cnCtInfo.BoundingRectangle))
                {
                    boOverlap = true;
                    break;
                }
            }

            // Tries the opposite side. It fails if the list would start at or above the document
            // top, or reach or pass the document height.
            if (boOverlap)
            {
                // Move the control to the other side of the feeder group
                if (i32FdrGrpType >= 0 && i32FdrGrpType <= 7)
                {
                    PinPoint = new PointF(gnFdrGrp.BoundingRectangle.Left + gnFdrGrp.Size.Width / 2,
                                           gnFdrGrp.BoundingRectangle.Top - CT_INFO_HEIGHT / 2 - CT_INFO_OFFSET);
                    cnCtInfo.PinPoint = PinPoint;
                    if (cnCtInfo.BoundingRectangle.Top <= 0)
                    {
                        return false;
                    }
                }
                else
                {
                    PinPoint = new PointF(gnFdrGrp.BoundingRectangle.Left + gnFdrGrp.Size.Width / 2,
                                           gnFdrGrp.BoundingRectangle.Bottom + CT_INFO_HEIGHT / 2 + CT_INFO_OFFSET);
                    cnCtInfo.PinPoint = PinPoint;
                    if (cnCtInfo.BoundingRectangle.Bottom >= scheme.Model.DocumentSize.Height)
                    {
                        return false;
                    }
                }

                // Fit if there exists a particle completelly covering upper or lower space
                for (int i = 0; i < scheme.Model.Nodes.Count; i++)
                {
                    // On the second side only a BusbarLeftNodeType node may overlap, and only if
                    // its bottom edge lies outside the list's band widened by 2 on each side.
                    // Nodes whose type value is 0 are ignored, and any other overlap fails
                    // placement.
                    if (!scheme.Model.Nodes[i].BoundingRectangle.IntersectsWith(cnCtInfo.BoundingRectangle))
                        continue;
                    Diagram_Wrapper.teNodeType eNodeTypeToCheck = Diagram_Wrapper.DW.GetNodeType(scheme.Model.Nodes[i]);
                    if (0 == eNodeTypeToCheck)
                        continue;
                    switch (eNodeTypeToCheck)
                    {
                        case Diagram_Wrapper.teNodeType.BusbarLeftNodeType:
                            // Check if such node is covering complete upper space
                            if ((scheme.Model.Nodes[i].BoundingRectangle.Bottom >
                                  (cnCtInfo.BoundingRectangle.Bottom + CT_INFO_SLIGHT_OFFSET)) ||
                                (scheme.Model.Nodes[i].BoundingRectangle.Bottom <
                                  (cnCtInfo.BoundingRectangle.Top - CT_INFO_SLIGHT_OFFSET)))
                                continue;
                            return false;

                        case Diagram_Wrapper.teNodeType.FdrGrpNodeType:
                        default:
                            return false;
                    }
                }
            }
			
			return true;
		}
        
        //-----------------------------------------------------------------------
		// Private function to initialize feeder grp ct info list control
		//-----------------------------------------------------------------------
		private bool InitFdrGrpCtInfoListControls(Diagram scheme)
		{
            // Creates one list per filled feeder slot, titled with the feeder number (slot + 1).
            // Placement failure returns at once without appending that list.
            for (int i = 0; i < this.gDsMaxNoOfFdrs; i++)
			{        
                if((this.gFdrGrpNodesList[i].boIsFdrAscWithP746))
				{
                    // Create a CT Info control
                    ListView lvFdrGrpCtInfo = CreateCtInfoList(i + 1, 
                                                               ref gFdrGrpNodesList[i].stCtInfoNode);

                    // The control starts at the origin with the ListView's size; the pin point
                    // then moves it.
                    ControlNode cnCtInfo = new ControlNode(lvFdrGrpCtInfo, 
                                                            new RectangleF(new PointF(0, 0), lvFdrGrpCtInfo.Size));
                    
                    cnCtInfo.Name = "CTInfo" + (i + 1);
                   
                    // Set its pin point next to the feeder group
					if(!SetFeederGrpCtInfoPinPoint(scheme, gFdrGrpNodesList[i].gnFdrGrpNode, cnCtInfo))
						return false;
                    // Locks the list against selection, resizing, moving, rotating and deletion,
                    // so the live layout stays fixed.
                    SetEditOptions(cnCtInfo);

                    // Add it to the model
                    scheme.Model.AppendChild(cnCtInfo);
				}
			}
            return true;
		}

        //-----------------------------------------------------------------------
		// Private function to init list with feeder nodes
		//-----------------------------------------------------------------------
		private void InitFdrGrpNodesList()
		{
			// A new array sized by gDsMaxNoOfFdrs discards references from any earlier build. Each
			// slot starts unassociated until BuildNodesList finds its feeder group.
			gFdrGrpNodesList = new tstFdrGrpNodes[this.gDsMaxNoOfFdrs];
			for(int i = 0; i < gFdrGrpNodesList.Length; i++)
			{
				gFdrGrpNodesList[i].boIsFdrAscWithP746 = false;
				gFdrGrpNodesList[i].lnFdrNode = null;
				gFdrGrpNodesList[i].rnCbNode = null;
			}
		}

		//-----------------------------------------------------------------------
		// Private function to init list with Bus nodes
		//-----------------------------------------------------------------------
		private void InitBbGrpNodesList()
		{
			// Both tie-group arrays share one index, so slot i in gBbGrpNodesList and
			// gDsBbGrpNodesInfo describe the same group.
			gBbGrpNodesList = new tstBbGrpNodes[this.gDsMaxNoOfTieGrps];
			gDsBbGrpNodesInfo = new tstBbGrpNodesInfo[this.gDsMaxNoOfTieGrps];

			for(int i = 0; i < gBbGrpNodesList.Length; i++)
			{
				gBbGrpNodesList[i].rnCbNode = null;
				gBbGrpNodesList[i].lnCbLineNode = null;

				gBbGrpNodesList[i].enCt1Node = null;
				gBbGrpNodesList[i].lnCt1LineNode = null;
				gBbGrpNodesList[i].enCt2Node = null;
				gBbGrpNodesList[i].lnCt2LineNode = null;

				gBbGrpNodesList[i].rnIso1SwtNode = null;
				gBbGrpNodesList[i].rnIso2SwtNode = null;

				gBbGrpNodesList[i].gnBbGrpNode = null;

				gDsBbGrpNodesInfo[i].boCbPresent = false;

				gDsBbGrpNodesInfo[i].eIsoGrpType = teBbIsoGrpType.NoIsolatorPresent;
				gDsBbGrpNodesInfo[i].boIsoSwapped = false;

				gDsBbGrpNodesInfo[i].stCt1Info.boCtPresent = false;
				gDsBbGrpNodesInfo[i].stCt1Info.i32AscCt = 0;
				gDsBbGrpNodesInfo[i].stCt2Info.boCtPresent = false;
				gDsBbGrpNodesInfo[i].stCt2Info.i32AscCt = 0;

				gDsBbGrpNodesInfo[i].eBusbarsTied = teBusbarsTied.NOT_TIED;
			}
		}

		//-----------------------------------------------------------------------
		// Private function to init list with ascii numbers of Feeders
		//-----------------------------------------------------------------------
		private void InitAscFdrList()
		{
			// One flag per feeder slot, true where a diagram group was found. Update loops use it
			// to skip slots whose row references were never set.
			gDsAscFdrList = new bool[gDsMaxNoOfFdrs];
			for (int i = 0; i < this.gDsAscFdrList.Length; i++)
			{
				gDsAscFdrList[i] = gFdrGrpNodesList[i].boIsFdrAscWithP746;
			}
		}

		//-----------------------------------------------------------------------
		// Private function to init list with ascii numbers of tie groups
		//-----------------------------------------------------------------------
		private void InitAscTieGroupList()
		{
			// Mirrors boIsTieGrpAscWithP746 for each tie-group slot.
			gDsAscTieGroupsList = new bool[gDsMaxNoOfTieGrps];
			for (int i = 0; i < gDsAscTieGroupsList.Length; i++)
			{
				gDsAscTieGroupsList[i] = gBbGrpNodesList[i].boIsTieGrpAscWithP746;
			}
		}

		//-----------------------------------------------------------------------
		// Private function to init isolator swap statuses
		//-----------------------------------------------------------------------
		private void InitIsoSwapStatesAndBusbarsConnectionInfo()
		{
			// Sized per feeder slot. The zero and false defaults remain for feeders without
			// isolators, or with only Iso1 for the Iso2 array.
			gDsIsoSwapped = new bool[this.gDsMaxNoOfFdrs];
			gDsIso1ConnectedBusbar = new int[this.gDsMaxNoOfFdrs];
			gDsIso2ConnectedBusbar = new int[this.gDsMaxNoOfFdrs];
			for(int i = 0; i < gDsIsoSwapped.Length; i++)
			{
				gDsIsoSwapped[i] = false;
				gDsIso1ConnectedBusbar[i] = 0;
				gDsIso2ConnectedBusbar[i] = 0;
			}
		}
		
        //-----------------------------------------------------------------------
		// Private function to init zone phase values control
		//-----------------------------------------------------------------------
		private void InitZonePhaseValuesList(ListView lvZoneInfo)
		{
			// Clear listview
			lvZoneInfo.Items.Clear();

            int iMaxNoOfZones;

            // Columns are label, primary and one per zone: 4 columns for two zones and 6 for four.
            // iMaxNoOfZones counts the primary column as well as the zones.
            if (IEDFeaturesInfo.Is4ZonesSupported(gDsActiveIED))
            {
                iMaxNoOfZones = 4 + 1;
            }
            else
            {
                iMaxNoOfZones = 2 + 1;
            }
			// Create new items
			ListViewItem lvItmIADiff = new ListViewItem("IA Diff");
			// Rows 0 to 5 are created in this fixed order. The zone current update relies on it
			// when mapping a phase to rows i and i + 3.
			ListViewItem lvItmIBDiff = new ListViewItem("IB Diff");
			ListViewItem lvItmICDiff = new ListViewItem("IC Diff");
			ListViewItem lvItmIABias = new ListViewItem("IA Bias");
			ListViewItem lvItmIBBias = new ListViewItem("IB Bias");
			ListViewItem lvItmICBias = new ListViewItem("IC Bias");

            for (int i = 0; i < iMaxNoOfZones; i++)
            {
                lvItmIADiff.SubItems.Add("...");
                lvItmIBDiff.SubItems.Add("...");
                lvItmICDiff.SubItems.Add("...");
                lvItmIABias.SubItems.Add("...");
                lvItmIBBias.SubItems.Add("...");
                lvItmICBias.SubItems.Add("...");
            }

			lvItmIADiff.ForeColor = COLORS.PHASE_A;
            lvItmIBDiff.ForeColor = COLORS.PHASE_B;
            lvItmICDiff.ForeColor = COLORS.PHASE_C;

			lvZoneInfo.Items.Add(lvItmIADiff);
			lvZoneInfo.Items.Add(lvItmIBDiff);
			lvZoneInfo.Items.Add(lvItmICDiff);

			lvItmIABias.ForeColor = COLORS.PHASE_A;
            lvItmIBBias.ForeColor = COLORS.PHASE_B;
            lvItmICBias.ForeColor = COLORS.PHASE_C;

			lvZoneInfo.Items.Add(lvItmIABias);
			lvZoneInfo.Items.Add(lvItmIBBias);
			lvZoneInfo.Items.Add(lvItmICBias);

            if(IEDFeaturesInfo.IsVTsSupported(gDsActiveIED))
            {
                // With VT support row 6 is a blank header. A P746_1M_IED then adds row 7, a blank
                // cell followed by busbar labels 1 to N, and the VA, VB, VC and VN rows follow. A
                // 1M IED with four zones ends with 12 rows.
                ListViewItem lvItmVoltages  = new ListViewItem("");
                ListViewItem lvItmBusbars   = new ListViewItem("");
                ListViewItem lvItmVA = new ListViewItem("VA");
                ListViewItem lvItmVB = new ListViewItem("VB");
                ListViewItem lvItmVC = new ListViewItem("VC");
                ListViewItem lvItmVN = new ListViewItem("VN");

                for (int i = 0; i < iMaxNoOfZones; i++)
                {
                    lvItmVoltages.SubItems.Add("");
                    lvItmVA.SubItems.Add("...");
                    lvItmVB.SubItems.Add("...");
                    lvItmVC.SubItems.Add("...");
                    lvItmVN.SubItems.Add("...");
                }

                lvZoneInfo.Items.Add(lvItmVoltages);

                if (gDsActiveIED == teIED.P746_1M_IED)
                {
                    lvItmBusbars.SubItems.Add("");
                    for (int i = 1; i < iMaxNoOfZones; i++)
                    {
                        lvItmBusbars.SubItems.Add(PREFIX.BUSBAR_NODE_TEXT + i);
                    }

                    lvZoneInfo.Items.Add(lvItmBusbars);
                    
                }

                lvItmVA.ForeColor = COLORS.PHASE_A;
                lvItmVB.ForeColor = COLORS.PHASE_B;
                lvItmVC.ForeColor = COLORS.PHASE_C;
                lvItmVN.ForeColor = COLORS.PHASE_N;

                lvZoneInfo.Items.Add(lvItmVA);
                lvZoneInfo.Items.Add(lvItmVB);
                lvZoneInfo.Items.Add(lvItmVC);
                lvZoneInfo.Items.Add(lvItmVN);
            }

            // The zone update methods write to this ListView and lock on it.
            gZonePhaseValues = lvZoneInfo;
        }
        #endregion

		//--------------------------------------------------------------------------
		// Private function to build an initial list with the feeder and bus nodes
		//--------------------------------------------------------------------------
		private void BuildNodesList(NodeCollection nodesList)
		{
			// A null or empty collection leaves every slot unassociated.
			if (null == nodesList)
				return;
			if (0 == nodesList.Count)
				return;
            
            for (int i = 0; i < nodesList.Count; i++)
			{
				// Only feeder groups and busbar groups are recorded; other node types are skipped.
				switch (Diagram_Wrapper.DW.GetNodeType(nodesList[i]))
				{
                    case Diagram_Wrapper.teNodeType.FdrGrpNodeType:
                        if (true != UpdateFdrGrpNodesList(nodesList[i] as Group))
                        {
                            continue;
                        }
                        break;
                    case Diagram_Wrapper.teNodeType.BusbarGrpNodeType:
                        if (true != UpdateBbGrpNodesList(nodesList[i] as Group))
                        {
                            continue;
                        }
                        break;
					default:
                        break;
				}
			}
		}

		//--------------------------------------------------------------------------
		// Private function to update the Feeder nodes in the list
		//--------------------------------------------------------------------------
		private bool UpdateFdrGrpNodesList(Group gnFdrGrp)
		{
			// The type index selects the config row that gives each child's position inside the
			// group.
			int i32FdrGrpIndex = Diagram_Wrapper.DW.GetFdrGrpTypeIndex(gnFdrGrp);
			
			//-------------------------------
			// Get feeder name
			int i32FdrNameIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bFeederNameIndex;
			TextNode tnFdrName = null;
            Diagram_Wrapper.DW.GetFdrGrpFdrNameNode(gnFdrGrp, (int)i32FdrNameIndex, out tnFdrName);
			// The group's Tag is the feeder number; Tag "3" gives slot 2. It must fall within 1 to
			// gDsMaxNoOfFdrs, or indexing the slot throws.
			int i32AscCt = Convert.ToInt32(gnFdrGrp.Tag) - 1;
			this.gFdrGrpNodesList[i32AscCt].i32FdrGrpType = i32FdrGrpIndex;
			this.gFdrGrpNodesList[i32AscCt].gnFdrGrpNode = gnFdrGrp;
			this.gFdrGrpNodesList[i32AscCt].boIsFdrAscWithP746 = true;
			//--------------------
			// Get CB Node
			int i32CbIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bCbIndex;
			Rectangle rnCbNode = null;
            Diagram_Wrapper.DW.GetFdrGrpCbNode(gnFdrGrp, (int)i32CbIndex, out rnCbNode);
			this.gFdrGrpNodesList[i32AscCt].rnCbNode = rnCbNode;
			//-----------------------
			// Get CT Node
			int i32CtIndex =  gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bCtIndex;
			Ellipse enCtNode = null;
            Diagram_Wrapper.DW.GetFdrGrpCtNode(gnFdrGrp, (int)i32CtIndex, out enCtNode);
			this.gFdrGrpNodesList[i32AscCt].enCtNode = enCtNode;;
			//-------------------------
			// Get CB line node
			int i32CbLineIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bCbLineIndex;
			Line lnCbLineNode = null;
            Diagram_Wrapper.DW.GetFdrGrpCbLineNode(gnFdrGrp, (int)i32CbLineIndex, out lnCbLineNode);
			this.gFdrGrpNodesList[i32AscCt].lnCbLineNode = lnCbLineNode;
			//----------------------
			// Get CT Line
			int i32CtLineIndex =  gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bCtLineIndex;
			Line lnCtLineNode = null;
            Diagram_Wrapper.DW.GetFdrGrpCtLineNode(gnFdrGrp, (int)i32CtLineIndex, out lnCtLineNode);
			this.gFdrGrpNodesList[i32AscCt].lnCtLineNode = lnCtLineNode;

			// Isolators
			bool boIso1Present = gFdrGrpCfg.stFdrGrpCompList[i32FdrGrpIndex].boIsIso1Present; 
			bool boIso2Present = gFdrGrpCfg.stFdrGrpCompList[i32FdrGrpIndex].boIsIso2Present;

			// With two isolators, the busbar numbers from the name Tags are stored in ascending
			// order, and the swap flag records a reversal. For Tags 2 and 1, Iso1 is set to busbar
			// 1, Iso2 to busbar 2, and swapped to true.
			if(boIso1Present && boIso2Present)
			{
				//---------------------------
				// Get isolators
				int i32Iso1SwtIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bIso1SwitchIndex;
				Rectangle rnIso1Node = null;
                Diagram_Wrapper.DW.GetFdrGrpIsoNode(gnFdrGrp, Diagram_Wrapper.teIsoType.Iso_Type_1, (int)i32Iso1SwtIndex, out rnIso1Node);
				this.gFdrGrpNodesList[i32AscCt].rnIso1Node = rnIso1Node;

				int i32Iso2SwtIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bIso2SwitchIndex;
				Rectangle rnIso2Node = null;
                Diagram_Wrapper.DW.GetFdrGrpIsoNode(gnFdrGrp, Diagram_Wrapper.teIsoType.Iso_Type_2, (int)i32Iso2SwtIndex, out rnIso2Node);
				this.gFdrGrpNodesList[i32AscCt].rnIso2Node = rnIso2Node;

				// Get isolators names - name indicates to which busbar isolator is connected
				int i32Iso1NameIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bIso1NameIndex;
				TextNode tnIso1Name = null;
                Diagram_Wrapper.DW.GetFdrGrpIsoNameNode(gnFdrGrp, Diagram_Wrapper.teIsoType.Iso_Type_1, (int)i32Iso1NameIndex, out tnIso1Name);

				int i32Iso2NameIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bIso2NameIndex;
				TextNode tnIso2Name = null;               
				Diagram_Wrapper.DW.GetFdrGrpIsoNameNode(gnFdrGrp, Diagram_Wrapper.teIsoType.Iso_Type_2, (int)i32Iso2NameIndex, out tnIso2Name);

				if((int)tnIso1Name.Tag > (int)tnIso2Name.Tag)
				{
					gDsIso1ConnectedBusbar[i32AscCt] = (int)tnIso2Name.Tag;
					gDsIso2ConnectedBusbar[i32AscCt] = (int)tnIso1Name.Tag;
					gDsIsoSwapped[i32AscCt] = true;
				}
				else
				{
					gDsIso1ConnectedBusbar[i32AscCt] = (int)tnIso1Name.Tag;
					gDsIso2ConnectedBusbar[i32AscCt] = (int)tnIso2Name.Tag;
					gDsIsoSwapped[i32AscCt] = false;
				}
			}
			else if(boIso1Present)
			{
				//--------------------
				// Get isolator
				int i32Iso1SwtIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bIso1SwitchIndex;
				Rectangle rnIso1Node = null;
                Diagram_Wrapper.DW.GetFdrGrpIsoNode(gnFdrGrp, Diagram_Wrapper.teIsoType.Iso_Type_1, (int)i32Iso1SwtIndex, out rnIso1Node);
				this.gFdrGrpNodesList[i32AscCt].rnIso1Node = rnIso1Node;

				// GetIsolator name
				int i32Iso1NameIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpIndex].bIso1NameIndex;
				TextNode tnIso1Name = null;
                Diagram_Wrapper.DW.GetFdrGrpIsoNameNode(gnFdrGrp, Diagram_Wrapper.teIsoType.Iso_Type_1, (int)i32Iso1NameIndex, out tnIso1Name);

				gDsIso1ConnectedBusbar[i32AscCt] = (int)tnIso1Name.Tag;
				gDsIsoSwapped[i32AscCt] = false;
			}
			return false;
		}

		//--------------------------------------------------------------------------
		// Private function to update the Bus Tie nodes in the list
		//--------------------------------------------------------------------------
		private bool UpdateBbGrpNodesList(Group gnBbGrpNode)
		{
			// Groups whose type index is -1 are skipped before a slot is consumed. The counter
			// therefore counts only recognised busbar groups.
			int i32BbGrpIndex = Diagram_Wrapper.DW.GetBbGrpTypeIndex(gnBbGrpNode);
            if(-1 == i32BbGrpIndex)
            {
                return false;
            }
			// More recognised busbar groups than gDsMaxNoOfTieGrps would index past the slot
			// arrays.
			int i32AscCt = gDsNoOfTieGrpsPresent++;
			this.gBbGrpNodesList[i32AscCt].gnBbGrpNode = gnBbGrpNode;
			this.gBbGrpNodesList[i32AscCt].boIsTieGrpAscWithP746 = true;

			// The group's Tag is unboxed to teBusbarsTied, so it must hold a value of that enum.
			gDsBbGrpNodesInfo[i32AscCt].eBusbarsTied = (teBusbarsTied)gnBbGrpNode.Tag;

			// CB 
			if(gBbGrpCfg.stBbGrpCompList[i32BbGrpIndex].boCbPresent)
			{
				int i32CbIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCbIndex;
				Rectangle rnCbNode = null;
                Diagram_Wrapper.DW.GetBBGrpCbNode(gnBbGrpNode, (int)i32CbIndex, out rnCbNode);
				gBbGrpNodesList[i32AscCt].rnCbNode = rnCbNode;

				int i32CbLineIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCbLineIndex;
				Line lnCbLineNode = null;
                Diagram_Wrapper.DW.GetBbGrpCbLineNode(gnBbGrpNode, (int)i32CbLineIndex, out lnCbLineNode);
				gBbGrpNodesList[i32AscCt].lnCbLineNode = lnCbLineNode;

				gDsBbGrpNodesInfo[i32AscCt].boCbPresent = true;
			}

			// CT 1 
			if(gBbGrpCfg.stBbGrpCompList[i32BbGrpIndex].boCt1Present)
			{
				int i32Ct1Index = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCt1Index;
				Ellipse enCt1Node = null;
                Diagram_Wrapper.DW.GetBbGrpCtNode(gnBbGrpNode, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_1, (int)i32Ct1Index, out enCt1Node);
				gBbGrpNodesList[i32AscCt].enCt1Node = enCt1Node;

				int i32Ct1LineIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCt1LineIndex;               
				Line lnCt1LineNode =null;
                Diagram_Wrapper.DW.GetBbGrpCtLineNode(gnBbGrpNode, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_1, (int)i32Ct1LineIndex, out lnCt1LineNode);
				gBbGrpNodesList[i32AscCt].lnCt1LineNode = lnCt1LineNode;

				gDsBbGrpNodesInfo[i32AscCt].stCt1Info.boCtPresent = true;
				
				int i32Ct1NameIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCt1NameIndex;
				TextNode tnCt1Name = null;
                Diagram_Wrapper.DW.GetBbGrpCtNameNode(gnBbGrpNode, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_1, (int)i32Ct1NameIndex, out tnCt1Name);
				// The CT number comes from the CT name Tag, stored zero-based; Tag 4 gives index
				// 3. The update methods use this index for database fields.
				gDsBbGrpNodesInfo[i32AscCt].stCt1Info.i32AscCt = Convert.ToInt32(tnCt1Name.Tag) - 1;
			}

			// CT 2
			if(gBbGrpCfg.stBbGrpCompList[i32BbGrpIndex].boCt2Present)
			{
				int i32Ct2Index = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCt2Index;
				Ellipse enCt2Node = null;
                Diagram_Wrapper.DW.GetBbGrpCtNode(gnBbGrpNode, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_2, (int)i32Ct2Index, out enCt2Node);
				gBbGrpNodesList[i32AscCt].enCt2Node = enCt2Node;

				int i32Ct2LineIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCt2LineIndex;               
				Line lnCt2LineNode = null;
                Diagram_Wrapper.DW.GetBbGrpCtLineNode(gnBbGrpNode, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_2, (int)i32Ct2LineIndex, out lnCt2LineNode);
				gBbGrpNodesList[i32AscCt].lnCt2LineNode = lnCt2LineNode;

				gDsBbGrpNodesInfo[i32AscCt].stCt2Info.boCtPresent = true;
				
				int i32Ct2NameIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bCt2NameIndex;
				TextNode tnCt2Name = null;
                Diagram_Wrapper.DW.GetBbGrpCtNameNode(gnBbGrpNode, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_2, (int)i32Ct2NameIndex, out tnCt2Name);
				gDsBbGrpNodesInfo[i32AscCt].stCt2Info.i32AscCt = Convert.ToInt32(tnCt2Name.Tag) - 1;
			}

			// Isolators
			bool boIso1Present = gBbGrpCfg.stBbGrpCompList[i32BbGrpIndex].boIso1Present; 
			if(boIso1Present)
			{
				int i32Iso1SwtIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bIso1SwitchIndex;
				Rectangle rnIso1Node = null;
                Diagram_Wrapper.DW.GetBbGrpIsoNode(gnBbGrpNode, Diagram_Wrapper.teIsoType.Iso_Type_1, (int)i32Iso1SwtIndex, out rnIso1Node);
				gBbGrpNodesList[i32AscCt].rnIso1SwtNode = rnIso1Node;
			}
            bool boIso2Present = gBbGrpCfg.stBbGrpCompList[i32BbGrpIndex].boIso2Present;
			if(boIso2Present)
			{
				int i32Iso2SwtIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bIso2SwitchIndex;
				Rectangle rnIso2Node = null;
                Diagram_Wrapper.DW.GetBbGrpIsoNode(gnBbGrpNode, Diagram_Wrapper.teIsoType.Iso_Type_2, (int)i32Iso2SwtIndex, out rnIso2Node);
				gBbGrpNodesList[i32AscCt].rnIso2SwtNode = rnIso2Node;
			}

			if(boIso1Present && boIso2Present)
			{
				// Swapped is set only when both name Tags exist and Iso1's is greater. Busbar
				// numbers are not stored for tie groups.
				gDsBbGrpNodesInfo[i32AscCt].eIsoGrpType = teBbIsoGrpType.DoubleIsolatorGrp;

				// Get isolators names - name indicates to which busbar isolator is connected
				int i32Iso1NameIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bIso1NameIndex;
				TextNode tnIso1Name = null;
                Diagram_Wrapper.DW.GetBbGrpIsoNameNode(gnBbGrpNode, Diagram_Wrapper.teIsoType.Iso_Type_1, (int)i32Iso1NameIndex, out tnIso1Name);
				
				int i32Iso2NameIndex = gBbGrpCfg.stBbGrpCompIndex[i32BbGrpIndex].bIso2NameIndex;
				TextNode tnIso2Name = null;
                Diagram_Wrapper.DW.GetBbGrpIsoNameNode(gnBbGrpNode, Diagram_Wrapper.teIsoType.Iso_Type_2, (int)i32Iso2NameIndex, out tnIso2Name);

                if ((null != tnIso1Name.Tag) && (null != tnIso2Name.Tag))
                {
                    if ((int)tnIso1Name.Tag > (int)tnIso2Name.Tag)
                    {
                        gDsBbGrpNodesInfo[i32AscCt].boIsoSwapped = true;
                    }
                }

				
			}
			else if(boIso1Present)
			{
				gDsBbGrpNodesInfo[i32AscCt].eIsoGrpType = teBbIsoGrpType.SingleIsolatorGrp;
			}
			else
			{
				gDsBbGrpNodesInfo[i32AscCt].eIsoGrpType = teBbIsoGrpType.NoIsolatorPresent;
			}

			return true;
		}
        

		//--------------------------------------
		// Method to initialize alarm ddb signal
		//--------------------------------------
		public void InitAlarmDdbSignals()
		{
			// All four arrays are 42 long, so the snapshot length bounds the loop for each of
			// them.
			int  iSize = gAlarmDdbSignals.Length;
			for(int i = 0; i < iSize; i++)
			{
				gAlarmDdbSignals[i] = false;
                gAlarmDispListPhaseA[i] = false;
                gAlarmDispListPhaseB[i] = false;
                gAlarmDispListPhaseC[i] = false;
			}
		}
        
        //-----------------------------------------------------------------------
		// Public function for disabling selection of all nodes
		//-----------------------------------------------------------------------
		public void DisableAllControls(Diagram scheme)
		{       
            // History is paused so turning off selection is not recorded in the model's history,
            // then resumed.
            scheme.Model.HistoryManager.Pause();
			NodeCollection nodesList = scheme.Model.Nodes;
			if(nodesList == null)
				return;

			for (int i = 0; i < nodesList.Count; i++)
			{
				nodesList[i].EditStyle.AllowSelect=false;
			}
            scheme.View.SelectionList.Clear();
            scheme.Model.HistoryManager.Resume();
		}

        //-----------------------------------------------------------------------
        // Private function for Setting edit properties
        //-----------------------------------------------------------------------
        private void SetEditOptions(ControlNode cnCtNode)
        {
            // A null node is ignored. Double-click is the only activation style set.
            if (null == cnCtNode)
            {
                return;
            }
            cnCtNode.EditStyle.AllowSelect = false;
            cnCtNode.ActivateStyle = ActivateStyle.OnMouseDoubleClick;
            cnCtNode.EditStyle.AllowChangeHeight = false;
            cnCtNode.EditStyle.AllowChangeWidth = false;
            cnCtNode.EditStyle.AllowDelete = false;
            cnCtNode.EditStyle.AllowMoveX = false;
            cnCtNode.EditStyle.AllowMoveY = false;
            cnCtNode.EditStyle.AllowRotate = false;
        }
 
        //-----------------------------------------------------------------------
		// private function to initialize Bus Group CT info list controls
		//-----------------------------------------------------------------------   
		private bool InitBbGrpCtInfoListControls(Diagram scheme)
		{
            // One list per present CT in each filled tie group. stCtInfoNodes is sized to that
            // count, and CT1 takes index 0, CT2 index 1.
            for (int i = 0; i < this.gDsMaxNoOfTieGrps; i++)
			{        
                if(this.gBbGrpNodesList[i].boIsTieGrpAscWithP746)
				{
					int i32CtCreated = 0;    
					bool boCt1Present = this.gDsBbGrpNodesInfo[i].stCt1Info.boCtPresent;
					bool boCt2Present = this.gDsBbGrpNodesInfo[i].stCt2Info.boCtPresent;
					if(boCt1Present)
					{
						i32CtCreated++;     
					}
					if(boCt2Present)
					{
						i32CtCreated++;    
					}

					if(0 != i32CtCreated)
					{
						// Create ListView controls
						ListView[] lvBbGrpCtInfo = new ListView[i32CtCreated];
						ControlNode[] cnCtInfo = new ControlNode[i32CtCreated];

						this.gBbGrpNodesList[i].stCtInfoNodes = new tstCtNode[i32CtCreated];
						if(boCt1Present)
						{
							lvBbGrpCtInfo[0] = CreateCtInfoList(this.gDsBbGrpNodesInfo[i].stCt1Info.i32AscCt + 1,
                                                                ref gBbGrpNodesList[i].stCtInfoNodes[0]);

							cnCtInfo[0] = new ControlNode(lvBbGrpCtInfo[0], 
                                                            new RectangleF(new PointF(0, 0), 
                                                                            lvBbGrpCtInfo[0].Size));
							cnCtInfo[0].Name = "CTInfo" + this.gDsBbGrpNodesInfo[i].stCt1Info.i32AscCt;
						}
						if(boCt2Present)
						{
							lvBbGrpCtInfo[1] = CreateCtInfoList(this.gDsBbGrpNodesInfo[i].stCt2Info.i32AscCt + 1, 
                                                                ref gBbGrpNodesList[i].stCtInfoNodes[1] );
							
							cnCtInfo[1] = new ControlNode(lvBbGrpCtInfo[1],
                                                            new RectangleF(new PointF(0, 0), 
                                                                            lvBbGrpCtInfo[1].Size));
							cnCtInfo[1].Name = "CTInfo" + this.gDsBbGrpNodesInfo[i].stCt2Info.i32AscCt;
						}
						// With both CTs, the lists sit below the group at a quarter and
						// three-quarters of its width, pulled 20 toward each other. For a group at
						// left 100 and width 200, they centre at x 170 and 230 and meet at 200.
						bool boGroupOverlap = false;
						// Set its pin point below the group, or two pin points one for first another for second one control
						if(boCt1Present && boCt2Present)
						{
							// Left InfoControl
						    cnCtInfo[0].PinPoint = new PointF(this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Left + this.gBbGrpNodesList[i].gnBbGrpNode.Size.Width/4 + CT_INFO_OFFSET,
															  this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Bottom + CT_INFO_HEIGHT/2 + CT_INFO_SLIGHT_OFFSET);
							cnCtInfo[1].PinPoint = new PointF(this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Left + this.gBbGrpNodesList[i].gnBbGrpNode.Size.Width*3/4 - CT_INFO_OFFSET,
															  this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Bottom + CT_INFO_HEIGHT/2 + CT_INFO_SLIGHT_OFFSET);
						   
							// Check intersection of CtInfoNode and other nodes in schema
							for(int j = 0; j < scheme.Model.Nodes.Count; j++)
							{
								// Either list touching any node moves the pair above the group.
								if(!(scheme.Model.Nodes[j].BoundingRectangle.IntersectsWith(cnCtInfo[0].BoundingRectangle) ||
								     scheme.Model.Nodes[j].BoundingRectangle.IntersectsWith(cnCtInfo[1].BoundingRectangle)))
									continue;
                                boGroupOverlap = true;
								break;
							}
							// If there is conflict replace control above Busbar group
							if(boGroupOverlap)
							{
								// Left InfoControl
								cnCtInfo[0].PinPoint = new PointF(this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Left + this.gBbGrpNodesList[i].gnBbGrpNode.Size.Width/4 + CT_INFO_OFFSET,
																  this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Top - CT_INFO_HEIGHT/2);
								cnCtInfo[1].PinPoint = new PointF(this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Left + this.gBbGrpNodesList[i].gnBbGrpNode.Size.Width*3/4 - CT_INFO_OFFSET,
																  this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Top - CT_INFO_HEIGHT/2);
								// Above the group, the pair fails if either list reaches the
								// document top.
								if(cnCtInfo[0].BoundingRectangle.Top <= 0 || cnCtInfo[1].BoundingRectangle.Top <= 0)
								{
									return false;
								}

								for(int j = 0; j < scheme.Model.Nodes.Count; j++)
								{
									// After the move, a BusbarLeftNodeType overlap is allowed only
									// if its bottom edge lies outside the 2-widened band of both
									// lists. Any other overlapping typed node fails placement.
									if(!(scheme.Model.Nodes[j].BoundingRectangle.IntersectsWith(cnCtInfo[0].BoundingRectangle) ||
										 scheme.Model.Nodes[j].BoundingRectangle.IntersectsWith(cnCtInfo[1].BoundingRectangle)))
										continue;
									// Fit if there exists a particle completelly covering upper or lower space
									Diagram_Wrapper.teNodeType eNodeTypeToCheck = Diagram_Wrapper.DW.GetNodeType(scheme.Model.Nodes[j]);
									if(0 == eNodeTypeToCheck)
										continue;
									switch(eNodeTypeToCheck)
									{
										case Diagram_Wrapper.teNodeType.BusbarLeftNodeType:
											// Check if such node is covering complete upper space
											if(((scheme.Model.Nodes[j].BoundingRectangle.Bottom > 
												 (cnCtInfo[0].BoundingRectangle.Bottom + CT_INFO_SLIGHT_OFFSET)) || 
											    (scheme.Model.Nodes[j].BoundingRectangle.Bottom < 
												 (cnCtInfo[0].BoundingRectangle.Top - CT_INFO_SLIGHT_OFFSET))) &&
											   ((scheme.Model.Nodes[j].BoundingRectangle.Bottom > 
												 (cnCtInfo[1].BoundingRectangle.Bottom + CT_INFO_SLIGHT_OFFSET)) ||
											    (scheme.Model.Nodes[j].BoundingRectangle.Bottom < 
												 (cnCtInfo[1].BoundingRectangle.Top - CT_INFO_SLIGHT_OFFSET))))
												continue;
											return false;

										case Diagram_Wrapper.teNodeType.FdrGrpNodeType:
										default:

											return false;
									}
								}
							}
							// Both lists are locked and appended only after placement succeeded
							// for the pair.
							this.SetEditOptions(cnCtInfo[0]);
							this.SetEditOptions(cnCtInfo[1]);
							// Add it to the model
							scheme.Model.AppendChild(cnCtInfo[0]);
							scheme.Model.AppendChild(cnCtInfo[1]);
						}
						else
						{
							// Set its pin point below the group
							cnCtInfo[0].PinPoint = new PointF(this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Left + this.gBbGrpNodesList[i].gnBbGrpNode.Size.Width / 2,
																this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Bottom + CT_INFO_HEIGHT / 2 + CT_INFO_SLIGHT_OFFSET);

							// A single CT list is centred below the group, with the same overlap
							// test and move above.
							for (int j = 0; j < scheme.Model.Nodes.Count; j++)
							{
								if (!scheme.Model.Nodes[j].BoundingRectangle.IntersectsWith(cnCtInfo[0].BoundingRectangle))
									continue;
								boGroupOverlap = true;
								break;
							}
                            if (boGroupOverlap)
							{
								cnCtInfo[0].PinPoint = new PointF(this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Left + this.gBbGrpNodesList[i].gnBbGrpNode.Size.Width / 2,
																this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle.Top - CT_INFO_HEIGHT / 2);
								// Here only a top strictly above 0 fails, so a list touching the
								// document top is accepted.
								if(cnCtInfo[0].BoundingRectangle.Top < 0)
								{
									return false;
								}
								for(int j = 0; j < scheme.Model.Nodes.Count; j++)
								{
									if(!scheme.Model.Nodes[j].BoundingRectangle.IntersectsWith(cnCtInfo[0].BoundingRectangle))
										continue;
									// Fit if there exists a particle completelly covering upper or lower space
									Diagram_Wrapper.teNodeType eNodeTypeToCheck = Diagram_Wrapper.DW.GetNodeType(scheme.Model.Nodes[j]);
									if(0 == eNodeTypeToCheck)
										continue;
									switch(eNodeTypeToCheck)
									{
										case Diagram_Wrapper.teNodeType.BusbarLeftNodeType:
											// Check if such node is covering complete upper space
											if((scheme.Model.Nodes[j].BoundingRectangle.Bottom > 
												 (cnCtInfo[0].BoundingRectangle.Bottom + CT_INFO_SLIGHT_OFFSET)) || 
											   (scheme.Model.Nodes[j].BoundingRectangle.Bottom < 
												 (cnCtInfo[0].BoundingRectangle.Top - CT_INFO_SLIGHT_OFFSET)))
												continue;
											return false;

										case Diagram_Wrapper.teNodeType.FdrGrpNodeType:
										default:

											return false;
									}
								}
							}
							// The single list is locked and appended once placed.
							this.SetEditOptions(cnCtInfo[0]);
							scheme.Model.AppendChild(cnCtInfo[0]);
						}
                    }
				}
			}
			return true;
		}

		//--------------------------------------------------------
		// Private function to check if there is enough space for
		// Ct Info control
		//---------------------------------------------------------
		private bool CheckForEnoughSpace(Diagram scheme)
		{
			// Feeder types 0 to 7 need 120 units below the group bottom, and other types 120 above
			// the top. With a document height of 800, a group bottom at 700 fails because 820 >=
			// 800.
			bool boEnoughSpace = true;
			RectangleF rectF;
			int i32FdrGrpType = -1;
			//--------------------------
			// Check for fdr grps
			for (int i = 0; i < this.gDsMaxNoOfFdrs; i++)
			{
				if(this.gFdrGrpNodesList[i].boIsFdrAscWithP746)
				{
					i32FdrGrpType = Diagram_Wrapper.DW.GetFdrGrpTypeIndex(gFdrGrpNodesList[i].gnFdrGrpNode);
					rectF = this.gFdrGrpNodesList[i].gnFdrGrpNode.BoundingRectangle;
                    if (i32FdrGrpType >= 0 && i32FdrGrpType <= 7)
					{
						if((rectF.Bottom + MIN_SPACE) >= scheme.Model.DocumentSize.Height)
						{
							boEnoughSpace = false;
							break;
						}
					}
					else
					{
						if((rectF.Top - MIN_SPACE) <= 0)
						{
							boEnoughSpace = false;
							break;
						}
					}
				}
			}
			// Check for bus grps
			for (int i = 0; i < this.gDsMaxNoOfTieGrps; i++)
			{
				if(this.gBbGrpNodesList[i].boIsTieGrpAscWithP746)
                {
                    // Tie groups are checked only for room below, and only when CT1 is present.
                    if(gDsBbGrpNodesInfo[i].stCt1Info.boCtPresent)
                    {
                        rectF = this.gBbGrpNodesList[i].gnBbGrpNode.BoundingRectangle;
                        if((rectF.Bottom + MIN_SPACE) >= scheme.Model.DocumentSize.Height)
                        {
                            boEnoughSpace = false;
                        }
                    }
				}
			}
			return boEnoughSpace;
		}

		//--------------------------------------------------------
		// Private function to change font size for list view item
		// Introduced to change font size for list view items with big
		// numbers
		//---------------------------------------------------------
        private void CheckAndChangeFontSizeForLvItem(ListViewItem lvItem, float value)
        {
            // Values of 1000 and above switch to the 7-point font; 999.4 keeps 8 point and shows
            // "999". Large negative values are below the limit, so they keep the default font.
            if(value >= MinValueForFontSizeChange)
            {
                lvItem.Font = CTValuesFontSmall;
            }
            else
            {
                lvItem.Font = CTValuesFontDefault;
            }
        }
    }

}
