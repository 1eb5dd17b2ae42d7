/*
 * Turns signal records held in the per-phase measurement databases into feeder and busbar
 * switchgear states, and raises an event each time a state changes. InitProcessData sizes and
 * fills the per-feeder and per-tie-group tables from the caller's configuration, and it must run
 * before ProcessP746Data. ProcessP746Data is then polled repeatedly and works through busbar tie
 * groups, feeder breakers, feeder CTs (one-box mode only) and feeder isolators, in that order.
 * Most readers decode a group of records only when every record in the group has arrived. In
 * three-box Ethernet setups, each connected phase is decoded separately and the results are voted
 * into one state. Cached last states are compared against new ones so that subscribers hear only
 * about changes.
 */
#region Including_Namespaces
using MelbeZo.Globals;
using Globals = MelbeZo.Globals;
using Communication_Settings = MelbeZo.Communication_Settings;

#endregion


namespace Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic
{
    /// <summary>
    /// Holds one state cache per feeder and per tie group. The Process* methods compare every
    /// freshly decoded state against this cache, so an event fires once per transition and not on
    /// every poll. No locking is used, so all calls are expected to come from one caller at a time.
    /// </summary>
    public class classDataParser
     {
        /// <summary>
        /// Each delegate receives a single event-args object, built by the matching Process* method
        /// just before the event is raised.
        /// </summary>
        public delegate void CbStateChangeHandler(CbStateChangeEventArgs evtArgs);
        public delegate void CtStateChangeHandler(CtStateChangeEventArgs evtArgs);
        public delegate void IsolatorStateChangeHandler(IsolatorStateChangeEventArgs evtArgs);
        public delegate void BusCouplerStateChangeHandler(BusCouplerStateChangeEventArgs evtArgs);
        public delegate void BusCtStateChangeHandler(BusCtStateChangeEventArgs evtArgs);
        public delegate void BusIsolatorStateChangeHandler(BusIsolatorStateChangeEventArgs evtArgs);

        /// <summary>
        /// Handlers run synchronously inside ProcessP746Data, in feeder or tie-group index order. A
        /// handler that throws will stop the rest of that poll.
        /// </summary>
        public event CbStateChangeHandler OnCbStateChanged;
        public event CtStateChangeHandler OnCtStateChanged;
        public event IsolatorStateChangeHandler OnIsolatorStateChanged;
        public event BusCouplerStateChangeHandler OnBusCouplerStateChanged;
        public event BusCtStateChangeHandler OnBusbarCtStateChanged;
        public event BusIsolatorStateChangeHandler OnBusbarIsolatorStateChanged;
 
        
        /// <summary>
        /// Last reported breaker state per feeder. The array is freshly allocated in
        /// InitProcessData, so it starts at the enum's default value, and the first decoded state
        /// that differs from that default raises an event.
        /// </summary>
        private teCbState[] gCbState;
        private teCtState[] gCtState;
        /// <summary>
        /// Iso1 and Iso2 hold the last logical isolator states per feeder. They are kept before any
        /// physical swap is applied, and the swap only affects the Iso type placed in the event
        /// args.
        /// </summary>
        private teIsoState[] gIso1State;
        private teIsoState[] gIso2State;
        
  
        /// <summary>
        /// Marks which feeders are in use. Every per-feeder loop skips a feeder whose flag is
        /// false, so its records are never read or marked.
        /// </summary>
        private bool[] gDpAscFdrList;
        /// <summary>
        /// The public arrays below are copies made in InitProcessData. They are read again on every
        /// poll, so a caller can change them between polls and the next poll will use the new
        /// values.
        /// </summary>
        public bool[] gDpIsoSwapped;
        /// <summary>
        /// The selector values 1 to 4 pick which busbar's alarm and closed record pair is used for
        /// the feeder's isolator 1 (see ProcessIsolatorState).
        /// </summary>
        public int[] gDpIso1ConnectedBusbar;
        public int[] gDpIso2ConnectedBusbar;

        /// <summary>
        /// Mode and IED type are fixed by InitProcessData. The mode decides the feeder count,
        /// whether CTs are polled, and whether the three-phase voting path is used.
        /// </summary>
        private teP746Mode  gDpActiveP746Mode;
        private teIED gDpActiveIED;
        /// <summary>
        /// Upper bound for every per-feeder array and loop. It is 7 or 21 for P746_2M_IED, and 6 or
        /// 18 for any other IED, depending on one-box or three-box mode.
        /// </summary>
        private int gDpMaxNoOfFdrs;
        /// <summary>
        /// Number of busbar tie groups to poll: 1 for P746_1K_IED and 6 otherwise.
        /// </summary>
        private int gDpMaxNoOfTieGrps;
        
        /// <summary>
        /// Static description of each tie group, copied in field by field: whether a coupler
        /// breaker is present, which CTs exist and at which CT index, the isolator group type, the
        /// swap flag, and which busbars are tied.
        /// </summary>
        private tstBbGrpNodesInfo[] gDpBbGrpNodesInfo;
        /// <summary>
        /// Last reported coupler, busbar CT and busbar isolator states per tie group. All of them
        /// start as UNKNOWN, so the first valid reading always raises an event.
        /// </summary>
        private tstBbGrpNodesState[] gDpBbGrpNodesState;

        /// <summary>
        /// Feeder n's breaker healthy flag is record 42 + n. For example, feeder 3 uses record 45.
        /// </summary>
        private const int cCbHealthyRecordNo = 42;
        /// <summary>
        /// CT error flags start at this record. Feeder n uses 285 + n, and a busbar CT uses 285
        /// plus its configured CT index.
        /// </summary>
        private const int cCtStateRecordNo = 285;
        /// <summary>
        /// Each feeder takes four isolator records in each busbar block: an alarm and closed pair
        /// for each of two busbars.
        /// </summary>
        private const int cIso1RecsPerFdr = 4;
        private const int cIso2RecsPerFdr = 4;
        private const int cIsoRecsPerBb = 2;
        /// <summary>
        /// This has the same value as cIsoRecsPerBb. It moves the Iso2 record to the second
        /// busbar's pair within a feeder's block.
        /// </summary>
        private const int cIso2ToBbPerBbOffset = 2;
        /// <summary>
        /// Base records for the two busbar blocks. The A block starts at 81 and the B block at 165.
        /// The Iso1 and Iso2 constants hold equal values, so both isolators share one table.
        /// </summary>
        private const int cBusA_Iso1AlarmStatusOffset = 81;
        private const int cBusB_Iso1AlarmStatusOffset = 165;
        private const int cBusA_Iso2AlarmStatusOffset = 81;
        private const int cBusB_Iso2AlarmStatusOffset = 165;
        /// <summary>
        /// Coupler records per tie-group value k: alarm at 63 + 2k, closed at 64 + 2k, and healthy
        /// at 75 + k.
        /// </summary>
        private const int cBusCouplerAlarmStartRecord = 63;
        private const int cBusCouplerHealthyStartRecord = 75;
        /// <summary>
        /// Busbar isolator records start at 249, with six records for each tied-busbars value.
        /// Single isolator groups use the first pair, and double groups skip that pair and use the
        /// next two.
        /// </summary>
        private const int cBusbarIsoStartRecord = 249;
        private const int cIsoRecsPerTieGrp = 6;
        /// <summary>
        /// The closed flag always sits one record after its alarm flag. In double groups, the same
        /// offset also steps from Iso1's closed record to Iso2's alarm record.
        /// </summary>
        private const int cIso1RecsClosedOffset = 1;
        private const int cIso2RecsClosedOffset = 1;

        /// <summary>
        /// The caller's arrays must hold at least the number of feeders and tie groups derived
        /// below, or indexing throws. Elements are copied, so later edits to the caller's arrays
        /// have no effect. Calling this again reallocates every cache, which lets all states be
        /// reported afresh.
        /// </summary>
        public void InitProcessData(bool[] boAscFdrList, bool[] boIsoSwapState, int[] i32Iso1ConnectedBusbar, int[] i32Iso2ConnectedBusbar, teP746Mode eP746Mode, tstBbGrpNodesInfo[] stBbGrpNodesInfo, teIED eIED)
        {
           
            gDpActiveP746Mode = eP746Mode;
            gDpActiveIED = eIED;

            // Example: a P746_2M_IED in three-box mode gives 21 feeders, while any other IED type
            // in one-box mode gives 6.
            if (eIED == teIED.P746_2M_IED)
            {
                if (teP746Mode.One_Box_Mode == gDpActiveP746Mode) 
                {
                    gDpMaxNoOfFdrs = 7;
                }
                else
                {
                    gDpMaxNoOfFdrs = 21;
                }
            }
            else
            {
                if (teP746Mode.One_Box_Mode == gDpActiveP746Mode)
                {
                    gDpMaxNoOfFdrs = 6;
                }
                else
                {
                    gDpMaxNoOfFdrs = 18;
                }
            }

            // The tie-group count depends only on the IED type and is independent of the box mode.
            if (gDpActiveIED == teIED.P746_1K_IED) 
            {
                gDpMaxNoOfTieGrps = 1;
            }
            else
            {
                gDpMaxNoOfTieGrps = 6;
            }

            // New arrays reset every per-feeder cache to its default value on each initialisation.
            gDpAscFdrList = new bool[gDpMaxNoOfFdrs];
            gDpIsoSwapped = new bool[gDpMaxNoOfFdrs];
            gDpIso1ConnectedBusbar = new int[gDpMaxNoOfFdrs];
            gDpIso2ConnectedBusbar = new int[gDpMaxNoOfFdrs];
            gCbState = new teCbState[gDpMaxNoOfFdrs];
            gCtState = new teCtState[gDpMaxNoOfFdrs];
            gIso1State = new teIsoState[gDpMaxNoOfFdrs];
            gIso2State = new teIsoState[gDpMaxNoOfFdrs];
            // This reads exactly gDpMaxNoOfFdrs entries from each input array, so a shorter input
            // throws IndexOutOfRangeException partway through the copy.
            for (int i32FdrNo = 0; i32FdrNo < gDpMaxNoOfFdrs; i32FdrNo++)
            {
                gDpAscFdrList[i32FdrNo] = boAscFdrList[i32FdrNo];
                gDpIsoSwapped[i32FdrNo] = boIsoSwapState[i32FdrNo];
                gDpIso1ConnectedBusbar[i32FdrNo] = i32Iso1ConnectedBusbar[i32FdrNo];
                gDpIso2ConnectedBusbar[i32FdrNo] = i32Iso2ConnectedBusbar[i32FdrNo];
                
            }

            
            // tstBbGrpNodesInfo is copied member by member. The nested CT infos are assigned field
            // by field rather than as whole objects.
            gDpBbGrpNodesInfo = new tstBbGrpNodesInfo[gDpMaxNoOfTieGrps];
            gDpBbGrpNodesState = new tstBbGrpNodesState[gDpMaxNoOfTieGrps];
            for (int i32TieGrpIndex = 0; i32TieGrpIndex < gDpMaxNoOfTieGrps; i32TieGrpIndex++) 
            {
                gDpBbGrpNodesInfo[i32TieGrpIndex].boCbPresent = stBbGrpNodesInfo[i32TieGrpIndex].boCbPresent;
                gDpBbGrpNodesInfo[i32TieGrpIndex].eIsoGrpType = stBbGrpNodesInfo[i32TieGrpIndex].eIsoGrpType;
                gDpBbGrpNodesInfo[i32TieGrpIndex].boIsoSwapped = stBbGrpNodesInfo[i32TieGrpIndex].boIsoSwapped;
                gDpBbGrpNodesInfo[i32TieGrpIndex].stCt1Info.boCtPresent = stBbGrpNodesInfo[i32TieGrpIndex].stCt1Info.boCtPresent;
                gDpBbGrpNodesInfo[i32TieGrpIndex].stCt1Info.i32AscCt = stBbGrpNodesInfo[i32TieGrpIndex].stCt1Info.i32AscCt;
                gDpBbGrpNodesInfo[i32TieGrpIndex].stCt2Info.boCtPresent = stBbGrpNodesInfo[i32TieGrpIndex].stCt2Info.boCtPresent;
                gDpBbGrpNodesInfo[i32TieGrpIndex].stCt2Info.i32AscCt = stBbGrpNodesInfo[i32TieGrpIndex].stCt2Info.i32AscCt;
                gDpBbGrpNodesInfo[i32TieGrpIndex].eBusbarsTied = stBbGrpNodesInfo[i32TieGrpIndex].eBusbarsTied;

                // Seeding UNKNOWN means a valid first reading never matches the cache, so it is
                // always announced.
                gDpBbGrpNodesState[i32TieGrpIndex].gBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;
                gDpBbGrpNodesState[i32TieGrpIndex].gBusbarIso1State = teIsoState.ISO_UNKNOWN;
                gDpBbGrpNodesState[i32TieGrpIndex].gBusbarIso2State = teIsoState.ISO_UNKNOWN;
                // Each tie group holds two CT slots. Slot 0 is CT1 and slot 1 is CT2, matching the
                // index that ProcessBusbarGrpNodesState passes in.
                gDpBbGrpNodesState[i32TieGrpIndex].gBusbarCtState = new teCtState[2];
                gDpBbGrpNodesState[i32TieGrpIndex].gBusbarCtState[0] = teCtState.CT_UNKNOWN;
                gDpBbGrpNodesState[i32TieGrpIndex].gBusbarCtState[1] = teCtState.CT_UNKNOWN;

                
            }

        }


        /// <summary>
        /// Runs one poll pass. InitProcessData must have run first, or the arrays are null.
        /// OS.ProcessWindowsMsgQueue is called between stages, but not after the isolator stage.
        /// </summary>
        public void ProcessP746Data()
        {

            // Busbar tie groups are processed before feeders. Any event handler that depends on
            // coupler or busbar isolator state therefore sees it updated before the feeder events
            // of the same pass.
            ProcessBusbarGrpNodesState();
            OS.ProcessWindowsMsgQueue();
            ProcessCbState();
            OS.ProcessWindowsMsgQueue();

            // Feeder CT records are read only from the phase A database and only in one-box mode.
            // In three-box mode, feeder CT states never change from their initial values.
            if (teP746Mode.One_Box_Mode == gDpActiveP746Mode)
            {
                ProcessCtState(Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
                OS.ProcessWindowsMsgQueue();
            }

            // Isolator processing reads records that depend on the feeders' busbar selector
            // values, so it relies on gDpIso1ConnectedBusbar and gDpIso2ConnectedBusbar being set.
            ProcessIsolatorState();
            
        }

        /// <summary>
        /// Decodes each active feeder's breaker state from its status pair and its healthy record.
        /// UNKNOWN results, caused by incomplete data, are ignored rather than cached, so a missing
        /// update never hides the last good state.
        /// </summary>
        private void ProcessCbState()
        {
            teCbState eFeederCbState = teCbState.CB_UNKNOWN;
            CbStateChangeEventArgs evtArgs;
            // Below Variables to Unsure the First Data Record Number of Each Feeder is 
            //        Cb Status and Not Cb Healthy
            const int cRecsOfDataPerFdr = 2;


            int i32CbDataIndex = 0;
            int i32CbHealthyDataIndex = 0;

            // Feeders are visited in index order, so events for lower-numbered feeders fire first
            // within a pass.
            for (int i32FdrNo = 0; i32FdrNo < gDpMaxNoOfFdrs; ++i32FdrNo)
            {
                if (gDpAscFdrList[i32FdrNo] == true)
                {
             
                    // Example: feeder 3 reads its alarm at record 6 and its closed flag at record
                    // 7, plus healthy record 45.
                    i32CbDataIndex = (i32FdrNo * cRecsOfDataPerFdr);
                    i32CbHealthyDataIndex = (cCbHealthyRecordNo + i32FdrNo);

                    // Three-box Ethernet combines three separate phase databases. Every other
                    // combination reads phase A only.
                    if (gDpActiveP746Mode == teP746Mode.Three_Box_Mode && Communication_Settings.ActiveCommunicationSettings.gActiveCommType == Communication_Settings.CommunicationType.ETHERNET)
                    {
                        eFeederCbState = GetCbState3BoxEthernet(i32CbDataIndex, i32CbHealthyDataIndex);
                    }
                    else
                    {
                        eFeederCbState = GetCbState(i32CbDataIndex, i32CbHealthyDataIndex, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
                    }

                    // Two conditions must both hold: the state is known and it differs from the
                    // cache. If feeder 2 reads CB_CLOSED on two consecutive polls, only the first
                    // poll raises an event.
                    if ((eFeederCbState != teCbState.CB_UNKNOWN) && (eFeederCbState != gCbState[i32FdrNo])) 
                    {
                        
                        gCbState[i32FdrNo] = eFeederCbState;
                        evtArgs = new CbStateChangeEventArgs(i32FdrNo, eFeederCbState);

                        //Notify other classes about change state
                        if (OnCbStateChanged != null) 
                        {
                            OnCbStateChanged(evtArgs);
                        }
                    }
                }
           }
        }

        /// <summary>
        /// Reads one error flag per active feeder from the given database. Unlike the breaker path,
        /// it decodes only records still marked DATA_RECEIVED. Once a record has been marked, it is
        /// not read again until a new value arrives.
        /// </summary>
        private void ProcessCtState(Measurement_Data_Database.MDDB measurementData)
        {
            bool boCtState = false;
            teCtState eCtState = teCtState.CT_UNKNOWN;
            int i32FdrNo = 0;
            CtStateChangeEventArgs evtArgs;

            for (i32FdrNo = 0; i32FdrNo < gDpMaxNoOfFdrs; ++i32FdrNo)
            {
                if (gDpAscFdrList[i32FdrNo] == true)
                {
                    // Example: feeder 2 uses record 285 + 2 = 287.
                    int i32CtDataIndex = (cCtStateRecordNo + i32FdrNo);

                    // Marking the record DATA_UPDATED_IN_HMI consumes it. The same received value
                    // is therefore decoded only once.
                    if (measurementData.gDdbSigDb[i32CtDataIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) 
                    {
                        measurementData.gDdbSigDb[i32CtDataIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                        boCtState = measurementData.gDdbSigDb[i32CtDataIndex].boCellValue;
                        eCtState = GetCtState(boCtState);
                        // GetCtState never returns UNKNOWN, so any received value that differs
                        // from the cache raises an event.
                        if (eCtState != gCtState[i32FdrNo]) 
                        {
                            gCtState[i32FdrNo] = eCtState;
                            evtArgs = new CtStateChangeEventArgs(i32FdrNo, eCtState);
                            
                            //Notify other classes about change state
                            if (OnCtStateChanged != null) 
                            {
                                OnCtStateChanged(evtArgs);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// For each active feeder, this picks the two isolators' alarm and closed record pairs from
        /// the busbar selectors. It decodes them either per phase (three-box Ethernet) or from
        /// phase A. Each isolator's state is then reported separately when it is known and has
        /// changed.
        /// </summary>
        private void ProcessIsolatorState()
        {
            teIsoState eIso1State = teIsoState.ISO_UNKNOWN;
            teIsoState eIso2State = teIsoState.ISO_UNKNOWN;
            IsolatorStateChangeEventArgs evtArgs;
            int i32FdrNo;
            int i32RecNoIso1 = 0;
            int i32RecNoIso2 = 0;

            for (i32FdrNo = 0; i32FdrNo < gDpMaxNoOfFdrs; i32FdrNo++)
            {
                if (gDpAscFdrList[i32FdrNo] == true) 
                {
                    // Both states are reset for each feeder. Without this, a previous feeder's
                    // result could be reported against this one when no data is complete.
                    eIso1State = teIsoState.ISO_UNKNOWN;
                    eIso2State = teIsoState.ISO_UNKNOWN;

                    // Example for feeder 2: selector 1 gives record 2*4+81 = 89, selector 2 gives
                    // 91, selector 3 gives 2*4+165 = 173, and selector 4 gives 175. The closed
                    // flag is always the next record.
                    switch (gDpIso1ConnectedBusbar[i32FdrNo])
                    {
                        case 1:
                            i32RecNoIso1 = ((i32FdrNo * cIso1RecsPerFdr) + cBusA_Iso1AlarmStatusOffset);
                            break;
                        case 2:
                            i32RecNoIso1 = ((i32FdrNo * cIso1RecsPerFdr) + cBusA_Iso1AlarmStatusOffset + cIsoRecsPerBb);
                            break;
                        case 3:
                            i32RecNoIso1 = ((i32FdrNo * cIso1RecsPerFdr) + cBusB_Iso1AlarmStatusOffset);
                            break;
                        case 4:
                            i32RecNoIso1 = ((i32FdrNo * cIso1RecsPerFdr) + cBusB_Iso1AlarmStatusOffset + cIsoRecsPerBb);
                            break;
                    }

                    // Iso2 uses the same layout as Iso1.
                    switch (gDpIso2ConnectedBusbar[i32FdrNo])
                    {
                        case 1:
                            i32RecNoIso2 = ((i32FdrNo * cIso2RecsPerFdr) + cBusA_Iso2AlarmStatusOffset);
                            break;
                        case 2:
                            i32RecNoIso2 = ((i32FdrNo * cIso2RecsPerFdr) + cBusA_Iso2AlarmStatusOffset + cIso2ToBbPerBbOffset);
                            break;
                        case 3:
                            i32RecNoIso2 = ((i32FdrNo * cIso2RecsPerFdr) + cBusB_Iso2AlarmStatusOffset);
                            break;
                        case 4:
                            i32RecNoIso2 = ((i32FdrNo * cIso2RecsPerFdr) + cBusB_Iso2AlarmStatusOffset + cIso2ToBbPerBbOffset);
                            break;
                        // When Iso2 has no valid selector, it reuses Iso1's records. Both states
                        // then decode from the same pair of records.
                        default:
                            i32RecNoIso2 = i32RecNoIso1;
                            break;
                    }

                    // The ref arguments stay UNKNOWN when no phase produced a known result. The
                    // change checks below then skip both isolators.
                    if (gDpActiveP746Mode == teP746Mode.Three_Box_Mode && Communication_Settings.ActiveCommunicationSettings.gActiveCommType == Communication_Settings.CommunicationType.ETHERNET)
                    {
                        GetIsolatorState3BoxEthernet(i32RecNoIso1, i32RecNoIso2, ref eIso1State, ref eIso2State);
                    }
                    else
                    {
                        // The four records (two alarm and closed pairs) are consumed together.
                        // They are marked only when all four have arrived, so a partial update
                        // leaves every one of them at DATA_RECEIVED for the next pass.
                        Measurement_Data_Database.MDDB measurementData = Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A);
                        
                        if ((measurementData.gDdbSigDb[i32RecNoIso1].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                            (measurementData.gDdbSigDb[(i32RecNoIso1 + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                            (measurementData.gDdbSigDb[i32RecNoIso2].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                            (measurementData.gDdbSigDb[(i32RecNoIso2 + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED))
                        {

                            measurementData.gDdbSigDb[i32RecNoIso1].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                            measurementData.gDdbSigDb[(i32RecNoIso1 + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                            measurementData.gDdbSigDb[i32RecNoIso2].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                            measurementData.gDdbSigDb[(i32RecNoIso2 + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                            
                        }
                        // This check also passes on later polls while the records stay
                        // DATA_UPDATED_IN_HMI. In that case the same values are decoded again, and
                        // the cache comparison suppresses a duplicate event. A mix of received and
                        // updated records decodes nothing.
                        if ((measurementData.gDdbSigDb[i32RecNoIso1].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                            (measurementData.gDdbSigDb[(i32RecNoIso1 + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                            (measurementData.gDdbSigDb[i32RecNoIso2].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                            (measurementData.gDdbSigDb[(i32RecNoIso2 + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI))
                        {

                            bool boCbAlarm_Iso1 = measurementData.gDdbSigDb[i32RecNoIso1].boCellValue; //Iso Alarm or Iso Unhealthy
                            bool boCbClosed_Iso1 = measurementData.gDdbSigDb[(i32RecNoIso1 + 1)].boCellValue; //Iso Closed
                            bool boCbAlarm_Iso2 = measurementData.gDdbSigDb[i32RecNoIso2].boCellValue; //Iso Alarm or Iso Unhealthy
                            bool boCbClosed_Iso2 = measurementData.gDdbSigDb[(i32RecNoIso2 + 1)].boCellValue; //Iso Closed

                            eIso1State = GetIsolatorState(boCbAlarm_Iso1, boCbClosed_Iso1);
                            eIso2State = GetIsolatorState(boCbAlarm_Iso2, boCbClosed_Iso2);
                        }
                    }

                    // This compares the logical Iso1 state. The cache is indexed by logical
                    // isolator, not by physical isolator.
                    if ((eIso1State != teIsoState.ISO_UNKNOWN) && (eIso1State != gIso1State[i32FdrNo])) 
                    {
                        
                        // When the feeder is swapped, logical Iso1 is reported as Iso_Type_2, and
                        // logical Iso2 below is reported as Iso_Type_1.
                        gIso1State[i32FdrNo] = eIso1State;
                        //Send Back Physical Iso (1 or 2)
                        if (gDpIsoSwapped[i32FdrNo] == false)
                        {
                            evtArgs = new IsolatorStateChangeEventArgs(i32FdrNo, eIso1State, Diagram_Wrapper.teIsoType.Iso_Type_1);
                        }
                        else
                        {
                            evtArgs = new IsolatorStateChangeEventArgs(i32FdrNo, eIso1State, Diagram_Wrapper.teIsoType.Iso_Type_2);
                        }
                        //Notify other classes about change state
                        if (OnIsolatorStateChanged != null) 
                        {
                            OnIsolatorStateChanged(evtArgs);
                        }
                    }

                    // This is independent of the Iso1 check, so one pass can raise zero, one or
                    // two isolator events for a feeder.
                    if ((eIso2State != teIsoState.ISO_UNKNOWN) && (eIso2State != gIso2State[i32FdrNo])) 
                    {
                        
                        gIso2State[i32FdrNo] = eIso2State;
                        //Send Back Physical Iso (1 or 2)
                        if (gDpIsoSwapped[i32FdrNo] == false)
                        {
                            evtArgs = new IsolatorStateChangeEventArgs(i32FdrNo, eIso2State, Diagram_Wrapper.teIsoType.Iso_Type_2);
                        }
                        else
                        {
                            evtArgs = new IsolatorStateChangeEventArgs(i32FdrNo, eIso2State, Diagram_Wrapper.teIsoType.Iso_Type_1);
                        }

                        //Notify other classes about change state
                        if (OnIsolatorStateChanged != null) 
                        {
                            OnIsolatorStateChanged(evtArgs);
                        }
                    }
                } 
            }
        }

        /// <summary>
        /// For each tie group, runs only the checks whose equipment is configured as present:
        /// coupler, CT1, CT2 and isolators. Absent equipment never has its records touched.
        /// </summary>
        private void ProcessBusbarGrpNodesState()
        {
            for (int i32TieGrpIndex = 0; i32TieGrpIndex < gDpMaxNoOfTieGrps; i32TieGrpIndex++) 
            {
                // Coupler, CT and isolator checks run in that fixed order, so their events for one
                // tie group arrive in the same order.
                if (gDpBbGrpNodesInfo[i32TieGrpIndex].boCbPresent == true)
                {
                    ProcessBusCouplerState(i32TieGrpIndex);
                }
                if (gDpBbGrpNodesInfo[i32TieGrpIndex].stCt1Info.boCtPresent == true)
                {
                    ProcessBusbarCtState(i32TieGrpIndex, gDpBbGrpNodesInfo[i32TieGrpIndex].stCt1Info.i32AscCt, 0, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_1, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
                }
                if (gDpBbGrpNodesInfo[i32TieGrpIndex].stCt2Info.boCtPresent == true)
                {
                    ProcessBusbarCtState(i32TieGrpIndex, gDpBbGrpNodesInfo[i32TieGrpIndex].stCt2Info.i32AscCt, 1, Diagram_Wrapper.teBbCtType.Bb_Ct_Type_2, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
                }
                // This covers both single and double groups. ProcessBusbarIsolatorState itself
                // distinguishes the two types.
                if (gDpBbGrpNodesInfo[i32TieGrpIndex].eIsoGrpType != teBbIsoGrpType.NoIsolatorPresent)
                {
                    ProcessBusbarIsolatorState(i32TieGrpIndex);
                }
            }
        }

        /// <summary>
        /// i32CtsDdbIndex selects the record offset from the CT base, i32CtIndex selects the cache
        /// slot (0 or 1), and eBbCtType is reported in the event. As with feeder CTs, a value is
        /// decoded only once per receipt.
        /// </summary>
        private void ProcessBusbarCtState(int i32TieGrpIndex, int i32CtsDdbIndex, int i32CtIndex, Diagram_Wrapper.teBbCtType eBbCtType, Measurement_Data_Database.MDDB measurementData)
        {
            
            teCtState eCtState = teCtState.CT_UNKNOWN;
            BusCtStateChangeEventArgs evtArgs;

            // Busbar CTs are not polled in three-box mode, so their cached states remain UNKNOWN.
            if (teP746Mode.Three_Box_Mode == gDpActiveP746Mode) 
            {
                return;
            }

            // Example: a CT configured with index 4 reads record 285 + 4 = 289.
            int i32DataIndex = (cCtStateRecordNo + i32CtsDdbIndex);
            if (measurementData.gDdbSigDb[i32DataIndex].eDataStatus != Measurement_Data_Database.teDataStatus.DATA_RECEIVED) 
            {
                return;
            }
            measurementData.gDdbSigDb[i32DataIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
            eCtState = GetCtState(measurementData.gDdbSigDb[i32DataIndex].boCellValue);
            // The cache starts as UNKNOWN and GetCtState never returns UNKNOWN, so the first
            // received value always raises an event.
            if (eCtState != gDpBbGrpNodesState[i32TieGrpIndex].gBusbarCtState[i32CtIndex]) 
            {
                gDpBbGrpNodesState[i32TieGrpIndex].gBusbarCtState[i32CtIndex] = eCtState;
                evtArgs = new BusCtStateChangeEventArgs((int)i32TieGrpIndex, eBbCtType, eCtState);
                if (OnBusbarCtStateChanged != null) 
                {
                    OnBusbarCtStateChanged(evtArgs);
                }
            }
        }

        /// <summary>
        /// Works out the record numbers from the group type and the tied-busbars value, then
        /// decodes one isolator (single group) or two (double group). It applies the group's
        /// physical swap and reports each known, changed state under Iso_Type_1 or Iso_Type_2.
        /// </summary>
        private void ProcessBusbarIsolatorState(int i32TieGrpIndex)
        {
            
            int i32RecNoIso1Alarm = 0;
            int i32RecNoIso1Closed = 0;
            int i32RecNoIso2Alarm = 0;
            int i32RecNoIso2Closed = 0;
            teIsoState eIso1State = teIsoState.ISO_UNKNOWN;
            teIsoState eIso2State = teIsoState.ISO_UNKNOWN;
            BusIsolatorStateChangeEventArgs evtArgs;
            bool boSendIso1StateChange = false;
            bool boSendIso2StateChange = false;

            // Any group type other than single or double leaves both send flags false, so nothing
            // is reported.
            if (teBbIsoGrpType.SingleIsolatorGrp == gDpBbGrpNodesInfo[i32TieGrpIndex].eIsoGrpType)
            {
                // Example: with eBusbarsTied as 1, the alarm is at 249 + 6 = 255 and the closed
                // flag at 256.
                i32RecNoIso1Alarm = cBusbarIsoStartRecord + ((int)gDpBbGrpNodesInfo[i32TieGrpIndex].eBusbarsTied * cIsoRecsPerTieGrp);
                i32RecNoIso1Closed = i32RecNoIso1Alarm + cIso1RecsClosedOffset;
                if (gDpActiveP746Mode == teP746Mode.Three_Box_Mode && Communication_Settings.ActiveCommunicationSettings.gActiveCommType == Communication_Settings.CommunicationType.ETHERNET)
                {
                    eIso1State = GetBusIsolatorState3BoxEthernet(i32RecNoIso1Alarm, i32RecNoIso1Closed);
                }
                else
                {
                    eIso1State = GetBusIsolatorState(i32RecNoIso1Alarm, i32RecNoIso1Closed, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
                }
                if (eIso1State != teIsoState.ISO_UNKNOWN)
                {
                    boSendIso1StateChange = true;
                }

                // A single group never reports Iso_Type_2, so its Iso2 cache stays UNKNOWN.
                boSendIso2StateChange = false;

            }
            else if (teBbIsoGrpType.DoubleIsolatorGrp == gDpBbGrpNodesInfo[i32TieGrpIndex].eIsoGrpType)
            {
                // Example: with eBusbarsTied as 1, Iso1 uses 257 and 258, and Iso2 uses 259 and
                // 260. These four records follow directly after the single group's pair in the
                // same six-record block.
                i32RecNoIso1Alarm = cBusbarIsoStartRecord + cIsoRecsPerBb + ((int)gDpBbGrpNodesInfo[i32TieGrpIndex].eBusbarsTied * cIsoRecsPerTieGrp);
                i32RecNoIso1Closed = i32RecNoIso1Alarm + cIso1RecsClosedOffset;
                // Iso2's alarm record is Iso1's closed record plus one, and its closed record is
                // one further on.
                i32RecNoIso2Alarm = i32RecNoIso1Closed + cIso2RecsClosedOffset;
                i32RecNoIso2Closed = i32RecNoIso2Alarm + cIso2RecsClosedOffset;
                
                if (gDpActiveP746Mode == teP746Mode.Three_Box_Mode && Communication_Settings.ActiveCommunicationSettings.gActiveCommType == Communication_Settings.CommunicationType.ETHERNET)
                {
                    eIso1State = GetBusIsolatorState3BoxEthernet(i32RecNoIso1Alarm, i32RecNoIso1Closed);
                    eIso2State = GetBusIsolatorState3BoxEthernet(i32RecNoIso2Alarm, i32RecNoIso2Closed);
                }
                else
                {
                    eIso1State = GetBusIsolatorState(i32RecNoIso1Alarm, i32RecNoIso1Closed, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
                    eIso2State = GetBusIsolatorState(i32RecNoIso2Alarm, i32RecNoIso2Closed, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
                }
                if (eIso1State != teIsoState.ISO_UNKNOWN)
                {
                    boSendIso1StateChange = true;
                }
                if (eIso2State != teIsoState.ISO_UNKNOWN)
                {
                    boSendIso2StateChange = true;
                }

                // The send flags are set before the swap and are swapped along with the states.
                // After the swap, Iso_Type_1 and Iso_Type_2 describe the physical isolators.
                if (gDpBbGrpNodesInfo[i32TieGrpIndex].boIsoSwapped == true)
                {
                    bool boTempSend = boSendIso1StateChange;
                    boSendIso1StateChange = boSendIso2StateChange;
                    boSendIso2StateChange = boTempSend;
                    teIsoState eTempIso;
                    eTempIso = eIso1State;
                    eIso1State = eIso2State;
                    eIso2State = eTempIso;
                }
            }


            // The send flag is checked first, so an UNKNOWN state can never overwrite a known
            // cached state.
            if (boSendIso1StateChange == true)
            {
                // The cache holds post-swap (physical) states. Changing the swap flag between
                // polls can therefore raise events even when the records themselves are unchanged.
                if (eIso1State != gDpBbGrpNodesState[i32TieGrpIndex].gBusbarIso1State)
                {
                gDpBbGrpNodesState[i32TieGrpIndex].gBusbarIso1State = eIso1State;
                evtArgs = new BusIsolatorStateChangeEventArgs((int)i32TieGrpIndex, eIso1State, Diagram_Wrapper.teIsoType.Iso_Type_1);
                if (OnBusbarIsolatorStateChanged != null) 
                {
                    OnBusbarIsolatorStateChanged(evtArgs);
                }
                }
            }

            
            // This is independent of Iso1, so a double group can report both isolators in one
            // pass.
            if (boSendIso2StateChange == true)
            {
                if (eIso2State != gDpBbGrpNodesState[i32TieGrpIndex].gBusbarIso2State)
                {
                    gDpBbGrpNodesState[i32TieGrpIndex].gBusbarIso2State = eIso2State;
                    evtArgs = new BusIsolatorStateChangeEventArgs((int)i32TieGrpIndex, eIso2State, Diagram_Wrapper.teIsoType.Iso_Type_2);
                    if (OnBusbarIsolatorStateChanged != null)
                    {
                        OnBusbarIsolatorStateChanged(evtArgs);
                    }
                }
            } 
        }
        
        /// <summary>
        /// Derives three record numbers from the tie group's tied-busbars value, decodes the
        /// coupler state either per phase or from phase A, and raises an event on a known change.
        /// </summary>
        private void ProcessBusCouplerState(int i32TieGrpIndex)
        {
            teBusCouplerState eBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;
            BusCouplerStateChangeEventArgs evtArgs;

            // Example: with eBusbarsTied as 2, the alarm is at 63 + 4 = 67, the closed flag at 68,
            // and the healthy flag at 75 + 2 = 77.
            int i32RecNoAlarmStatus = cBusCouplerAlarmStartRecord + (2 * (int)gDpBbGrpNodesInfo[i32TieGrpIndex].eBusbarsTied);
            int i32RecNoClosedStatus = i32RecNoAlarmStatus + 1;
            int i32RecNoHealthyStatus = cBusCouplerHealthyStartRecord + (int)gDpBbGrpNodesInfo[i32TieGrpIndex].eBusbarsTied;

            // The healthy record is passed in the ready position, so its flag decides the READY
            // and NOT_READY variants.
            if (gDpActiveP746Mode == teP746Mode.Three_Box_Mode && Communication_Settings.ActiveCommunicationSettings.gActiveCommType == Communication_Settings.CommunicationType.ETHERNET)
            {
                eBusCouplerState = GetBusCouplerState3BoxEthernet(i32RecNoAlarmStatus, i32RecNoClosedStatus, i32RecNoHealthyStatus);
            }
            else
            {
                eBusCouplerState = GetBusCouplerState(i32RecNoAlarmStatus, i32RecNoClosedStatus, i32RecNoHealthyStatus, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
            }
            
            
            // Ignoring UNKNOWN keeps the last good state when data is incomplete or phases
            // disagree on availability.
            if (eBusCouplerState != teBusCouplerState.BUS_COUPLER_UNKNOWN)
            {
                if (eBusCouplerState != gDpBbGrpNodesState[i32TieGrpIndex].gBusCouplerState)
                {
                    gDpBbGrpNodesState[i32TieGrpIndex].gBusCouplerState = eBusCouplerState;
                    evtArgs = new BusCouplerStateChangeEventArgs((int)i32TieGrpIndex, eBusCouplerState);
                    if (OnBusCouplerStateChanged != null) 
                    {
                        OnBusCouplerStateChanged(evtArgs);
                    }
                }
            }
        }
        
       




        #region Private_Methods


        /// <summary>
        /// Maps three decoded flags to a breaker state. The alarm flag wins outright. Otherwise the
        /// closed flag picks closed or open, and the third flag picks the plain or _UNHEALTHY
        /// variant. This overload never returns CB_UNKNOWN.
        /// </summary>
        private teCbState GetCbState(bool boCbAlarm, bool boCbClosed, bool boCbHealthy)
        {
            teCbState eCbState = teCbState.CB_UNKNOWN;
            
            // Example: alarm false, closed true, third flag false gives CB_CLOSED. The same inputs
            // with the third flag true give CB_CLOSED_UNHEALTHY.
            if (boCbAlarm == true) 
            {
                eCbState = teCbState.CB_ALARM;
            }
            else if (boCbHealthy == false)
            {
                if (boCbClosed == true) 
                {
                    eCbState = teCbState.CB_CLOSED;
                }
                else
                {
                    eCbState = teCbState.CB_OPEN;
                }
            }
            else
            {
                if (boCbClosed == true) 
                {
                    eCbState = teCbState.CB_CLOSED_UNHEALTHY;
                }
                else
                {
                    eCbState = teCbState.CB_OPEN_UNHEALTHY;
                }
            }

            return (eCbState);
        }

        /// <summary>
        /// Maps the single CT flag: true gives CT_ERROR and false gives CT_HEALTHY. It never
        /// returns UNKNOWN.
        /// </summary>
        private teCtState GetCtState(bool boCtState)
        {
            teCtState eCtState = teCtState.CT_UNKNOWN;
           
            if (boCtState == true)
            {
                eCtState = teCtState.CT_ERROR;
            }
            else
            {
                eCtState = teCtState.CT_HEALTHY;
            }

            return (eCtState);
        }

        /// <summary>
        /// Alarm takes priority over position. Alarm true gives ISO_ALARM whatever the closed flag
        /// says. Otherwise the closed flag gives ISO_CLOSED or ISO_OPEN. It never returns UNKNOWN.
        /// </summary>
        private teIsoState GetIsolatorState(bool boIsoAlarm, bool boIsoClosed)
        {
            teIsoState eIsoState = teIsoState.ISO_UNKNOWN;
            
            if (boIsoAlarm == true) 
            {
                eIsoState = teIsoState.ISO_ALARM;
            }
            else if (boIsoClosed == true)
            {
                eIsoState = teIsoState.ISO_CLOSED;
            }
            else
            {
                eIsoState = teIsoState.ISO_OPEN;
            }

            return (eIsoState);
        }

        /// <summary>
        /// Alarm wins outright. Otherwise the closed flag picks CLOSED or OPEN, and the ready flag
        /// picks READY or NOT_READY. Example: alarm false, ready false, closed true gives
        /// BUS_COUPLER_NOT_READY_CLOSED. It never returns UNKNOWN.
        /// </summary>
        private teBusCouplerState GetBusCouplerState(bool boAlarm, bool boReady, bool boClosed)
        {
            if (boAlarm == true)
            {
                return(teBusCouplerState.BUS_COUPLER_ALARM);
            }
            else
            {
                if (boClosed == true) 
                {
                    if (boReady == true)
                    {
                        return(teBusCouplerState.BUS_COUPLER_READY_CLOSED);
                    }
                    else 
                    {
                        return(teBusCouplerState.BUS_COUPLER_NOT_READY_CLOSED);
                    }
                }
                else
                {
                    if (boReady == true)
                    {
                        return(teBusCouplerState.BUS_COUPLER_READY_OPEN);
                    }
                    else 
                    {
                        return(teBusCouplerState.BUS_COUPLER_NOT_READY_OPEN);
                    }
                }
            }
        }

        

        /// <summary>
        /// Reads a breaker's record pair at i32CbRecIndex and i32CbRecIndex+1, plus its healthy
        /// record, from one phase database. It returns CB_UNKNOWN unless all three records are
        /// complete.
        /// </summary>
        private teCbState GetCbState(int i32CbRecIndex, int i32CbHealthyRecIndex, Measurement_Data_Database.MDDB measurementData)
        {
            teCbState eCbState = teCbState.CB_UNKNOWN;

            // The three records are consumed together, and only once all three have arrived. If
            // one is still pending, the other two keep DATA_RECEIVED until the next poll.
            if ((measurementData.gDdbSigDb[i32CbRecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                (measurementData.gDdbSigDb[(i32CbRecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                (measurementData.gDdbSigDb[i32CbHealthyRecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED))
            {

                measurementData.gDdbSigDb[i32CbRecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                measurementData.gDdbSigDb[(i32CbRecIndex + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                measurementData.gDdbSigDb[i32CbHealthyRecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
            
            }
            // This also holds on later polls while nothing new has arrived, so the last values are
            // decoded again. If one record is DATA_RECEIVED and another DATA_UPDATED_IN_HMI, the
            // result is CB_UNKNOWN.
            if ((measurementData.gDdbSigDb[i32CbRecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                (measurementData.gDdbSigDb[(i32CbRecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                (measurementData.gDdbSigDb[i32CbHealthyRecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI))
            {
        
                bool boCbAlarm = measurementData.gDdbSigDb[i32CbRecIndex].boCellValue; //Cb Alarm or Cb Unhealthy
                bool boCbClosed = measurementData.gDdbSigDb[(i32CbRecIndex + 1)].boCellValue; //Cb Closed
                bool boCbHealthy = measurementData.gDdbSigDb[i32CbHealthyRecIndex].boCellValue; //Cb Healthy

                eCbState = GetCbState(boCbAlarm, boCbClosed, boCbHealthy);
            }

            return (eCbState);
        }

        /// <summary>
        /// Follows the same all-or-nothing pattern as the breaker reader, over three separate
        /// record numbers instead of a pair. It returns BUS_COUPLER_UNKNOWN when the group is
        /// incomplete.
        /// </summary>
        private teBusCouplerState GetBusCouplerState(int i32RecNoAlarm, int i32RecNoClosed, int i32RecNoReady, Measurement_Data_Database.MDDB measurementData)
        {
            teBusCouplerState eBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;
                        
            // Records are marked as consumed only after all three have arrived.
            if ((measurementData.gDdbSigDb[i32RecNoAlarm].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                (measurementData.gDdbSigDb[i32RecNoClosed].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                (measurementData.gDdbSigDb[i32RecNoReady].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED))
            {

                measurementData.gDdbSigDb[i32RecNoAlarm].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                measurementData.gDdbSigDb[i32RecNoClosed].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                measurementData.gDdbSigDb[i32RecNoReady].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
            }
            
            if ((measurementData.gDdbSigDb[i32RecNoAlarm].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                (measurementData.gDdbSigDb[i32RecNoClosed].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                (measurementData.gDdbSigDb[i32RecNoReady].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI))
            {
                
                bool boAlarm = measurementData.gDdbSigDb[i32RecNoAlarm].boCellValue; //Alarm
                bool boClosed = measurementData.gDdbSigDb[i32RecNoClosed].boCellValue; //Closed
                bool boReady = measurementData.gDdbSigDb[i32RecNoReady].boCellValue; //Ready

                // The arguments are passed in alarm, ready, closed order to match the boolean
                // overload's parameters, not the order the records were read.
                eBusCouplerState = GetBusCouplerState(boAlarm, boReady, boClosed);
            }

            return (eBusCouplerState);
        }

        /// <summary>
        /// This is the two-record variant of the same pattern and is used for busbar isolators. It
        /// returns ISO_UNKNOWN unless both the alarm and closed records are complete.
        /// </summary>
        private teIsoState GetBusIsolatorState(int i32RecNoAlarm, int i32RecNoClosed, Measurement_Data_Database.MDDB measurementData)
        {
            teIsoState eBusIsolatorState = teIsoState.ISO_UNKNOWN;
                        
            if ((measurementData.gDdbSigDb[i32RecNoAlarm].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                (measurementData.gDdbSigDb[i32RecNoClosed].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED))
            {

                measurementData.gDdbSigDb[i32RecNoAlarm].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                measurementData.gDdbSigDb[i32RecNoClosed].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;    
            }
            
            // A record pair that is still consumed decodes again on every poll, and the caller's
            // cache check prevents a repeated event.
            if ((measurementData.gDdbSigDb[i32RecNoAlarm].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                (measurementData.gDdbSigDb[i32RecNoClosed].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI))
            {

                bool boAlarm = measurementData.gDdbSigDb[i32RecNoAlarm].boCellValue; //Alarm
                bool boClosed = measurementData.gDdbSigDb[i32RecNoClosed].boCellValue; //Closed
               
                eBusIsolatorState = GetIsolatorState(boAlarm, boClosed);
            }
            
            return (eBusIsolatorState);
        }

        /// <summary>
        /// Decodes the isolator from each connected phase's database, then votes. Every connected
        /// phase must give a known result. If they all agree, that state is returned. If any known
        /// results differ, ISO_ALARM is returned. If any connected phase is unknown, ISO_UNKNOWN is
        /// returned.
        /// </summary>
        private teIsoState GetBusIsolatorState3BoxEthernet(int i32RecNoAlarm, int i32RecNoClosed)
        {
            teIsoState eBusIsolatorStateA = teIsoState.ISO_UNKNOWN;
            teIsoState eBusIsolatorStateB = teIsoState.ISO_UNKNOWN;
            teIsoState eBusIsolatorStateC = teIsoState.ISO_UNKNOWN;
            teIsoState eBusIsolatorState = teIsoState.ISO_UNKNOWN;

            // A disconnected phase is never read, so its records keep whatever status they had.
            if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
            {
                eBusIsolatorStateA = GetBusIsolatorState(i32RecNoAlarm, i32RecNoClosed, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
            }

            if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
            {
                eBusIsolatorStateB = GetBusIsolatorState(i32RecNoAlarm, i32RecNoClosed, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_B));
            }

            if (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true)
            {
                eBusIsolatorStateC = GetBusIsolatorState(i32RecNoAlarm, i32RecNoClosed, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_C));
            }

            // If no phase produced a known state, the result stays UNKNOWN and the branch
            // selection below is skipped.
            if ((eBusIsolatorStateA != teIsoState.ISO_UNKNOWN) || (eBusIsolatorStateB != teIsoState.ISO_UNKNOWN) || (eBusIsolatorStateC != teIsoState.ISO_UNKNOWN))
            {
                // The connection combinations are tested from most phases to fewest. When all
                // three are connected, this first branch handles them and the pair branches are
                // not reached.
                if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eBusIsolatorStateA == teIsoState.ISO_UNKNOWN) || (eBusIsolatorStateB == teIsoState.ISO_UNKNOWN) || (eBusIsolatorStateC == teIsoState.ISO_UNKNOWN))
                    {
                        eBusIsolatorState = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if ((eBusIsolatorStateA == eBusIsolatorStateB) && (eBusIsolatorStateA == eBusIsolatorStateC))
                        {
                            eBusIsolatorState = eBusIsolatorStateA;
                        }
                        else
                        {
                            eBusIsolatorState = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true))
                {
                    // Example: A and B connected with A closed and B open gives ISO_ALARM. A
                    // closed with B unknown gives ISO_UNKNOWN.
                    if ((eBusIsolatorStateA == teIsoState.ISO_UNKNOWN) || (eBusIsolatorStateB == teIsoState.ISO_UNKNOWN)) 
                    {
                        eBusIsolatorState = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eBusIsolatorStateA == eBusIsolatorStateB)
                        {
                            eBusIsolatorState = eBusIsolatorStateA;
                        }
                        else
                        {
                            eBusIsolatorState = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    // The A and C branch works like the A and B branch above.
                    if ((eBusIsolatorStateA == teIsoState.ISO_UNKNOWN) || (eBusIsolatorStateC == teIsoState.ISO_UNKNOWN)) 
                    {
                        eBusIsolatorState = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eBusIsolatorStateA == eBusIsolatorStateC)
                        {
                            eBusIsolatorState = eBusIsolatorStateA;
                        }
                        else
                        {
                            eBusIsolatorState = teIsoState.ISO_ALARM;
                        }
                    }

                }
                else if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
                {
                    // When only A is connected, its value is used unchanged.
                    eBusIsolatorState = eBusIsolatorStateA;
                }
                else if ((Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eBusIsolatorStateB == teIsoState.ISO_UNKNOWN) || (eBusIsolatorStateC == teIsoState.ISO_UNKNOWN)) 
                    {
                        eBusIsolatorState = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eBusIsolatorStateB == eBusIsolatorStateC)
                        {
                            eBusIsolatorState = eBusIsolatorStateB;
                        }
                        else
                        {
                            eBusIsolatorState = teIsoState.ISO_ALARM;
                        }
                    }

                }
                else if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
                {
                    eBusIsolatorState = eBusIsolatorStateB;
                }
                else
                {
                    // This is reached only when C alone is connected. The outer check ensures C's
                    // state is known here.
                    eBusIsolatorState = eBusIsolatorStateC;
                }
                
                
            }

            return (eBusIsolatorState);
        }

        /// <summary>
        /// Decodes the coupler per connected phase and votes using the same rules as the busbar
        /// isolator voter. Any disagreement between known phases becomes BUS_COUPLER_ALARM, and an
        /// unknown connected phase makes the result BUS_COUPLER_UNKNOWN.
        /// </summary>
        private teBusCouplerState GetBusCouplerState3BoxEthernet(int i32RecNoAlarm, int i32RecNoClosed, int i32RecNoReady)
        {
            teBusCouplerState eBusCouplerStateA = teBusCouplerState.BUS_COUPLER_UNKNOWN;
            teBusCouplerState eBusCouplerStateB = teBusCouplerState.BUS_COUPLER_UNKNOWN;
            teBusCouplerState eBusCouplerStateC = teBusCouplerState.BUS_COUPLER_UNKNOWN;
            teBusCouplerState eBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;

            if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
            {
                eBusCouplerStateA = GetBusCouplerState(i32RecNoAlarm, i32RecNoClosed, i32RecNoReady, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
            }

            if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
            {
                eBusCouplerStateB = GetBusCouplerState(i32RecNoAlarm, i32RecNoClosed, i32RecNoReady, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_B));
            }

            if (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true)
            {
                eBusCouplerStateC = GetBusCouplerState(i32RecNoAlarm, i32RecNoClosed, i32RecNoReady, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_C));
            }
           
            // With no connected phase giving a known state, BUS_COUPLER_UNKNOWN is returned and
            // the caller keeps its cached state.
            if ((eBusCouplerStateA != teBusCouplerState.BUS_COUPLER_UNKNOWN) || (eBusCouplerStateB != teBusCouplerState.BUS_COUPLER_UNKNOWN) || (eBusCouplerStateC != teBusCouplerState.BUS_COUPLER_UNKNOWN))
            {
                if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eBusCouplerStateA == teBusCouplerState.BUS_COUPLER_UNKNOWN) || (eBusCouplerStateB == teBusCouplerState.BUS_COUPLER_UNKNOWN) || (eBusCouplerStateC == teBusCouplerState.BUS_COUPLER_UNKNOWN))
                    {
                        eBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;
                    }
                    else
                    {
                        if ((eBusCouplerStateA == eBusCouplerStateB) && (eBusCouplerStateA == eBusCouplerStateC))
                        {
                            eBusCouplerState = eBusCouplerStateA;
                        }
                        else
                        {
                            eBusCouplerState = teBusCouplerState.BUS_COUPLER_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)) 
                {
                    if ((eBusCouplerStateA == teBusCouplerState.BUS_COUPLER_UNKNOWN) || (eBusCouplerStateB == teBusCouplerState.BUS_COUPLER_UNKNOWN))
                    {
                        eBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;
                    }
                    else
                    {
                        if (eBusCouplerStateA == eBusCouplerStateB)
                        {
                            eBusCouplerState = eBusCouplerStateA;
                        }
                        else
                        {
                            eBusCouplerState = teBusCouplerState.BUS_COUPLER_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true)) 
                {
                    if ((eBusCouplerStateA == teBusCouplerState.BUS_COUPLER_UNKNOWN) || (eBusCouplerStateC == teBusCouplerState.BUS_COUPLER_UNKNOWN))
                    {
                        eBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;
                    }
                    else
                    {
                        if (eBusCouplerStateA == eBusCouplerStateC)
                        {
                            eBusCouplerState = eBusCouplerStateA;
                        }
                        else
                        {
                            eBusCouplerState = teBusCouplerState.BUS_COUPLER_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) 
                {
                    eBusCouplerState = eBusCouplerStateA;
                }
                else if ((Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eBusCouplerStateB == teBusCouplerState.BUS_COUPLER_UNKNOWN) || (eBusCouplerStateC == teBusCouplerState.BUS_COUPLER_UNKNOWN))
                    {
                        eBusCouplerState = teBusCouplerState.BUS_COUPLER_UNKNOWN;
                    }
                    else
                    {
                        if (eBusCouplerStateB == eBusCouplerStateC)
                        {
                            eBusCouplerState = eBusCouplerStateB;
                        }
                        else
                        {
                            eBusCouplerState = teBusCouplerState.BUS_COUPLER_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
                {
                    eBusCouplerState = eBusCouplerStateB;
                }
                else
                {
                    eBusCouplerState = eBusCouplerStateC;
                }
            }

            return (eBusCouplerState);
        }

        /// <summary>
        /// Votes the breaker state across the connected phase databases. Each phase's records are
        /// consumed by GetCbState separately. A disagreement between known phases is reported as
        /// CB_ALARM even if each phase on its own is healthy.
        /// </summary>
        private teCbState GetCbState3BoxEthernet(int i32CbRecIndex, int i32CbHealthyRecIndex)
        {
            teCbState eCbStateA = teCbState.CB_UNKNOWN;
            teCbState eCbStateB = teCbState.CB_UNKNOWN;
            teCbState eCbStateC = teCbState.CB_UNKNOWN;
            teCbState eCbState = teCbState.CB_UNKNOWN;

            if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
            {
                eCbStateA = GetCbState(i32CbRecIndex, i32CbHealthyRecIndex, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A));
            }

            if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
            {
                eCbStateB = GetCbState(i32CbRecIndex, i32CbHealthyRecIndex, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_B));
            }

            if (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true)
            {
                eCbStateC = GetCbState(i32CbRecIndex, i32CbHealthyRecIndex, Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_C));
            }

            // Example: all three phases connected, with A and B CB_CLOSED and C CB_OPEN, gives
            // CB_ALARM. If C were still CB_UNKNOWN instead, the result would be CB_UNKNOWN.
            if ((eCbStateA != teCbState.CB_UNKNOWN) || (eCbStateB != teCbState.CB_UNKNOWN) || (eCbStateC != teCbState.CB_UNKNOWN))
            {
                if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eCbStateA == teCbState.CB_UNKNOWN) || (eCbStateB == teCbState.CB_UNKNOWN) || (eCbStateC == teCbState.CB_UNKNOWN))
                    {
                        eCbState = teCbState.CB_UNKNOWN;
                    }
                    else
                    {
                        // This requires exact equality. For example, CB_CLOSED against
                        // CB_CLOSED_UNHEALTHY counts as disagreement and produces CB_ALARM.
                        if ((eCbStateA == eCbStateB) && (eCbStateA == eCbStateC))
                        {
                            eCbState = eCbStateA;
                        }
                        else
                        {
                            eCbState = teCbState.CB_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true))
                {
                    if ((eCbStateA == teCbState.CB_UNKNOWN) || (eCbStateB == teCbState.CB_UNKNOWN))
                    {
                        eCbState = teCbState.CB_UNKNOWN;
                    }
                    else
                    {
                        if (eCbStateA == eCbStateB)
                        {
                            eCbState = eCbStateA;
                        }
                        else
                        {
                            eCbState = teCbState.CB_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eCbStateA == teCbState.CB_UNKNOWN) || (eCbStateC == teCbState.CB_UNKNOWN))
                    {
                        eCbState = teCbState.CB_UNKNOWN;
                    }
                    else
                    {
                        if (eCbStateA == eCbStateC)
                        {
                            eCbState = eCbStateA;
                        }
                        else
                        {
                            eCbState = teCbState.CB_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
                {
                    // With only A connected, A's result is returned even if it is CB_UNKNOWN,
                    // which keeps the caller from reporting anything.
                    eCbState = eCbStateA;
                }
                else if ((Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eCbStateB == teCbState.CB_UNKNOWN) || (eCbStateC == teCbState.CB_UNKNOWN))
                    {
                        eCbState = teCbState.CB_UNKNOWN;
                    }
                    else
                    {
                        if (eCbStateB == eCbStateC)
                        {
                            eCbState = eCbStateB;
                        }
                        else
                        {
                            eCbState = teCbState.CB_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
                {
                    eCbState = eCbStateB;
                }
                else
                {
                    eCbState = eCbStateC;
                }
            }

            return (eCbState);
        }

        /// <summary>
        /// Decodes both isolators from each connected phase, consuming all four of that phase's
        /// records together. It then votes Iso1 and Iso2 independently. A ref argument is written
        /// only when at least one phase gave a known state for that isolator, so otherwise the
        /// caller's initial value is kept.
        /// </summary>
        private void GetIsolatorState3BoxEthernet(int i32Iso1RecIndex, int i32Iso2RecIndex, ref teIsoState eIso1State, ref teIsoState eIso2State)
        {
            teIsoState eIso1StateA = teIsoState.ISO_UNKNOWN;
            teIsoState eIso1StateB = teIsoState.ISO_UNKNOWN;
            teIsoState eIso1StateC = teIsoState.ISO_UNKNOWN;
            teIsoState eIso2StateA = teIsoState.ISO_UNKNOWN;
            teIsoState eIso2StateB = teIsoState.ISO_UNKNOWN;
            teIsoState eIso2StateC = teIsoState.ISO_UNKNOWN;
            
            // All three phase blocks follow the same pattern. Records are marked only once all
            // four have arrived, and are decoded while all four are marked.
            if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
            {
                Measurement_Data_Database.MDDB measurementData = Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_A);

                // A phase missing any of its four records leaves both of its isolator states
                // UNKNOWN. That can turn the vote to UNKNOWN when the phase is connected.
                if ((measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED))
                {

                    measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;

                }
                // The alarm flag is read at each index and the closed flag at the index plus one,
                // as in the phase A path of ProcessIsolatorState.
                if ((measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI))
                {

                    bool boCbAlarm_Iso1 = measurementData.gDdbSigDb[i32Iso1RecIndex].boCellValue; //Iso Alarm or Iso Unhealthy
                    bool boCbClosed_Iso1 = measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].boCellValue; //Iso Closed
                    bool boCbAlarm_Iso2 = measurementData.gDdbSigDb[i32Iso2RecIndex].boCellValue; //Iso Alarm or Iso Unhealthy
                    bool boCbClosed_Iso2 = measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].boCellValue; //Iso Closed

                    eIso1StateA = GetIsolatorState(boCbAlarm_Iso1, boCbClosed_Iso1);
                    eIso2StateA = GetIsolatorState(boCbAlarm_Iso2, boCbClosed_Iso2);
                }
            }
            // Phase B reads the same record numbers, but from its own database.
            if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
            {
                Measurement_Data_Database.MDDB measurementData = Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_B);

                if ((measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED))
                {

                    measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;

                }
                if ((measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI))
                {

                    bool boCbAlarm_Iso1 = measurementData.gDdbSigDb[i32Iso1RecIndex].boCellValue; //Iso Alarm or Iso Unhealthy
                    bool boCbClosed_Iso1 = measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].boCellValue; //Iso Closed
                    bool boCbAlarm_Iso2 = measurementData.gDdbSigDb[i32Iso2RecIndex].boCellValue; //Iso Alarm or Iso Unhealthy
                    bool boCbClosed_Iso2 = measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].boCellValue; //Iso Closed

                    eIso1StateB = GetIsolatorState(boCbAlarm_Iso1, boCbClosed_Iso1);
                    eIso2StateB = GetIsolatorState(boCbAlarm_Iso2, boCbClosed_Iso2);
                }
            }
            // Phase C is handled the same way, so the three phases' record statuses are tracked
            // independently.
            if (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true)
            {
                Measurement_Data_Database.MDDB measurementData = Measurement_Data_Database.MDDB.GetInstance(Globals.tePhase.Phase_C);

                if ((measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED) &&
                    (measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_RECEIVED))
                {

                    measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;
                    measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus = Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI;

                }
                if ((measurementData.gDdbSigDb[i32Iso1RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[i32Iso2RecIndex].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI) &&
                    (measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].eDataStatus == Measurement_Data_Database.teDataStatus.DATA_UPDATED_IN_HMI))
                {

                    bool boCbAlarm_Iso1 = measurementData.gDdbSigDb[i32Iso1RecIndex].boCellValue; //Iso Alarm or Iso Unhealthy
                    bool boCbClosed_Iso1 = measurementData.gDdbSigDb[(i32Iso1RecIndex + 1)].boCellValue; //Iso Closed
                    bool boCbAlarm_Iso2 = measurementData.gDdbSigDb[i32Iso2RecIndex].boCellValue; //Iso Alarm or Iso Unhealthy
                    bool boCbClosed_Iso2 = measurementData.gDdbSigDb[(i32Iso2RecIndex + 1)].boCellValue; //Iso Closed

                    eIso1StateC = GetIsolatorState(boCbAlarm_Iso1, boCbClosed_Iso1);
                    eIso2StateC = GetIsolatorState(boCbAlarm_Iso2, boCbClosed_Iso2);
                }
            }

            // The Iso1 vote follows the same connection order and agreement rules as the other
            // voters.
            if ((eIso1StateA != teIsoState.ISO_UNKNOWN) || (eIso1StateB != teIsoState.ISO_UNKNOWN) || (eIso1StateC != teIsoState.ISO_UNKNOWN))
            {
                if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    // Example: all phases connected, with A and B ISO_CLOSED and C ISO_ALARM,
                    // gives ISO_ALARM through disagreement.
                    if ((eIso1StateA == teIsoState.ISO_UNKNOWN) || (eIso1StateB == teIsoState.ISO_UNKNOWN) || (eIso1StateC == teIsoState.ISO_UNKNOWN))
                    {
                        eIso1State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if ((eIso1StateA == eIso1StateB) && (eIso1StateA == eIso1StateC))
                        {
                            eIso1State = eIso1StateA;
                        }
                        else
                        {
                            eIso1State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true))
                {
                    if ((eIso1StateA == teIsoState.ISO_UNKNOWN) || (eIso1StateB == teIsoState.ISO_UNKNOWN))
                    {
                        eIso1State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eIso1StateA == eIso1StateB)
                        {
                            eIso1State = eIso1StateA;
                        }
                        else
                        {
                            eIso1State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eIso1StateA == teIsoState.ISO_UNKNOWN) || (eIso1StateC == teIsoState.ISO_UNKNOWN))
                    {
                        eIso1State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eIso1StateA == eIso1StateC)
                        {
                            eIso1State = eIso1StateA;
                        }
                        else
                        {
                            eIso1State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
                {
                    // When A is the only connected phase, its Iso1 result is used as is.
                    eIso1State = eIso1StateA;
                }
                else if ((Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eIso1StateB == teIsoState.ISO_UNKNOWN) || (eIso1StateC == teIsoState.ISO_UNKNOWN))
                    {
                        eIso1State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eIso1StateB == eIso1StateC)
                        {
                            eIso1State = eIso1StateB;
                        }
                        else
                        {
                            eIso1State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
                {
                    eIso1State = eIso1StateB;
                }
                else
                {
                    // This is reached only when C alone is connected, and the outer check ensures
                    // C's Iso1 state is known.
                    eIso1State = eIso1StateC;
                }


            }

            // The Iso2 vote is separate from Iso1. One isolator can therefore resolve while the
            // other stays UNKNOWN, and only the resolved one is reported.
            if ((eIso2StateA != teIsoState.ISO_UNKNOWN) || (eIso2StateB != teIsoState.ISO_UNKNOWN) || (eIso2StateC != teIsoState.ISO_UNKNOWN))
            {
                if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eIso2StateA == teIsoState.ISO_UNKNOWN) || (eIso2StateB == teIsoState.ISO_UNKNOWN) || (eIso2StateC == teIsoState.ISO_UNKNOWN))
                    {
                        eIso2State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if ((eIso2StateA == eIso2StateB) && (eIso2StateA == eIso2StateC))
                        {
                            eIso2State = eIso2StateA;
                        }
                        else
                        {
                            eIso2State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true))
                {
                    if ((eIso2StateA == teIsoState.ISO_UNKNOWN) || (eIso2StateB == teIsoState.ISO_UNKNOWN))
                    {
                        eIso2State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eIso2StateA == eIso2StateB)
                        {
                            eIso2State = eIso2StateA;
                        }
                        else
                        {
                            eIso2State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if ((Communication_Settings.Communication.gP746PhaseAConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eIso2StateA == teIsoState.ISO_UNKNOWN) || (eIso2StateC == teIsoState.ISO_UNKNOWN))
                    {
                        eIso2State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eIso2StateA == eIso2StateC)
                        {
                            eIso2State = eIso2StateA;
                        }
                        else
                        {
                            eIso2State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseAConnectionStatus == true)
                {
                    eIso2State = eIso2StateA;
                }
                else if ((Communication_Settings.Communication.gP746PhaseBConnectionStatus == true) && (Communication_Settings.Communication.gP746PhaseCConnectionStatus == true))
                {
                    if ((eIso2StateB == teIsoState.ISO_UNKNOWN) || (eIso2StateC == teIsoState.ISO_UNKNOWN))
                    {
                        eIso2State = teIsoState.ISO_UNKNOWN;
                    }
                    else
                    {
                        if (eIso2StateB == eIso2StateC)
                        {
                            eIso2State = eIso2StateB;
                        }
                        else
                        {
                            eIso2State = teIsoState.ISO_ALARM;
                        }
                    }
                }
                else if (Communication_Settings.Communication.gP746PhaseBConnectionStatus == true)
                {
                    eIso2State = eIso2StateB;
                }
                else
                {
                    eIso2State = eIso2StateC;
                }
            }
        }
        #endregion

     }
}
