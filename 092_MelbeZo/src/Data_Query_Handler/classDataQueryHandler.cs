/*
 * Polls a P746 device over the shared courier link and copies its analogue readings and DDB signal
 * states into a measurement database for each phase. InitDataQueryHandler must run first. It fixes
 * the feeder and tie-group limits from the IED and mode, records which feeders and tie groups are
 * in use, and precomputes compact lists of menu cell locations, so each poll asks only for the
 * feeders in use. StartPollingThread then runs PollThread on its own thread. In three-box mode
 * over Ethernet it cycles through the phase devices that were connected when it started; otherwise
 * it polls the phase A device alone. Each pass runs a fixed sequence of queries and checks the
 * shared courier error count after every group, giving up on the pass once five errors have been
 * counted in a row.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using MelbeZo.Globals;
using MelbeZo.Communication_Settings;
using Measurement_Data_Database;

namespace Data_Query_Handler
{
    /// <summary>
    /// Holds the configuration built by InitDataQueryHandler and the per-phase target (database
    /// instance, device address and voltage cell list) that PollThread switches before each pass.
    /// Every query method reads these fields, so they must be set before any query runs.
    /// </summary>
    public class classDataQueryHandler
    {
        // To store the active P746 Mode (ONE_BOX_MODE or THREE_BOX_MODE).
        private teP746Mode gDqActiveP746Mode;

        // To store the active IED (P746_2M_IED, P746_1M_IED, or P746_1K_IED).
        private teIED gDqActiveIED;

        // To store the maximum number of feeders depending on the IED.
        private int gDqMaxNoOfFeeders;

        // To store the maximum number of Tie Group present in the model.
        private int gDqMaxNoOfTieGrps;

        //To store the menu locations for all feeders of the network design  
        //loaded from  "DevConfg_252_0_4.ini" CT PRIMARY. 
        private ushort[] gCtPrimaryMenuLocList;

        //For one box mode.
        //To store the menu locations for all feeders of the network design  
        //loaded from  "DevConfg_252_0_4.ini" - FDR BOX_1 tp BOX_4. 
        private ushort[] gOneBoxFdrMenuLocList;

        //For three box mode.
        //To store the menu locations for all feeders of the network design  
        //loaded from  "DevConfg_252_0_4.ini" - FDR BOX_3. 
        private ushort[] gThreeBoxFdrMenuLocList;

        //To store the menu locations of zone 1 and zone 2 status.    
        private ushort[] gZone1BiasAndDiffMenuLocList;
        /// <summary>
        /// Zone 3 and zone 4 lists are always filled, but QueryZonePhaseValues reads them only when
        /// the IED supports four zones. The check-zone list takes its cells from a different table
        /// when the IED is P746_1K.
        /// </summary>
        private ushort[] gZone2BiasAndDiffMenuLocList;
        private ushort[] gZone3BiasAndDiffMenuLocList;
        private ushort[] gZone4BiasAndDiffMenuLocList;
        private ushort[] gZoneCzBiasAndDiffMenuLocList;

        //Menu locations for per zone one phase voltages (Current hardware 
        //contains 4 voltage T/F. 1 for each zone).
        private ushort[] gZoneVoltsMenuLocList;
        /// <summary>
        /// One four-cell list per phase, each built at init from that phase device's zone type.
        /// PollThread copies the matching one into gZoneVoltsMenuLocList before polling that phase.
        /// </summary>
        private ushort[] gZoneVoltsMenuLocListPhaseA;
        private ushort[] gZoneVoltsMenuLocListPhaseB;
        private ushort[] gZoneVoltsMenuLocListPhaseC;

        // No of asc feeders only (used for CT PRIMARY, FDR BOX_1, FDR BOX_2 and FDR BOX_3)
        private ushort gNoOfAscFdr;

        // to store CT primary values for different feeders
        private float[] gCtPrimaryValues;

        // storing list of asc feeder for each index
        private bool[] gDqAscFdrList;

        // Secondary data for asc tir feeder
        private bool[] gDqAscTieGroupsList;

        // Tie group nodes information
        private tstBbGrpNodesInfo[] gDqBbGrpNodesInfo;

        /// <summary>
        /// Static, so it is shared by all instances. Each call to StartPollingThread overwrites it,
        /// and StopPollingThread acts only on the thread stored last.
        /// </summary>
        private static Thread gPollDataThread;

        // Reference object to measurement ata base.
        private MDDB gMeasurementData;
        /// <summary>
        /// The courier address of the device being polled now. Every cell and DDB request in this
        /// class uses it, and PollThread changes it when it moves to another phase.
        /// </summary>
        private byte gDeviceAddress;
        /// <summary>
        /// Counts comm errors seen in a row by CheckCommErr. It is public and is reset whenever a
        /// phase connection is (re)established, so a count left over from one phase does not carry
        /// into the next.
        /// </summary>
        public int i32CommErrCnt;
        /// <summary>
        /// Raised once CheckCommErr reaches five errors in a row, and cleared together with the
        /// counter when polling of a phase starts.
        /// </summary>
        public bool gCommErrDetected;

        //---------------------------public methods------------------------
        public classDataQueryHandler()
        {
        }

        /// <summary>
        /// Counts the feeders flagged in use. The count sizes every compact menu list, so it must
        /// be taken after InitDataQueryHandler has also marked the feeders that carry tie-group
        /// CTs. Example: flags {true, false, true, true} give 3.
        /// </summary>
        private void CalculateNoOfAscFdr()
        {
            gNoOfAscFdr = 0;
            for (int i = 0; i < gDqAscFdrList.Length; i++)
            {
                if (gDqAscFdrList[i])
                {
                    gNoOfAscFdr++;
                }
            }
        }

        /// <summary>
        /// Packs the CT primary cell of each feeder in use, in rising feeder order. Example: with
        /// feeders 0 and 2 in use the list is CT_PRIMARY[0], CT_PRIMARY[2]. QueryCtPrimaryValues
        /// relies on this same order to send each result back to its feeder.
        /// </summary>
        private void BuildCtPrimaryMenuLocList()
        {
            gCtPrimaryMenuLocList = new ushort[gNoOfAscFdr];
            int cnt = 0;
            for (int i = 0; i < gDqAscFdrList.Length; i++)
            {
                if (gDqAscFdrList[i])
                {
                    gCtPrimaryMenuLocList[cnt++] = CELL_REF.CT_PRIMARY[i];
                }
            }
        }

        private void BuildOneBoxModeFeederValuesMenuLocList()
        {
            // FDR_1_BOX holds four consecutive cells per feeder, so feeder i owns entries 4i to
            // 4i+3. Example: feeder 2 contributes entries 8, 9, 10 and 11. The packed list keeps
            // the four cells of each feeder together, in feeder order.
            gOneBoxFdrMenuLocList = new ushort[gNoOfAscFdr * 4]; //4 MenuReferences for 1 feeder.
            int cnt = 0;
            for (int i = 0; i < gDqAscFdrList.Length; i++)
            {
                if (gDqAscFdrList[i])
                {
                    gOneBoxFdrMenuLocList[cnt++] = CELL_REF.FDR_1_BOX[i * 4];
                    gOneBoxFdrMenuLocList[cnt++] = CELL_REF.FDR_1_BOX[i * 4 + 1];
                    gOneBoxFdrMenuLocList[cnt++] = CELL_REF.FDR_1_BOX[i * 4 + 2];
                    gOneBoxFdrMenuLocList[cnt++] = CELL_REF.FDR_1_BOX[i * 4 + 3];
                }
            }
        }

        /// <summary>
        /// In three-box mode each feeder has a single cell in FEEDER_3_BOX, so the packed list has
        /// exactly one entry per feeder in use.
        /// </summary>
        private void BuildThreeBoxModeFeederValuesMenuLocList()
        {
            gThreeBoxFdrMenuLocList = new ushort[gNoOfAscFdr];
            int cnt = 0;
            for (int i = 0; i < gDqAscFdrList.Length; i++)
            {
                if (gDqAscFdrList[i])
                {
                    gThreeBoxFdrMenuLocList[cnt++] = CELL_REF.FEEDER_3_BOX[i];
                }
            }
        }

        private void BuildZonePhaseCurrentValuesMenuLocList()
        {
            // Each zone block is six cells long, and QueryZonePhaseValues writes the six results
            // to six consecutive analogue fields starting at that zone's IA_BIAS field.
            gZone1BiasAndDiffMenuLocList = new ushort[6];
            gZone2BiasAndDiffMenuLocList = new ushort[6];
            gZone3BiasAndDiffMenuLocList = new ushort[6];
            gZone4BiasAndDiffMenuLocList = new ushort[6];
            for (int i = 0; i < 6; i++)
            {
                gZone1BiasAndDiffMenuLocList[i] = CELL_REF.ZONE_1_DIFF_AND_BIAS[i];
                gZone2BiasAndDiffMenuLocList[i] = CELL_REF.ZONE_2_DIFF_AND_BIAS[i];
                gZone3BiasAndDiffMenuLocList[i] = CELL_REF.ZONE_3_DIFF_AND_BIAS[i];
                gZone4BiasAndDiffMenuLocList[i] = CELL_REF.ZONE_4_DIFF_AND_BIAS[i];
            }

            gZoneCzBiasAndDiffMenuLocList = new ushort[6];
            for (int i = 0; i < 6; i++)
            {
                // The check-zone cells come from the P746_1K table only when the active IED is
                // P746_1K; every other IED uses the general table.
                if (MelbeZo.Globals.teIED.P746_1K_IED == gDqActiveIED)
                {
                    gZoneCzBiasAndDiffMenuLocList[i] = CELL_REF.ZONE_CZ_DIFF_AND_BIAS_P746_1K[i];
                }
                else
                {
                    gZoneCzBiasAndDiffMenuLocList[i] = CELL_REF.ZONE_CZ_DIFF_AND_BIAS[i];
                }
            }
        }

        private void BuildZonePhaseVoltageValuesMenuLocList(teZoneType eZoneType, out ushort[] zoneVoltsMenuLocList)
        {
            // Allocated before the switch, so a zone type with no case still yields an array of
            // four entries, all zero.
            zoneVoltsMenuLocList = new ushort[4];
            // Each case copies the four voltage cells of one zone; the chosen zone comes from the
            // phase device's zone type read at init.
            switch (eZoneType)
            {
                case teZoneType.Zone_1:
                    for (int i = 0; i < 4; i++)
                    {
                        zoneVoltsMenuLocList[i] = CELL_REF.ZONE_1_VOLTS[i];
                    }
                    break;

                case teZoneType.Zone_2:
                    for (int i = 0; i < 4; i++)
                    {
                        zoneVoltsMenuLocList[i] = CELL_REF.ZONE_2_VOLTS[i];
                    }
                    break;

                case teZoneType.Zone_3:
                    for (int i = 0; i < 4; i++)
                    {
                        zoneVoltsMenuLocList[i] = CELL_REF.ZONE_3_VOLTS[i];
                    }
                    break;

                case teZoneType.Zone_4:
                    for (int i = 0; i < 4; i++)
                    {
                        zoneVoltsMenuLocList[i] = CELL_REF.ZONE_4_VOLTS[i];
                    }
                    break;

                default:
                    break;
            }
        }

        private void InitAscFdrList(bool[] boAscFdrList)
        {
            // Needs gDqMaxNoOfFeeders already set. Only the first gDqMaxNoOfFeeders flags of the
            // caller's array are copied, so a shorter array throws IndexOutOfRangeException and
            // extra entries are ignored.
            gDqAscFdrList = new bool[gDqMaxNoOfFeeders];

            for (int i = 0; i < gDqMaxNoOfFeeders; i++)
            {
                gDqAscFdrList[i] = boAscFdrList[i];
            }
        }

        private void InitAscTieGroupsList(bool[] boAscTieGroupsList)
        {
            // Same rule as the feeder flags: gDqMaxNoOfTieGrps must be set first, and the caller's
            // array must hold at least that many entries.
            gDqAscTieGroupsList = new bool[gDqMaxNoOfTieGrps];

            for (int i = 0; i < gDqMaxNoOfTieGrps; i++)
            {
                gDqAscTieGroupsList[i] = boAscTieGroupsList[i];
            }
        }

        public void InitDataQueryHandler(bool[] boAscFdrList, bool[] boAscTieGroupsList, teP746Mode eP746Mode, tstBbGrpNodesInfo[] stBbGrpNodesInfo, teIED eIED)
        {
            // Mode and IED are stored first because the limits below, the list builders and every
            // later query branch on them.
            gDqActiveP746Mode = eP746Mode;
            gDqActiveIED = eIED;

            // The feeder limit depends on both values: P746_2M allows 7 feeders in one-box mode
            // and 21 in three-box mode, and any other IED allows 6 and 18. In both cases the
            // three-box limit is three times the one-box one.
            if (eIED == teIED.P746_2M_IED)
            {
                if (teP746Mode.One_Box_Mode == gDqActiveP746Mode)
                {
                    gDqMaxNoOfFeeders = 7;
                }
                else // Three_Box_Mode
                {
                    gDqMaxNoOfFeeders = 21;
                }
            }
            else
            {
                if (teP746Mode.One_Box_Mode == gDqActiveP746Mode)
                {
                    gDqMaxNoOfFeeders = 6;
                }
                else // Three_Box_Mode
                {
                    gDqMaxNoOfFeeders = 18;
                }
            }

            // P746_1K has a single tie group and every other IED has six. The stBbGrpNodesInfo
            // array passed in must hold at least that many entries.
            if (eIED == teIED.P746_1K_IED)
            {
                gDqMaxNoOfTieGrps = 1;
            }
            else
            {
                gDqMaxNoOfTieGrps = 6;
            }

            // These copies must come after the limits above, because the limits size the arrays.
            InitAscFdrList(boAscFdrList);
            InitAscTieGroupsList(boAscTieGroupsList);

            // Storing Tie group nodes info.
            gDqBbGrpNodesInfo = new tstBbGrpNodesInfo[gDqMaxNoOfTieGrps];
            // Copies each tie group's description field by field into a new array. A present CT
            // also marks its associated feeder as in use, even if the caller's feeder flags left
            // it false, so that feeder's values are polled too.
            for (int i = 0; i < gDqMaxNoOfTieGrps; i++)
            {
                gDqBbGrpNodesInfo[i].boCbPresent = stBbGrpNodesInfo[i].boCbPresent;
                gDqBbGrpNodesInfo[i].eIsoGrpType = stBbGrpNodesInfo[i].eIsoGrpType;
                gDqBbGrpNodesInfo[i].stCt1Info.boCtPresent = stBbGrpNodesInfo[i].stCt1Info.boCtPresent;
                gDqBbGrpNodesInfo[i].stCt1Info.i32AscCt = stBbGrpNodesInfo[i].stCt1Info.i32AscCt;
                // i32AscCt is used directly as an index into the feeder flags, so for a present CT
                // it must lie between 0 and gDqMaxNoOfFeeders - 1, otherwise an
                // IndexOutOfRangeException is thrown.
                if (gDqBbGrpNodesInfo[i].stCt1Info.boCtPresent)
                {
                    gDqAscFdrList[gDqBbGrpNodesInfo[i].stCt1Info.i32AscCt] = true;
                }
                gDqBbGrpNodesInfo[i].stCt2Info.boCtPresent = stBbGrpNodesInfo[i].stCt2Info.boCtPresent;
                gDqBbGrpNodesInfo[i].stCt2Info.i32AscCt = stBbGrpNodesInfo[i].stCt2Info.i32AscCt;
                if (gDqBbGrpNodesInfo[i].stCt2Info.boCtPresent)
                {
                    gDqAscFdrList[gDqBbGrpNodesInfo[i].stCt2Info.i32AscCt] = true;
                }
                // eBusbarsTied and eIsoGrpType later pick which bus coupler and bus isolator DDB
                // ranges are read for this group.
                gDqBbGrpNodesInfo[i].eBusbarsTied = stBbGrpNodesInfo[i].eBusbarsTied;
            }

            // Counted only now, because the CT loop above may have added feeders. Counting earlier
            // would make the compact lists too short for the loops that fill them.
            CalculateNoOfAscFdr();

            // CT primary cells are needed in both modes; only the feeder value list depends on the
            // mode.
            BuildCtPrimaryMenuLocList();
            // Sized to the number of feeders in use, matching the compact CT primary list.
            gCtPrimaryValues = new float[gNoOfAscFdr];
            // Only the list for the active mode is built, and PollP746Data picks the matching
            // query with the same test.
            if (teP746Mode.One_Box_Mode == gDqActiveP746Mode)
            {
                BuildOneBoxModeFeederValuesMenuLocList();
            }
            else // Three_Box_Mode
            {
                BuildThreeBoxModeFeederValuesMenuLocList();
            }

            // The current cells do not depend on the phase, so one set serves all three phase
            // devices.
            BuildZonePhaseCurrentValuesMenuLocList();
            // Each phase device may sit on a different zone, so a separate voltage list is built
            // from each phase's zone type as it stands in Communication at this moment.
            BuildZonePhaseVoltageValuesMenuLocList(
                MelbeZo.Communication_Settings.Communication.gDevicePhaseAData.eZoneType,
                out gZoneVoltsMenuLocListPhaseA);
            BuildZonePhaseVoltageValuesMenuLocList(
                Communication.gDevicePhaseBData.eZoneType,
                out gZoneVoltsMenuLocListPhaseB);
            BuildZonePhaseVoltageValuesMenuLocList(
                MelbeZo.Communication_Settings.Communication.gDevicePhaseCData.eZoneType,
                out gZoneVoltsMenuLocListPhaseC);
        }

        void QueryZonePhaseValues()
        {
            // Each block below is read with one multi-cell request. A failed read returns at once,
            // so later blocks keep their previous database values for this pass.
            float[] fValues = null;

            if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress,
                                                         gZone1BiasAndDiffMenuLocList,
                                                         out fValues))
            {
                return;
            }
            // Writes the six zone 1 results to Z1_IA_BIAS through Z1_IA_BIAS + 5, in the order of
            // the cell list.
            for (int i = 0; i < 6; i++)
            {
                gMeasurementData.WriteAnalogField((int)teAnalogFields.Z1_IA_BIAS + i, teDbFieldType.CellValue, fValues[i]);
            }

            if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress,
                                                         gZone2BiasAndDiffMenuLocList,
                                                         out fValues))
            {
                return;
            }
            for (int i = 0; i < 6; i++)
            {
                gMeasurementData.WriteAnalogField((int)teAnalogFields.Z2_IA_BIAS + i, teDbFieldType.CellValue, fValues[i]);
            }

            // Zones 3 and 4 are read only when the IED supports four zones.
            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress,
                                                                   gZone3BiasAndDiffMenuLocList,
                                                                   out fValues))
                {
                    return;
                }
                for (int i = 0; i < 6; i++)
                {
                    gMeasurementData.WriteAnalogField((int)teAnalogFields.Z3_IA_BIAS + i, teDbFieldType.CellValue, fValues[i]);
                }

                if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress,
                                                                    gZone4BiasAndDiffMenuLocList,
                                                                    out fValues))
                {
                    return;
                }
                for (int i = 0; i < 6; i++)
                {
                    gMeasurementData.WriteAnalogField((int)teAnalogFields.Z4_IA_BIAS + i, teDbFieldType.CellValue, fValues[i]);
                }
            }

            if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress,
                                                         gZoneCzBiasAndDiffMenuLocList,
                                                         out fValues))
            {
                return;
            }
            for (int i = 0; i < 6; i++)
            {
                gMeasurementData.WriteAnalogField((int)teAnalogFields.ZCZ_IA_BIAS + i, teDbFieldType.CellValue, fValues[i]);
            }

            // Voltages are read only on IEDs with VT support. gZoneVoltsMenuLocList points to the
            // current phase's list, which PollThread sets before polling.
            if (IEDFeaturesInfo.IsVTsSupported(gDqActiveIED))
            {
                if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress,
                                                            gZoneVoltsMenuLocList,
                                                            out fValues))
                {
                    return;
                }
                // Four voltage results go to Z1_VA through Z1_VA + 3.
                for (int i = 0; i < 4; i++)
                {
                    gMeasurementData.WriteAnalogField((int)teAnalogFields.Z1_VA + i, teDbFieldType.CellValue, fValues[i]);
                }
            }
        }

        private void QueryCtPrimaryValues()
        {
            // The out argument below replaces this array, so its initial size plays no part.
            float[] fValues = new float[gNoOfAscFdr];

            if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress, gCtPrimaryMenuLocList, out fValues))
            {
                return;
            }

            // k walks the compact results while i walks all feeder slots; each result goes to the
            // analogue field whose number equals the feeder index. Example: with feeders 1 and 4
            // in use, fValues[0] goes to field 1 and fValues[1] goes to field 4.
            int k = 0;
            for (int i = 0; i < gDqAscFdrList.Length; i++)
            {
                if (gDqAscFdrList[i])
                {
                    // Updating particular ct primary in data base.
                    gMeasurementData.WriteAnalogField(i, teDbFieldType.CellValue, fValues[k]);
                    // k advances only for feeders in use, staying in step with the packing done by
                    // BuildCtPrimaryMenuLocList.
                    k++;
                }
            }
        }

        private void QueryOneBoxModeFeederValues()
        {
            float[] fValues = null;

            // Uses the four-cells-per-feeder list, so fValues holds four consecutive results for
            // each feeder in use, in feeder order.
            if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress, gOneBoxFdrMenuLocList, out fValues))
            {
                return;
            }

            // Feeder i owns the four database fields starting at FDR_1_BOX_BIAS_BI_1 + 4i.
            // Example: feeder 2 writes fields base + 8 to base + 11 from the next four results.
            int k = 0;
            for (int i = 0; i < gDqAscFdrList.Length; i++)
            {
                if (gDqAscFdrList[i])
                {
                    // Updating particular feeder in data base.
                    int temp_i = ((int)teAnalogFields.FDR_1_BOX_BIAS_BI_1) + (i * 4);

                    gMeasurementData.WriteAnalogField(temp_i, teDbFieldType.CellValue, fValues[k++]);
                    gMeasurementData.WriteAnalogField(temp_i + 1, teDbFieldType.CellValue, fValues[k++]);
                    gMeasurementData.WriteAnalogField(temp_i + 2, teDbFieldType.CellValue, fValues[k++]);
                    gMeasurementData.WriteAnalogField(temp_i + 3, teDbFieldType.CellValue, fValues[k++]);
                }
            }
        }

        private void QueryThreeBoxModeFeederValues()
        {
            float[] fValues = null;

            // One result per feeder in use, in the same order
            // BuildThreeBoxModeFeederValuesMenuLocList packed them.
            if (!Communication.gCourierObj.GetMultipleCellValues(gDeviceAddress, gThreeBoxFdrMenuLocList, out fValues))
            {
                return;
            }

            // Feeder i's result goes to FDR_3_BOX_CT_IA + i, so the database keeps feeder
            // positions even though the request skipped unused feeders.
            int k = 0;
            for (int i = 0; i < gDqAscFdrList.Length; i++)
            {
                if (gDqAscFdrList[i])
                {
                    // Updating particular feeder in data base.
                    gMeasurementData.WriteAnalogField(((int)teAnalogFields.FDR_3_BOX_CT_IA) + i, teDbFieldType.CellValue, fValues[k]);
                    k++;
                }
            }
        }

        public void StartPollingThread()
        {
            // InitDataQueryHandler must have run, since the thread reads the menu lists and limits
            // it builds. Each call starts a new thread.
            gPollDataThread = new Thread(new ThreadStart(PollThread)); 
            gPollDataThread.Start();
        }

        public void StopPollingThread()
        {
            // Aborts the thread from the most recent StartPollingThread call, if any. The static
            // field keeps its reference afterwards.
            if (null != gPollDataThread)
            {
                gPollDataThread.Abort();
            }
        }

        private bool PollP746Data()
        {
            // Every query returns early on its own failures; the shared courier error count is
            // then checked here after each group.
            QueryCtPrimaryValues();
            if (CheckCommErr("CtPrim"))
            {
                return false;
            }

            // The feeder currents come from the list built for the active mode at init.
            if (teP746Mode.One_Box_Mode == gDqActiveP746Mode)
            {
                QueryOneBoxModeFeederValues();
            }
            else // Three_Box_Mode
            {
                QueryThreeBoxModeFeederValues();
            }
            // CheckCommErr returns true only when the error count reaches five, so a group that
            // fails with a lower count still lets the rest of the pass run.
            if (CheckCommErr("CtPhaseCurrents"))
            {
                return false;
            }

            QueryZonePhaseValues();
            if (CheckCommErr("ZonePhaseCurrent"))
            {
                return false;
            }

            // The circuit breaker DDB ranges depend on mode and IED; see QueryCbDdbSignals.
            QueryCbDdbSignals();
            if (CheckCommErr("DDB-CB"))
            {
                return false;
            }

            // CT supervision signals are read only in one-box mode.
            if (teP746Mode.One_Box_Mode == gDqActiveP746Mode)
            {
                QueryCtDdbSignals();
                if (CheckCommErr("DDB-CT"))
                {
                    return false;
                }
            }

            QueryIsolatorDDBSignals();
            if (CheckCommErr("DDB-ISO"))
            {
                return false;
            }

            // The bus coupler and bus isolator queries run only for tie groups in use, using the
            // group details stored at init.
            QueryBusCouplerDDBSignals();
            if (CheckCommErr("DDB-BusCoupler"))
            {
                return false;
            }

            QueryBusIsolatorDDBSignals();
            if (CheckCommErr("DDB-BusIso"))
            {
                return false;
            }

            QueryCommonDdbSignals();
            if (CheckCommErr("DDB-Common"))
            {
                return false;
            }

            QueryAlarmDdbSignals();
            if (CheckCommErr("DDB-Alarm"))
            {
                return false;
            }

            // Reached only when no check hit the five-error limit, which lets PollThread keep the
            // phase marked as connected.
            return true;
        }

        // Poll Thread to periodically query data (mod status etc) from the device.
        private void PollThread()
        {
            // Two paths. In three-box mode over Ethernet each phase device is polled in turn; in
            // any other case only the phase A device is polled.
            if (teP746Mode.Three_Box_Mode == gDqActiveP746Mode && CommunicationType.ETHERNET == ActiveCommunicationSettings.gActiveCommType)
            {
                // A snapshot taken once: a phase not connected when the thread starts is never
                // polled by this loop.
                bool oldPhaseAStatus = Communication.gP746PhaseAConnectionStatus;
                bool oldPhaseBStatus = Communication.gP746PhaseBConnectionStatus;
                bool oldPhaseCStatus = Communication.gP746PhaseCConnectionStatus;

                while (true)
                {
                    if (oldPhaseAStatus)
                    {
                        // A phase is tried only while at least one phase flag is still true. Once
                        // all three are false, every later pass only sleeps.
                        if (Communication.gP746PhaseAConnectionStatus ||
                           Communication.gP746PhaseBConnectionStatus ||
                           Communication.gP746PhaseCConnectionStatus)
                        {
                            // First pings the phase address. A connection already marked secure is
                            // reused without reopening, because || skips the open call. If the
                            // connection is secure, it is made the default before polling.
                            // Example: on a pass after a secure open, only the ping and the switch
                            // call run.
                            if (Communication.TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr) &&
                                 (Communication.gP746PhaseAIsSecureConnection ||
                                  Communication.OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseA, out Communication.gP746PhaseAIsSecureConnection, out Communication.gP746PhaseAPtrConnAddress)) &&
                                  (!Communication.gP746PhaseAIsSecureConnection ||
                                  (Communication.gP746PhaseAIsSecureConnection &&
                                   Communication.SwitchDefaultEthernetConnectionWithP746(Communication.gP746PhaseAPtrConnAddress))))
                            {
                                // Start polling only if courier connection is successful.
                                Communication.gCourierObj.gCommErr = 0;
                                // The error count is shared by all phases, so it is reset here to
                                // stop errors from another phase cutting this pass short.
                                i32CommErrCnt = 0;
                                gCommErrDetected = false;

                                // Set before the poll so that a failed update or poll below can
                                // clear it again.
                                Communication.gP746PhaseAConnectionStatus = true;

                                // Point the shared targets at phase A. Every query writes to
                                // gMeasurementData through gDeviceAddress, so this must come
                                // before PollP746Data.
                                gMeasurementData = MDDB.GetInstance(tePhase.Phase_A);
                                gDeviceAddress = ActiveCommunicationSettings.gDevicePhaseAAddress;
                                gZoneVoltsMenuLocList = gZoneVoltsMenuLocListPhaseA;

                                // Device parameters are refreshed first, and && skips the poll
                                // when the refresh fails; either failure marks the phase
                                // disconnected.
                                if (!UpdateDeviceParameters(gDeviceAddress, ref Communication.gDevicePhaseAData) ||
                                     !PollP746Data())
                                {
                                    Communication.gP746PhaseAConnectionStatus = false;
                                }
                            }
                            else
                            {
                                Communication.gP746PhaseAConnectionStatus = false;
                            }


                            // After each pass the connection is closed unless the phase stayed
                            // connected over a secure connection. A non-secure connection is
                            // therefore reopened on every pass, and a secure one stays open. With
                            // no stored connection address, all connections are closed.
                            if (!Communication.gP746PhaseAConnectionStatus || !Communication.gP746PhaseAIsSecureConnection)
                            {
                                if (0 != Communication.gP746PhaseAPtrConnAddress)
                                {
                                    Communication.CloseEthernetConnectionWithP746(Communication.gP746PhaseAPtrConnAddress);
                                }
                                else
                                {
                                    Communication.CloseConnectionsWithP746();
                                }
                            }
                        }
                    }

                    // Phase B follows the phase A steps, but a failed switch to the secure
                    // connection is handled in a separate branch with the same outcome.
                    if (oldPhaseBStatus)
                    {
                        if (Communication.gP746PhaseAConnectionStatus ||
                           Communication.gP746PhaseBConnectionStatus ||
                           Communication.gP746PhaseCConnectionStatus)
                        {
                            if (Communication.TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseB.strIpAddr) &&
                                 (Communication.gP746PhaseBIsSecureConnection ||
                                  Communication.OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseB, out Communication.gP746PhaseBIsSecureConnection, out Communication.gP746PhaseBPtrConnAddress)))
                            {
                                // Polling starts only when the connection is not secure, or when
                                // it is secure and the switch to it succeeds.
                                if ((!Communication.gP746PhaseBIsSecureConnection ||
                                  (Communication.gP746PhaseBIsSecureConnection &&
                                   Communication.SwitchDefaultEthernetConnectionWithP746(Communication.gP746PhaseBPtrConnAddress))))
                                {
                                    // Start polling only if courier connection is successful.
                                    Communication.gCourierObj.gCommErr = 0;
                                    i32CommErrCnt = 0;
                                    gCommErrDetected = false;

                                    // Marked connected before the refresh and poll, so a failure
                                    // there can clear it.
                                    Communication.gP746PhaseBConnectionStatus = true;

                                    gMeasurementData = MDDB.GetInstance(tePhase.Phase_B);
                                    gDeviceAddress = ActiveCommunicationSettings.gDevicePhaseBAddress;
                                    gZoneVoltsMenuLocList = gZoneVoltsMenuLocListPhaseB;
                                    // Shared targets now point at phase B: database instance,
                                    // address and voltage cell list.
                                    if (!UpdateDeviceParameters(gDeviceAddress, ref Communication.gDevicePhaseBData) ||
                                         !PollP746Data())
                                    {
                                        Communication.gP746PhaseBConnectionStatus = false;
                                    }
                                }
                                else
                                {
                                    Communication.gP746PhaseBConnectionStatus = false;
                                }
                            }
                            else
                            {
                                Communication.gP746PhaseBConnectionStatus = false;
                            }


                            // Same close rule as phase A: only a secure connection that passed its
                            // poll stays open.
                            if (!Communication.gP746PhaseBConnectionStatus || !Communication.gP746PhaseBIsSecureConnection)
                            {
                                if (0 != Communication.gP746PhaseBPtrConnAddress)
                                {
                                    Communication.CloseEthernetConnectionWithP746(Communication.gP746PhaseBPtrConnAddress);
                                }
                                else
                                {
                                    Communication.CloseConnectionsWithP746();
                                }
                            }
                        }
                    }

                    // Phase C repeats the phase B sequence with its own settings, flags and
                    // connection address.
                    if (oldPhaseCStatus)
                    {
                        if (Communication.gP746PhaseAConnectionStatus ||
                           Communication.gP746PhaseBConnectionStatus ||
                           Communication.gP746PhaseCConnectionStatus)
                        {
                            if (Communication.TestEthernetConnection(CommunicationSettings.gEthernetSettingsPhaseC.strIpAddr) &&
                                 (Communication.gP746PhaseCIsSecureConnection ||
                                  Communication.OpenConnectionsWithP746Ethernet(CommunicationSettings.gEthernetSettingsPhaseC, out Communication.gP746PhaseCIsSecureConnection, out Communication.gP746PhaseCPtrConnAddress)))
                            {
                                // Polling runs only when the connection is not secure, or when it
                                // is secure and the switch to it succeeds.
                                if ((!Communication.gP746PhaseCIsSecureConnection ||
                                  (Communication.gP746PhaseCIsSecureConnection &&
                                   Communication.SwitchDefaultEthernetConnectionWithP746(Communication.gP746PhaseCPtrConnAddress))))
                                {
                                    // Start polling only if courier connection is successful.
                                    Communication.gCourierObj.gCommErr = 0;
                                    i32CommErrCnt = 0;
                                    gCommErrDetected = false;

                                    Communication.gP746PhaseCConnectionStatus = true;

                                    gMeasurementData = MDDB.GetInstance(tePhase.Phase_C);
                                    gDeviceAddress = ActiveCommunicationSettings.gDevicePhaseCAddress;
                                    gZoneVoltsMenuLocList = gZoneVoltsMenuLocListPhaseC;
                                    if (!UpdateDeviceParameters(gDeviceAddress, ref Communication.gDevicePhaseCData) ||
                                         !PollP746Data())
                                    {
                                        Communication.gP746PhaseCConnectionStatus = false;
                                    }
                                }
                                else
                                {
                                    Communication.gP746PhaseCConnectionStatus = false;
                                }
                            }
                            else
                            {
                                Communication.gP746PhaseCConnectionStatus = false;
                            }

                            // Same close rule: only a secure connection that stayed connected is
                            // kept for the next pass.
                            if (!Communication.gP746PhaseCConnectionStatus || !Communication.gP746PhaseCIsSecureConnection)
                            {
                                if (0 != Communication.gP746PhaseCPtrConnAddress)
                                {
                                    Communication.CloseEthernetConnectionWithP746(Communication.gP746PhaseCPtrConnAddress);
                                }
                                else
                                {
                                    Communication.CloseConnectionsWithP746();
                                }
                            }
                        }
                    }


                    // One sleep per round covers all three phases, so each phase is polled once
                    // per gPollTimer interval plus the time the polls take.
                    System.Threading.Thread.Sleep(Communication.gPollTimer);
                }
            }
            else
            {
                // The shared targets are set once, because this path only ever polls phase A.
                Communication.gCourierObj.gCommErr = 0;
                i32CommErrCnt = 0;
                gCommErrDetected = false;

                gMeasurementData = MDDB.GetInstance(tePhase.Phase_A);
                gDeviceAddress = ActiveCommunicationSettings.gDevicePhaseAAddress;
                gZoneVoltsMenuLocList = gZoneVoltsMenuLocListPhaseA;

                // Loops while the phase A flag is true. A failed refresh or poll clears it, and
                // the loop then ends after one more sleep, which finishes the thread. Other code
                // can also stop polling by clearing the flag.
                while (Communication.gP746PhaseAConnectionStatus)
                {
                    // The refresh runs before every pass; && skips the poll when it fails.
                    if (!UpdateDeviceParameters(gDeviceAddress, ref Communication.gDevicePhaseAData) ||
                         !PollP746Data())
                    {
                        Communication.gP746PhaseAConnectionStatus = false;
                    }

                    System.Threading.Thread.Sleep(Communication.gPollTimer);
                }
            }
        }

        /// <summary>
        /// Reads the zone blocked, breaker-fail blocked, backtrip and bus differential trip signals
        /// one at a time. A failed read leaves that record as it was. It returns true in every
        /// case, and the caller ignores the result.
        /// </summary>
        private bool QueryCommonDdbSignals()
        {
            QuerySingleDdbSignal(DDB_ORDER.DIFF_Z1_BLOCKED,
                                 (int)teDigitalFields.DIFF_Z1_BLOCKED);
            QuerySingleDdbSignal(DDB_ORDER.DIFF_Z2_BLOCKED,
                                 (int)teDigitalFields.DIFF_Z2_BLOCKED);

            // Zone 3 and zone 4 signals exist only on four-zone IEDs, so they are skipped
            // otherwise.
            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                QuerySingleDdbSignal(DDB_ORDER.DIFF_Z3_BLOCKED,
                                 (int)teDigitalFields.DIFF_Z3_BLOCKED);
                QuerySingleDdbSignal(DDB_ORDER.DIFF_Z4_BLOCKED,
                                 (int)teDigitalFields.DIFF_Z4_BLOCKED);
            }

            QuerySingleDdbSignal(DDB_ORDER.DIFF_CZ_BLOCKED,
                                 (int)teDigitalFields.DIFF_CZ_BLOCKED);

            QuerySingleDdbSignal(DDB_ORDER.CBF_Z1_BLOCKED,
                             (int)teDigitalFields.CBF_Z1_BLOCKED);
            QuerySingleDdbSignal(DDB_ORDER.CBF_Z2_BLOCKED,
                                 (int)teDigitalFields.CBF_Z2_BLOCKED);

            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                QuerySingleDdbSignal(DDB_ORDER.CBF_Z3_BLOCKED,
                                 (int)teDigitalFields.CBF_Z3_BLOCKED);
                QuerySingleDdbSignal(DDB_ORDER.CBF_Z4_BLOCKED,
                                 (int)teDigitalFields.CBF_Z4_BLOCKED);
            }

            QuerySingleDdbSignal(DDB_ORDER.CBF_BACKTRIP_Z1,
                                 (int)teDigitalFields.CBF_BACKTRIP_Z1);
            QuerySingleDdbSignal(DDB_ORDER.CBF_BACKTRIP_Z2,
                                 (int)teDigitalFields.CBF_BACKTRIP_Z2);

            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                QuerySingleDdbSignal(DDB_ORDER.CBF_BACKTRIP_Z3,
                                 (int)teDigitalFields.CBF_BACKTRIP_Z3);
                QuerySingleDdbSignal(DDB_ORDER.CBF_BACKTRIP_Z4,
                                     (int)teDigitalFields.CBF_BACKTRIP_Z4);
            }

            QuerySingleDdbSignal(DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z1,
                                 (int)teDigitalFields.DDB_BUS_IDIFF_TRIP_Z1);
            QuerySingleDdbSignal(DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z2,
                                 (int)teDigitalFields.DDB_BUS_IDIFF_TRIP_Z2);

            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                QuerySingleDdbSignal(DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z3,
                                     (int)teDigitalFields.DDB_BUS_IDIFF_TRIP_Z3);
                QuerySingleDdbSignal(DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z4,
                                     (int)teDigitalFields.DDB_BUS_IDIFF_TRIP_Z4);
            }

            return true;
        }

        /// <summary>
        /// Alarm signals are read with single requests, plus range requests for the per-feeder
        /// breaker-fail alarms.
        /// </summary>
        private void QueryAlarmDdbSignals()
        {
            QuerySingleDdbSignal(DDB_ORDER.CB_STATUS_ALARM,
                                 (int)teDigitalFields.CB_STATUS_ALARM);
            QuerySingleDdbSignal(DDB_ORDER.ISO_STATUS_ALARM,
                                 (int)teDigitalFields.ISO_STATUS_ALARM);
            QuerySingleDdbSignal(DDB_ORDER.CKT_FLT_Z1,
                                 (int)teDigitalFields.CKT_FLT_Z1);
            QuerySingleDdbSignal(DDB_ORDER.CKT_FLT_Z2,
                                (int)teDigitalFields.CKT_FLT_Z2);

            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                QuerySingleDdbSignal(DDB_ORDER.CKT_FLT_Z3,
                                     (int)teDigitalFields.CKT_FLT_Z3);
                QuerySingleDdbSignal(DDB_ORDER.CKT_FLT_Z4,
                                     (int)teDigitalFields.CKT_FLT_Z4);
            }

            QuerySingleDdbSignal(DDB_ORDER.CKT_FLT_CZ,
                                 (int)teDigitalFields.CKT_FLT_CZ);
            QuerySingleDdbSignal(DDB_ORDER.DDB_VTS_INDICATION,
                                 (int)teDigitalFields.DDB_VTS_INDICATION);
            QuerySingleDdbSignal(DDB_ORDER.DDB_CTS_INDICATION,
                                 (int)teDigitalFields.DDB_CTS_INDICATION);
            QuerySingleDdbSignal(DDB_ORDER.DDB_BREAKER_FAIL_ALARM,
                                 (int)teDigitalFields.DDB_BREAKER_FAIL_ALARM);
            // Reads the whole span from CB_FAIL_ALM_T1 to CB_FAIL_ALM_T18 in one request. This
            // needs the DDB orders and the database fields in that span to be contiguous and of
            // equal length, as QueryMultipleDdbSignals checks.
            QueryMultipleDdbSignals(DDB_ORDER.CB_FAIL_ALM_T1,
                                    DDB_ORDER.CB_FAIL_ALM_T18,
                                    (int)teDigitalFields.CB_FAIL_ALM_T1,
                                    (int)teDigitalFields.CB_FAIL_ALM_T18);

            // Feeders 19 to 21 exist only on P746_2M, matching the 21-feeder limit set at init.
            if (teIED.P746_2M_IED == gDqActiveIED)
            {
                QueryMultipleDdbSignals(DDB_ORDER.CB_FAIL_ALM_T19,
                                        DDB_ORDER.CB_FAIL_ALM_T21,
                                        (int)teDigitalFields.CB_FAIL_ALM_T19,
                                        (int)teDigitalFields.CB_FAIL_ALM_T21);
            }

            // The BB12 breaker-fail signal is always read; the other bus pairs involve zones 3 or
            // 4 and are read only on four-zone IEDs.
            QuerySingleDdbSignal(DDB_ORDER.CB_FAIL_BB12_CB,
                                 (int)teDigitalFields.CB_FAIL_BB12_CB);
            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                QuerySingleDdbSignal(DDB_ORDER.CB_FAIL_BB13_CB,
                                     (int)teDigitalFields.CB_FAIL_BB13_CB);
                QuerySingleDdbSignal(DDB_ORDER.CB_FAIL_BB23_CB,
                                     (int)teDigitalFields.CB_FAIL_BB23_CB);
                QuerySingleDdbSignal(DDB_ORDER.CB_FAIL_BB14_CB,
                                     (int)teDigitalFields.CB_FAIL_BB14_CB);
                QuerySingleDdbSignal(DDB_ORDER.CB_FAIL_BB24_CB,
                                     (int)teDigitalFields.CB_FAIL_BB24_CB);
                QuerySingleDdbSignal(DDB_ORDER.CB_FAIL_BB34_CB,
                                     (int)teDigitalFields.CB_FAIL_BB34_CB);
            }

            QuerySingleDdbSignal(DDB_ORDER.Z1_INTEST_ALARM,
                                 (int)teDigitalFields.Z1_INTEST_ALARM);
            QuerySingleDdbSignal(DDB_ORDER.Z2_INTEST_ALARM,
                                 (int)teDigitalFields.Z2_INTEST_ALARM);

            if (IEDFeaturesInfo.Is4ZonesSupported(gDqActiveIED))
            {
                QuerySingleDdbSignal(DDB_ORDER.Z3_INTEST_ALARM,
                                     (int)teDigitalFields.Z3_INTEST_ALARM);
                QuerySingleDdbSignal(DDB_ORDER.Z4_INTEST_ALARM,
                                     (int)teDigitalFields.Z4_INTEST_ALARM);
            }
        }

        /// <summary>
        /// Reads circuit breaker DDB ranges that match the feeder limits set at init: 7 breakers
        /// for P746_2M and 6 for the others in one-box mode, 18 in three-box mode plus breakers 19
        /// to 21 for P746_2M.
        /// </summary>
        private void QueryCbDdbSignals()
        {
            // Each range runs from CB1_ALARM to the last breaker's CLOSED order, so every DDB
            // order in between is fetched in a single request.
            if (teP746Mode.One_Box_Mode == gDqActiveP746Mode)
            {
                if (teIED.P746_2M_IED == gDqActiveIED)
                {
                    QueryMultipleDdbSignals(DDB_ORDER.CB1_ALARM,
                                            DDB_ORDER.CB7_CLOSED,
                                            (int)teDigitalFields.CB1_ALARM,
                                            (int)teDigitalFields.CB7_CLOSED);

                    QueryMultipleDdbSignals(DDB_ORDER.CB1_NOT_READY,
                                            DDB_ORDER.CB7_NOT_READY,
                                            (int)teDigitalFields.CB1_NOT_READY,
                                            (int)teDigitalFields.CB7_NOT_READY);
                }
                else
                {
                    QueryMultipleDdbSignals(DDB_ORDER.CB1_ALARM,
                                            DDB_ORDER.CB6_CLOSED,
                                            (int)teDigitalFields.CB1_ALARM,
                                            (int)teDigitalFields.CB6_CLOSED);

                    QueryMultipleDdbSignals(DDB_ORDER.CB1_NOT_READY,
                                            DDB_ORDER.CB6_NOT_READY,
                                            (int)teDigitalFields.CB1_NOT_READY,
                                            (int)teDigitalFields.CB6_NOT_READY);
                }
            }
            else
            {
                // In three-box mode breakers 1 to 18 are read first; the range is extended only
                // for P746_2M.
                QueryMultipleDdbSignals(DDB_ORDER.CB1_ALARM,
                                            DDB_ORDER.CB18_CLOSED,
                                            (int)teDigitalFields.CB1_ALARM,
                                            (int)teDigitalFields.CB18_CLOSED);

                QueryMultipleDdbSignals(DDB_ORDER.CB1_NOT_READY,
                                            DDB_ORDER.CB18_NOT_READY,
                                            (int)teDigitalFields.CB1_NOT_READY,
                                            (int)teDigitalFields.CB18_NOT_READY);

                if (teIED.P746_2M_IED == gDqActiveIED)
                {
                    QueryMultipleDdbSignals(DDB_ORDER.CB19_ALARM,
                                            DDB_ORDER.CB21_CLOSED,
                                            (int)teDigitalFields.CB19_ALARM,
                                            (int)teDigitalFields.CB21_CLOSED);

                    QueryMultipleDdbSignals(DDB_ORDER.CB19_NOT_READY,
                                            DDB_ORDER.CB21_NOT_READY,
                                            (int)teDigitalFields.CB19_NOT_READY,
                                            (int)teDigitalFields.CB21_NOT_READY);
                }
            }
        }

        /// <summary>
        /// Picks the isolator DDB ranges by mode and IED. Each range runs from the first isolator's
        /// alarm to the last listed closed signal, so the spans must line up with the database
        /// field enum.
        /// </summary>
        private void QueryIsolatorDDBSignals()
        {
            // In one-box mode P746_1K reads only the BB1/BB2 range, while the other IEDs also read
            // BB3/BB4.
            if (teP746Mode.One_Box_Mode == gDqActiveP746Mode)
            {
                switch (gDqActiveIED)
                {
                    case teIED.P746_2M_IED:
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB1_ALARM,
                                                DDB_ORDER.Q7_BB2_CLOSED,
                                                (int)teDigitalFields.Q1_BB1_ALARM,
                                                (int)teDigitalFields.Q7_BB2_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB3_ALARM,
                                                DDB_ORDER.Q7_BB4_CLOSED,
                                                (int)teDigitalFields.Q1_BB3_ALARM,
                                                (int)teDigitalFields.Q7_BB4_CLOSED);
                        break;

                    case teIED.P746_1M_IED:
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB1_ALARM,
                                                DDB_ORDER.Q6_BB2_CLOSED,
                                                (int)teDigitalFields.Q1_BB1_ALARM,
                                                (int)teDigitalFields.Q6_BB2_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB3_ALARM,
                                                DDB_ORDER.Q6_BB4_CLOSED,
                                                (int)teDigitalFields.Q1_BB3_ALARM,
                                                (int)teDigitalFields.Q6_BB4_CLOSED);
                        break;

                    case teIED.P746_1K_IED:
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB1_ALARM,
                                                DDB_ORDER.Q6_BB2_CLOSED,
                                                (int)teDigitalFields.Q1_BB1_ALARM,
                                                (int)teDigitalFields.Q6_BB2_CLOSED);
                        break;
                }
            }
            else
            {
                // In three-box mode, an IED not named in the switch reads no isolator signals.
                switch (gDqActiveIED)
                {
                    case teIED.P746_2M_IED:
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB1_ALARM,
                                                DDB_ORDER.Q18_BB2_CLOSED,
                                                (int)teDigitalFields.Q1_BB1_ALARM,
                                                (int)teDigitalFields.Q18_BB2_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB3_ALARM,
                                                DDB_ORDER.Q15_BB4_CLOSED,
                                                (int)teDigitalFields.Q1_BB3_ALARM,
                                                (int)teDigitalFields.Q15_BB4_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q16_BB3_ALARM,
                                                DDB_ORDER.Q18_BB4_CLOSED,
                                                (int)teDigitalFields.Q16_BB3_ALARM,
                                                (int)teDigitalFields.Q18_BB4_CLOSED);
                        // Isolators 19 to 21 are read only for P746_2M, in smaller ranges per
                        // busbar pair.
                        QueryMultipleDdbSignals(DDB_ORDER.Q19_BB1_ALARM,
                                                DDB_ORDER.Q19_BB2_CLOSED,
                                                (int)teDigitalFields.Q19_BB1_ALARM,
                                                (int)teDigitalFields.Q19_BB2_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q19_BB3_ALARM,
                                                DDB_ORDER.Q19_BB4_CLOSED,
                                                (int)teDigitalFields.Q19_BB3_ALARM,
                                                (int)teDigitalFields.Q19_BB4_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q20_BB1_ALARM,
                                                DDB_ORDER.Q20_BB1_CLOSED,
                                                (int)teDigitalFields.Q20_BB1_ALARM,
                                                (int)teDigitalFields.Q20_BB1_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q20_BB2_ALARM,
                                                DDB_ORDER.Q20_BB2_CLOSED,
                                                (int)teDigitalFields.Q20_BB2_ALARM,
                                                (int)teDigitalFields.Q20_BB2_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q20_BB3_ALARM,
                                                DDB_ORDER.Q20_BB4_CLOSED,
                                                (int)teDigitalFields.Q20_BB3_ALARM,
                                                (int)teDigitalFields.Q20_BB4_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q21_BB1_ALARM,
                                                DDB_ORDER.Q21_BB2_CLOSED,
                                                (int)teDigitalFields.Q21_BB1_ALARM,
                                                (int)teDigitalFields.Q21_BB2_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q21_BB3_ALARM,
                                                DDB_ORDER.Q21_BB4_CLOSED,
                                                (int)teDigitalFields.Q21_BB3_ALARM,
                                                (int)teDigitalFields.Q21_BB4_CLOSED);
                        break;

                    case teIED.P746_1M_IED:
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB1_ALARM,
                                                DDB_ORDER.Q18_BB2_CLOSED,
                                                (int)teDigitalFields.Q1_BB1_ALARM,
                                                (int)teDigitalFields.Q18_BB2_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB3_ALARM,
                                                DDB_ORDER.Q15_BB4_CLOSED,
                                                (int)teDigitalFields.Q1_BB3_ALARM,
                                                (int)teDigitalFields.Q15_BB4_CLOSED);
                        QueryMultipleDdbSignals(DDB_ORDER.Q16_BB3_ALARM,
                                                DDB_ORDER.Q18_BB4_CLOSED,
                                                (int)teDigitalFields.Q16_BB3_ALARM,
                                                (int)teDigitalFields.Q18_BB4_CLOSED);
                        break;

                    // In three-box mode P746_1K reads only the Q1_BB1_ALARM to Q18_BB2_CLOSED
                    // range.
                    case teIED.P746_1K_IED:
                        QueryMultipleDdbSignals(DDB_ORDER.Q1_BB1_ALARM,
                                               DDB_ORDER.Q18_BB2_CLOSED,
                                               (int)teDigitalFields.Q1_BB1_ALARM,
                                               (int)teDigitalFields.Q18_BB2_CLOSED);
                        break;
                }
            }
        }

        /// <summary>
        /// For each tie group in use, the isolator group type and the tied busbar pair choose one
        /// DDB range to read. Groups of any other type, and unlisted busbar pairs, read nothing.
        /// </summary>
        private void QueryBusIsolatorDDBSignals()
        {
            // Indexes gDqBbGrpNodesInfo with the same i; both arrays were sized to
            // gDqMaxNoOfTieGrps at init.
            for (int i = 0; i < gDqAscTieGroupsList.Length; i++)
            {
                if (gDqAscTieGroupsList[i])
                {
                    // A single isolator group uses the plain pair ranges; a double isolator group
                    // uses ranges that name each busbar of the pair.
                    if (teBbIsoGrpType.SingleIsolatorGrp == gDqBbGrpNodesInfo[i].eIsoGrpType)
                    {
                        switch (gDqBbGrpNodesInfo[i].eBusbarsTied)
                        {
                            case teBusbarsTied.BUS12:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB12_ALARM,
                                                        DDB_ORDER.Q_BB12_CLOSED,
                                                        (int)teDigitalFields.Q_BB12_ALARM,
                                                        (int)teDigitalFields.Q_BB12_CLOSED);
                                break;

                            case teBusbarsTied.BUS13:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB13_ALARM,
                                                        DDB_ORDER.Q_BB13_CLOSED,
                                                        (int)teDigitalFields.Q_BB13_ALARM,
                                                        (int)teDigitalFields.Q_BB13_CLOSED);
                                break;

                            case teBusbarsTied.BUS23:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB23_ALARM,
                                                        DDB_ORDER.Q_BB23_CLOSED,
                                                        (int)teDigitalFields.Q_BB23_ALARM,
                                                        (int)teDigitalFields.Q_BB23_CLOSED);
                                break;

                            case teBusbarsTied.BUS14:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB14_ALARM,
                                                        DDB_ORDER.Q_BB14_CLOSED,
                                                        (int)teDigitalFields.Q_BB14_ALARM,
                                                        (int)teDigitalFields.Q_BB14_CLOSED);
                                break;

                            case teBusbarsTied.BUS24:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB24_ALARM,
                                                        DDB_ORDER.Q_BB24_CLOSED,
                                                        (int)teDigitalFields.Q_BB24_ALARM,
                                                        (int)teDigitalFields.Q_BB24_CLOSED);
                                break;

                            case teBusbarsTied.BUS34:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB34_ALARM,
                                                        DDB_ORDER.Q_BB34_CLOSED,
                                                        (int)teDigitalFields.Q_BB34_ALARM,
                                                        (int)teDigitalFields.Q_BB34_CLOSED);
                                break;

                            // An unlisted busbar pair reads nothing for this group.
                            default:
                                break;
                        }
                    }
                    else if (teBbIsoGrpType.DoubleIsolatorGrp == gDqBbGrpNodesInfo[i].eIsoGrpType)
                    {
                        // Each double isolator range spans from the first busbar's alarm to the
                        // second busbar's closed signal.
                        switch (gDqBbGrpNodesInfo[i].eBusbarsTied)
                        {
                            case teBusbarsTied.BUS12:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB12_BB1_ALARM,
                                                        DDB_ORDER.Q_BB12_BB2_CLOSED,
                                                        (int)teDigitalFields.Q_BB12_BB1_ALARM,
                                                        (int)teDigitalFields.Q_BB12_BB2_CLOSED);
                                break;

                            case teBusbarsTied.BUS13:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB13_BB1_ALARM,
                                                        DDB_ORDER.Q_BB13_BB3_CLOSED,
                                                        (int)teDigitalFields.Q_BB13_BB1_ALARM,
                                                        (int)teDigitalFields.Q_BB13_BB3_CLOSED);
                                break;

                            case teBusbarsTied.BUS23:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB23_BB2_ALARM,
                                                        DDB_ORDER.Q_BB23_BB3_CLOSED,
                                                        (int)teDigitalFields.Q_BB23_BB2_ALARM,
                                                        (int)teDigitalFields.Q_BB23_BB3_CLOSED);
                                break;

                            case teBusbarsTied.BUS14:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB14_BB1_ALARM,
                                                        DDB_ORDER.Q_BB14_BB4_CLOSED,
                                                        (int)teDigitalFields.Q_BB14_BB1_ALARM,
                                                        (int)teDigitalFields.Q_BB14_BB4_CLOSED);
                                break;

                            case teBusbarsTied.BUS24:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB24_BB2_ALARM,
                                                        DDB_ORDER.Q_BB24_BB4_CLOSED,
                                                        (int)teDigitalFields.Q_BB24_BB2_ALARM,
                                                        (int)teDigitalFields.Q_BB24_BB4_CLOSED);
                                break;

                            case teBusbarsTied.BUS34:
                                QueryMultipleDdbSignals(DDB_ORDER.Q_BB34_BB3_ALARM,
                                                        DDB_ORDER.Q_BB34_BB4_CLOSED,
                                                        (int)teDigitalFields.Q_BB34_BB3_ALARM,
                                                        (int)teDigitalFields.Q_BB34_BB4_CLOSED);
                                break;

                            default:
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads the alarm, closed and not-ready signals of the bus coupler breaker for each tie
        /// group in use that has a breaker present, selected by the tied busbar pair.
        /// </summary>
        private void QueryBusCouplerDDBSignals()
        {
            for (int i = 0; i < gDqAscTieGroupsList.Length; i++)
            {
                if (gDqAscTieGroupsList[i])
                {
                    // Groups without a coupler breaker are skipped, so their records keep their
                    // previous values.
                    if (gDqBbGrpNodesInfo[i].boCbPresent)
                    {
                        switch (gDqBbGrpNodesInfo[i].eBusbarsTied)
                        {
                            case teBusbarsTied.BUS12:
                                QuerySingleDdbSignal(DDB_ORDER.BUS12_COUPLER_ALARM,
                                                     (int)teDigitalFields.BUS12_COUPLER_ALARM);
                                QuerySingleDdbSignal(DDB_ORDER.BUS12_COUPLER_CLOSED,
                                                     (int)teDigitalFields.BUS12_COUPLER_CLOSED);
                                QuerySingleDdbSignal(DDB_ORDER.BUS12_CB_NOT_READY,
                                                     (int)teDigitalFields.BUS12_CB_NOT_READY);
                                break;

                            case teBusbarsTied.BUS13:
                                QuerySingleDdbSignal(DDB_ORDER.BUS13_COUPLER_ALARM,
                                                     (int)teDigitalFields.BUS13_COUPLER_ALARM);
                                QuerySingleDdbSignal(DDB_ORDER.BUS13_COUPLER_CLOSED,
                                                     (int)teDigitalFields.BUS13_COUPLER_CLOSED);
                                QuerySingleDdbSignal(DDB_ORDER.BUS13_CB_NOT_READY,
                                                     (int)teDigitalFields.BUS13_CB_NOT_READY);
                                break;

                            case teBusbarsTied.BUS23:
                                QuerySingleDdbSignal(DDB_ORDER.BUS23_COUPLER_ALARM,
                                                     (int)teDigitalFields.BUS23_COUPLER_ALARM);
                                QuerySingleDdbSignal(DDB_ORDER.BUS23_COUPLER_CLOSED,
                                                     (int)teDigitalFields.BUS23_COUPLER_CLOSED);
                                QuerySingleDdbSignal(DDB_ORDER.BUS23_CB_NOT_READY,
                                                     (int)teDigitalFields.BUS23_CB_NOT_READY);
                                break;

                            case teBusbarsTied.BUS14:
                                QuerySingleDdbSignal(DDB_ORDER.BUS14_COUPLER_ALARM,
                                                     (int)teDigitalFields.BUS14_COUPLER_ALARM);
                                QuerySingleDdbSignal(DDB_ORDER.BUS14_COUPLER_CLOSED,
                                                     (int)teDigitalFields.BUS14_COUPLER_CLOSED);
                                QuerySingleDdbSignal(DDB_ORDER.BUS14_CB_NOT_READY,
                                                     (int)teDigitalFields.BUS14_CB_NOT_READY);
                                break;

                            case teBusbarsTied.BUS24:
                                QuerySingleDdbSignal(DDB_ORDER.BUS24_COUPLER_ALARM,
                                                     (int)teDigitalFields.BUS24_COUPLER_ALARM);
                                QuerySingleDdbSignal(DDB_ORDER.BUS24_COUPLER_CLOSED,
                                                     (int)teDigitalFields.BUS24_COUPLER_CLOSED);
                                QuerySingleDdbSignal(DDB_ORDER.BUS24_CB_NOT_READY,
                                                     (int)teDigitalFields.BUS24_CB_NOT_READY);
                                break;

                            case teBusbarsTied.BUS34:
                                QuerySingleDdbSignal(DDB_ORDER.BUS34_COUPLER_ALARM,
                                                     (int)teDigitalFields.BUS34_COUPLER_ALARM);
                                QuerySingleDdbSignal(DDB_ORDER.BUS34_COUPLER_CLOSED,
                                                     (int)teDigitalFields.BUS34_COUPLER_CLOSED);
                                QuerySingleDdbSignal(DDB_ORDER.BUS34_CB_NOT_READY,
                                                     (int)teDigitalFields.BUS34_CB_NOT_READY);
                                break;

                            // An unlisted busbar pair reads no coupler signals.
                            default:
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads the CT supervision signals of feeders 1 to 6 as one range; PollP746Data calls it
        /// only in one-box mode.
        /// </summary>
        private void QueryCtDdbSignals()
        {
            QueryMultipleDdbSignals(DDB_ORDER.CTS_1,
                                    DDB_ORDER.CTS_6,
                                    (int)teDigitalFields.CTS_1,
                                    (int)teDigitalFields.CTS_6);

            // The seventh feeder exists only on P746_2M, matching its seven-feeder one-box limit.
            if (teIED.P746_2M_IED == gDqActiveIED)
            {
                QuerySingleDdbSignal(DDB_ORDER.CTS_7,
                                     (int)teDigitalFields.CTS_7);
            }
        }

        // Function to query mutliple ddb signals and storing them into measurement data base.
        // u16StartDdbOrder   Start ddb order.
        // u16EndDdbOrder     End ddb order.
        // i32StartRecNo      Measurement data base record no from where the first ddb value should be stored in.
        // i32EndRecNo        Measurement data base record no till where the last ddb value should be stored in.
        private bool QueryMultipleDdbSignals(ushort u16StartDdbOrder,
                                             ushort u16EndDdbOrder,
                                             int i32StartRecNo,
                                             int i32EndRecNo)
        {
            // Count of records user wants to read and count of records user want to store them in are not same.
            // Hence error.
            if ((u16StartDdbOrder >= u16EndDdbOrder)
                || (i32StartRecNo >= i32EndRecNo)
                || ((u16EndDdbOrder - u16StartDdbOrder) != (i32EndRecNo - i32StartRecNo)))
            {
                // Both spans must be increasing and of the same width, or nothing is read or
                // written. Example: orders 10 to 15 with records 100 to 105 pass, since both
                // differences are 5; records 100 to 104 fail. A single signal cannot pass because
                // start equals end, so QuerySingleDdbSignal covers that case.
                return false;
            }

            // The number of records written follows the length of the returned array, starting at
            // i32StartRecNo.
            bool[] boValues = null;
            // On a failed read nothing is written, so the records keep their previous value and
            // status.
            if (Communication.gCourierObj.GetMultipleDDBSignals(gDeviceAddress, u16StartDdbOrder, u16EndDdbOrder, out boValues))
            {
                // Writing into db
                for (int i = 0; i < boValues.Length; i++)
                {
                    // Value and status are written separately, so a record is marked DATA_RECEIVED
                    // only when a value arrived in this request.
                    gMeasurementData.WriteDdbField((i + i32StartRecNo),
                               teDdbSigField.CellValue,
                               boValues[i]);
                    gMeasurementData.WriteDdbField((i + i32StartRecNo),
                               teDdbSigField.DataStatus,
                               teDataStatus.DATA_RECEIVED);
                }
            }


            // Returns true whether or not the read succeeded; only a failed argument check gives
            // false, and the callers ignore the result anyway.
            return true;
        }

        // Funtion to query a ddb signal with respect to ddb order and store them into measurement data base.
        // u16DdbOrder      -> Ddb order to be queried.
        // i32RecNo         -> Record no in the measurement data base to store this ddb order value(signal value).
        private void QuerySingleDdbSignal(ushort u16DdbOrder,
                                          int i32RecNo)
        {
            // The value is written only on a successful read; a failed read leaves both value and
            // status as they were.
            bool boValue = false;
            if (Communication.gCourierObj.GetDDBSignalValueByDDBOrder(gDeviceAddress, u16DdbOrder, out boValue))
            {
                // Write value into database.
                gMeasurementData.WriteDdbField(i32RecNo,
                                               teDdbSigField.CellValue,
                                               boValue);
                // Marks the record as holding received data, alongside its value.
                gMeasurementData.WriteDdbField(i32RecNo,
                                               teDdbSigField.DataStatus,
                                               teDataStatus.DATA_RECEIVED);
            }
        }

        /// <summary>
        /// Returns true only when the shared courier error has been nonzero on five checks in a
        /// row; a zero error resets the count.
        /// </summary>
        private bool CheckCommErr(string strLogString)
        {
            // gCommErr is shared through Communication and is cleared by PollThread when a phase
            // connection starts.
            if (Communication.gCourierObj.gCommErr != 0)
            {
                // The count persists across passes. Example: three failing checks in one pass and
                // two in the next make the fifth check return true.
                i32CommErrCnt++;
                // Each failing check waits 100 ms before the caller goes on.
                Thread.Sleep(100);

                // Once the count reaches five, every later failing check also returns true, until
                // a zero error or a new phase start resets the counter.
                if (5 <= i32CommErrCnt)
                {
                    gCommErrDetected = true;
                    return true;
                }
            }
            else
            {
                i32CommErrCnt = 0;
            }

            return false;
        }

        /// <summary>
        /// Appends one line to ErrLog.txt in the application's startup folder, holding the time of
        /// day, the error count, the error type and the message.
        /// </summary>
        private void LogError(string strErrString, int i32ErrCount, uint u32ErrType)
        {
            // Any exception while opening or writing the file is swallowed, so logging never stops
            // the caller.
            try{

            // The true argument opens the file for appending and creates it if it does not exist.
            System.IO.StreamWriter objLogFile = new System.IO.StreamWriter(Application.StartupPath + @"\ErrLog.txt", true);

            string strLogFileErrString = System.DateTime.Now.TimeOfDay.ToString() +
                                    ": " +
                                    i32ErrCount.ToString() +
                                    ": " +
                                    u32ErrType.ToString() +
                                    ": " +
                                    strErrString;

            // A nonzero error type adds a communication-error marker to the line.
            if (0 != u32ErrType)
            {
                strLogFileErrString += "-> -> -> -> -> -> Communication Error Occured";
            }
            objLogFile.WriteLine(strLogFileErrString);
            objLogFile.Close();
            }
            catch {}
        }

        /// <summary>
        /// Refreshes the device data for one phase and reports success only if every step succeeds.
        /// </summary>
        bool UpdateDeviceParameters(byte bDeviceAddress, ref DeviceData deviceData)
        {
            bool boStatus = true;
            // The phase step is needed only in three-box mode over Ethernet, where one thread
            // serves several phase devices.
            if (teP746Mode.Three_Box_Mode == gDqActiveP746Mode &&
                CommunicationType.ETHERNET == ActiveCommunicationSettings.gActiveCommType)
            {
                boStatus = Communication.UpdatePhase(gDeviceAddress, ref deviceData);
            }

            // && stops at the first failing step: the zone type is not updated after a failed
            // phase update, and the voltage check status is not updated after a failed zone
            // update.
            return boStatus &&
                   Communication.UpdateZoneType(gDeviceAddress, ref deviceData) &&
                   Communication.UpdateVoltageCheckStatus(gDeviceAddress, ref deviceData);
        }
    }
}
