/*
 * Maps every digital (DDB) signal and analog quantity of a measurement database to a fixed integer
 * index, and defines the records that hold each received value. The DDB space is laid out as seven
 * back-to-back groups whose start offsets are chained from their counts, giving 351 slots. The
 * named signals form a separate chain, each built from the previous name either by +1 or by a
 * larger step that leaves room for unnamed members. The two chains meet only because the counts
 * match the named layout, so a changed count or an inserted signal must be mirrored in the other
 * chain. Each stored signal carries its value together with a teDataStatus and a timestamp.
 */
using System;

namespace Measurement_Data_Database
{
    /// <summary>
    /// Enumeration specifies whether the data has been received for the requested data structure
    /// </summary>
    public enum teDataStatus
    {
        /// <summary>
        /// DATA_NOT_RECEIVED is zero, so a freshly defaulted record or array element reads as not
        /// received; the other members follow as 1, 2 and 3.
        /// </summary>
        DATA_NOT_RECEIVED = 0,
        DATA_RECEIVED,
        DATA_UPDATED_IN_HMI,
        DATA_TIMEDOUT
    }

    /// <summary>
    /// teDbFieldType and teDdbSigField have the same four members with the same values, 1 to 4;
    /// zero has no name, so a default instance of either enum matches none of them.
    /// </summary>
    public enum teDbFieldType
    {
        CellRef = 1,
        CellValue,
        DataStatus,
        TimeStamp
    }

    public enum teDdbSigField
    {
        CellRef = 1,
        CellValue,
        DataStatus,
        TimeStamp
    }

    /// <summary>
    /// Record containing DDB Status and sequence of event information of breaker or isolator or Zone Check Status
    /// </summary>
    public struct tstDdbSignal
    {
        /// <summary>
        /// A default record has boCellValue false, eDataStatus DATA_NOT_RECEIVED and dtTimeStamp
        /// equal to DateTime.MinValue, so a false value alone cannot tell a received "off" from no
        /// data; the status field does.
        /// </summary>
        public bool boCellValue;
        public teDataStatus eDataStatus;
        public DateTime dtTimeStamp;
    }

    public struct tstAnalogVals
    {  
        /// <summary>
        /// Same three-part layout as tstDdbSignal, but with a float value for analog quantities; a
        /// default record holds 0.0 with DATA_NOT_RECEIVED.
        /// </summary>
        public float sCellValue;
        public teDataStatus eDataStatus;
        public DateTime dtTimeStamp;
    }

    /// <summary>
    /// Class defining the indexes of the items in the databases.
    /// </summary>
    public static class REC_IDX
    {
        #region DDB Related Defintions
        /// <summary>
        /// Group sizes. Each group start below is the previous start plus the previous count, so
        /// changing one count shifts every later group.
        /// </summary>
        public const int NO_OF_CB_DDB_SIGNALS = 63;
        public const int NO_OF_BUS_COUPLER_DDB_SIGNALS = 18;
        public const int NO_OF_ISO_DDB_SIGNALS = 168;
        public const int NO_OF_BB_ISO_DDB_SIGNALS = 36;
        public const int NO_OF_CTS_DDB_SIGNALS = 7;
        public const int NO_OF_COMMON_DDB_SIGNALS = 17;
        public const int NO_OF_ALARM_DDB_SIGNALS = 42;
        public const int CB_DDB_SIG_START = 0;
        /// <summary>
        /// The resulting starts are: breakers 0, bus couplers 63, isolators 81, busbar isolators
        /// 249, CTS 285, common 292, alarms 309.
        /// </summary>
        public const int BUS_COUPLER_DDB_SIG_START = CB_DDB_SIG_START + NO_OF_CB_DDB_SIGNALS;
        public const int ISO_DDB_SIG_START = BUS_COUPLER_DDB_SIG_START + NO_OF_BUS_COUPLER_DDB_SIGNALS;
        /// <summary>
        /// Integer division splits the isolator block in half: 168 / 2 = 84, so the BB3/BB4 half
        /// starts at 81 + 84 = 165; an odd count would round down.
        /// </summary>
        public const int ISO_DDB_SIG_START_BB3 = ISO_DDB_SIG_START + NO_OF_ISO_DDB_SIGNALS / 2;
        public const int BB_ISO_DDB_SIG_START = ISO_DDB_SIG_START + NO_OF_ISO_DDB_SIGNALS;
        public const int CTS_DDB_SIG_START = BB_ISO_DDB_SIG_START + NO_OF_BB_ISO_DDB_SIGNALS;
        public const int COMMON_DDB_SIG_START = CTS_DDB_SIG_START + NO_OF_CTS_DDB_SIGNALS;
        public const int ALARM_DDB_SIG_START = COMMON_DDB_SIG_START + NO_OF_COMMON_DDB_SIGNALS;

        /// <summary>
        /// 63 + 18 + 168 + 36 + 7 + 17 + 42 = 351, one past the last slot of the alarm group.
        /// </summary>
        public const int TOTAL_NO_OF_DDB_SIGNALS = ALARM_DDB_SIG_START + NO_OF_ALARM_DDB_SIGNALS;

        #region CB STATUS RELATED DEFINES
        /* No.of DDB signals related to the CB: 63
        * Starts from 0 */
        public const int CB1_ALARM_DDB = CB_DDB_SIG_START;
        /// <summary>
        /// Each breaker owns an alarm/closed pair, so CBn_ALARM_DDB is 2(n − 1) and its closed
        /// signal is the next index.
        /// </summary>
        public const int CB1_CLOSED_DDB = CB1_ALARM_DDB + 1;

        /// <summary>
        /// Adding 9 to CB1_CLOSED_DDB (1) gives 10, which steps over indices 2 to 9 held by the
        /// unnamed pairs of breakers 2 to 5.
        /// </summary>
        public const int CB6_ALARM_DDB = CB1_CLOSED_DDB + 9;
        public const int CB6_CLOSED_DDB = CB6_ALARM_DDB + 1;
        public const int CB7_ALARM_DDB = CB6_CLOSED_DDB + 1;
        public const int CB7_CLOSED_DDB = CB7_ALARM_DDB + 1;

        /// <summary>
        /// 13 + 21 = 34 = 2 × 17, stepping over the ten pairs of breakers 8 to 17.
        /// </summary>
        public const int CB18_ALARM_DDB = CB7_CLOSED_DDB + 21;
        public const int CB18_CLOSED_DDB = CB18_ALARM_DDB + 1;
        public const int CB19_ALARM_DDB = CB18_CLOSED_DDB + 1;
        public const int CB19_CLOSED_DDB = CB19_ALARM_DDB + 1;

        /// <summary>
        /// 37 + 3 = 40, leaving 38 and 39 for breaker 20.
        /// </summary>
        public const int CB21_ALARM_DDB = CB19_CLOSED_DDB + 3;
        public const int CB21_CLOSED_DDB = CB21_ALARM_DDB + 1;

        /// <summary>
        /// Healthy flags start at 42, right after the 21 alarm/closed pairs at 0 to 41, with one
        /// index per breaker: CBn_HEALTHY_DDB = 42 + (n − 1).
        /// </summary>
        public const int CB1_HEALTHY_DDB = CB21_CLOSED_DDB + 1;

        public const int CB6_HEALTHY_DDB = CB1_HEALTHY_DDB + 5;
        public const int CB7_HEALTHY_DDB = CB6_HEALTHY_DDB + 1;

        /// <summary>
        /// 48 + 11 = 59, and later 60 + 2 = 62, so the 21 healthy flags end at 62 and the breaker
        /// names fill exactly the 63 slots of their group.
        /// </summary>
        public const int CB18_HEALTHY_DDB = CB7_HEALTHY_DDB + 11;
        public const int CB19_HEALTHY_DDB = CB18_HEALTHY_DDB + 1;

        public const int CB21_HEALTHY_DDB = CB19_HEALTHY_DDB + 2;
        #endregion

        #region BUS COUPLER STATUS RELATED DEFINES
        /// <summary>
        /// This is 63. It equals BUS_COUPLER_DDB_SIG_START only because the breaker names fill
        /// indices 0 to 62.
        /// </summary>
        public const int BUS12_COUPLER_ALARM = CB21_HEALTHY_DDB + 1;
        public const int BUS12_COUPLER_CLOSED = BUS12_COUPLER_ALARM + 1;
        public const int BUS13_COUPLER_ALARM = BUS12_COUPLER_CLOSED + 1;
        public const int BUS13_COUPLER_CLOSED = BUS13_COUPLER_ALARM + 1;
        public const int BUS23_COUPLER_ALARM = BUS13_COUPLER_CLOSED + 1;
        public const int BUS23_COUPLER_CLOSED = BUS23_COUPLER_ALARM + 1;
        public const int BUS14_COUPLER_ALARM = BUS23_COUPLER_CLOSED + 1;
        public const int BUS14_COUPLER_CLOSED = BUS14_COUPLER_ALARM + 1;
        public const int BUS24_COUPLER_ALARM = BUS14_COUPLER_CLOSED + 1;
        public const int BUS24_COUPLER_CLOSED = BUS24_COUPLER_ALARM + 1;
        public const int BUS34_COUPLER_ALARM = BUS24_COUPLER_CLOSED + 1;
        public const int BUS34_COUPLER_CLOSED = BUS34_COUPLER_ALARM + 1;
        /// <summary>
        /// After the six alarm/closed pairs at 63 to 74 come six ready flags at 75 to 80, in the
        /// same bus-pair order.
        /// </summary>
        public const int BUS12_COUPLER_READY = BUS34_COUPLER_CLOSED + 1;
        public const int BUS13_COUPLER_READY = BUS12_COUPLER_READY + 1;
        public const int BUS23_COUPLER_READY = BUS13_COUPLER_READY + 1;
        public const int BUS14_COUPLER_READY = BUS23_COUPLER_READY + 1;
        public const int BUS24_COUPLER_READY = BUS14_COUPLER_READY + 1;
        public const int BUS34_COUPLER_READY = BUS24_COUPLER_READY + 1;
        #endregion


        #region ISOLATOR STATUS RELATED DEFINES
        /// <summary>
        /// This is 81, the isolator group start. Each isolator has four entries (alarm and closed
        /// for BB1, then for BB2), so ISOn_ALARM_BB1 = 81 + 4(n − 1).
        /// </summary>
        public const int ISO1_ALARM_BB1 = BUS34_COUPLER_READY + 1;
        public const int ISO1_CLOSED_BB1 = ISO1_ALARM_BB1 + 1;
        public const int ISO1_ALARM_BB2 = ISO1_CLOSED_BB1 + 1;
        public const int ISO1_CLOSED_BB2 = ISO1_ALARM_BB2 + 1;

        /// <summary>
        /// 84 + 17 = 101 = 81 + 4 × 5, stepping over the 16 slots of isolators 2 to 5.
        /// </summary>
        public const int ISO6_ALARM_BB1 = ISO1_CLOSED_BB2 + 17;
        public const int ISO6_CLOSED_BB1 = ISO6_ALARM_BB1 + 1;
        public const int ISO6_ALARM_BB2 = ISO6_CLOSED_BB1 + 1;
        public const int ISO6_CLOSED_BB2 = ISO6_ALARM_BB2 + 1;
        public const int ISO7_ALARM_BB1 = ISO6_CLOSED_BB2 + 1;
        public const int ISO7_CLOSED_BB1 = ISO7_ALARM_BB1 + 1;
        public const int ISO7_ALARM_BB2 = ISO7_CLOSED_BB1 + 1;
        public const int ISO7_CLOSED_BB2 = ISO7_ALARM_BB2 + 1;

        /// <summary>
        /// 108 + 41 = 149 = 81 + 4 × 17, stepping over isolators 8 to 17.
        /// </summary>
        public const int ISO18_ALARM_BB1 = ISO7_CLOSED_BB2 + 41;
        public const int ISO18_CLOSED_BB1 = ISO18_ALARM_BB1 + 1;
        public const int ISO18_ALARM_BB2 = ISO18_CLOSED_BB1 + 1;
        public const int ISO18_CLOSED_BB2 = ISO18_ALARM_BB2 + 1;
        public const int ISO19_ALARM_BB1 = ISO18_CLOSED_BB2 + 1;
        public const int ISO19_CLOSED_BB1 = ISO19_ALARM_BB1 + 1;
        public const int ISO19_ALARM_BB2 = ISO19_CLOSED_BB1 + 1;
        public const int ISO19_CLOSED_BB2 = ISO19_ALARM_BB2 + 1;
        public const int ISO20_ALARM_BB1 = ISO19_CLOSED_BB2 + 1;
        public const int ISO20_CLOSED_BB1 = ISO20_ALARM_BB1 + 1;
        public const int ISO20_ALARM_BB2 = ISO20_CLOSED_BB1 + 1;
        public const int ISO20_CLOSED_BB2 = ISO20_ALARM_BB2 + 1;
        public const int ISO21_ALARM_BB1 = ISO20_CLOSED_BB2 + 1;
        public const int ISO21_CLOSED_BB1 = ISO21_ALARM_BB1 + 1;
        public const int ISO21_ALARM_BB2 = ISO21_CLOSED_BB1 + 1;
        public const int ISO21_CLOSED_BB2 = ISO21_ALARM_BB2 + 1;

        /// <summary>
        /// ISO21_CLOSED_BB2 is 164, so this is 165, matching ISO_DDB_SIG_START_BB3; the BB3/BB4
        /// half repeats the four-per-isolator pattern from here.
        /// </summary>
        public const int ISO1_ALARM_BB3 = ISO21_CLOSED_BB2 + 1;
        public const int ISO1_CLOSED_BB3 = ISO1_ALARM_BB3 + 1;
        public const int ISO1_ALARM_BB4 = ISO1_CLOSED_BB3 + 1;
        public const int ISO1_CLOSED_BB4 = ISO1_ALARM_BB4 + 1;

        /// <summary>
        /// 168 + 17 = 185 = 165 + 4 × 5.
        /// </summary>
        public const int ISO6_ALARM_BB3 = ISO1_CLOSED_BB4 + 17;
        public const int ISO6_CLOSED_BB3 = ISO6_ALARM_BB3 + 1;
        public const int ISO6_ALARM_BB4 = ISO6_CLOSED_BB3 + 1;
        public const int ISO6_CLOSED_BB4 = ISO6_ALARM_BB4 + 1;
        public const int ISO7_ALARM_BB3 = ISO6_CLOSED_BB4 + 1;
        public const int ISO7_CLOSED_BB3 = ISO7_ALARM_BB3 + 1;
        public const int ISO7_ALARM_BB4 = ISO7_CLOSED_BB3 + 1;
        public const int ISO7_CLOSED_BB4 = ISO7_ALARM_BB4 + 1;

        /// <summary>
        /// 192 + 29 = 221 = 165 + 4 × 14, stepping over isolators 8 to 14.
        /// </summary>
        public const int ISO15_ALARM_BB3 = ISO7_CLOSED_BB4 + 29;
        public const int ISO15_CLOSED_BB3 = ISO15_ALARM_BB3 + 1;
        public const int ISO15_ALARM_BB4 = ISO15_CLOSED_BB3 + 1;
        public const int ISO15_CLOSED_BB4 = ISO15_ALARM_BB4 + 1;
        public const int ISO16_ALARM_BB3 = ISO15_CLOSED_BB4 + 1;
        public const int ISO16_CLOSED_BB3 = ISO16_ALARM_BB3 + 1;
        public const int ISO16_ALARM_BB4 = ISO16_CLOSED_BB3 + 1;
        public const int ISO16_CLOSED_BB4 = ISO16_ALARM_BB4 + 1;

        /// <summary>
        /// 228 + 5 = 233, leaving 229 to 232 for isolator 17.
        /// </summary>
        public const int ISO18_ALARM_BB3 = ISO16_CLOSED_BB4 + 5;
        public const int ISO18_CLOSED_BB3 = ISO18_ALARM_BB3 + 1;
        public const int ISO18_ALARM_BB4 = ISO18_CLOSED_BB3 + 1;
        public const int ISO18_CLOSED_BB4 = ISO18_ALARM_BB4 + 1;
        public const int ISO19_ALARM_BB3 = ISO18_CLOSED_BB4 + 1;
        public const int ISO19_CLOSED_BB3 = ISO19_ALARM_BB3 + 1;
        public const int ISO19_ALARM_BB4 = ISO19_CLOSED_BB3 + 1;
        public const int ISO19_CLOSED_BB4 = ISO19_ALARM_BB4 + 1;
        public const int ISO20_ALARM_BB3 = ISO19_CLOSED_BB4 + 1;
        public const int ISO20_CLOSED_BB3 = ISO20_ALARM_BB3 + 1;
        public const int ISO20_ALARM_BB4 = ISO20_CLOSED_BB3 + 1;
        public const int ISO20_CLOSED_BB4 = ISO20_ALARM_BB4 + 1;
        public const int ISO21_ALARM_BB3 = ISO20_CLOSED_BB4 + 1;
        public const int ISO21_CLOSED_BB3 = ISO21_ALARM_BB3 + 1;
        public const int ISO21_ALARM_BB4 = ISO21_CLOSED_BB3 + 1;
        /// <summary>
        /// This is 248, the last isolator slot before the busbar isolator group at 249.
        /// </summary>
        public const int ISO21_CLOSED_BB4 = ISO21_ALARM_BB4 + 1;
        #endregion

        #region BUSBAR ISOLATOR STATUS RELATED DEFINES
        /// <summary>
        /// Each bus pair gets six entries: its own alarm/closed, then alarm/closed for each of the
        /// two busbars it joins, covering 249 to 284. These ushort constants are set from int
        /// constant expressions, which C# accepts only while the value fits in 0 to 65535.
        /// </summary>
        public const ushort BB12_ISO_ALARM = ISO21_CLOSED_BB4 + 1;
        public const ushort BB12_ISO_CLOSED = BB12_ISO_ALARM + 1;
        public const ushort BB12_ISO_BB1_ALARM = BB12_ISO_CLOSED + 1;
        public const ushort BB12_ISO_BB1_CLOSED = BB12_ISO_BB1_ALARM + 1;
        public const ushort BB12_ISO_BB2_ALARM = BB12_ISO_BB1_CLOSED + 1;
        public const ushort BB12_ISO_BB2_CLOSED = BB12_ISO_BB2_ALARM + 1;
        public const ushort BB13_ISO_ALARM = BB12_ISO_BB2_CLOSED + 1;
        public const ushort BB13_ISO_CLOSED = BB13_ISO_ALARM + 1;
        public const ushort BB13_ISO_BB1_ALARM = BB13_ISO_CLOSED + 1;
        public const ushort BB13_ISO_BB1_CLOSED = BB13_ISO_BB1_ALARM + 1;
        public const ushort BB13_ISO_BB3_ALARM = BB13_ISO_BB1_CLOSED + 1;
        public const ushort BB13_ISO_BB3_CLOSED = BB13_ISO_BB3_ALARM + 1;
        public const ushort BB23_ISO_ALARM = BB13_ISO_BB3_CLOSED + 1;
        public const ushort BB23_ISO_CLOSED = BB23_ISO_ALARM + 1;
        public const ushort BB23_ISO_BB2_ALARM = BB23_ISO_CLOSED + 1;
        public const ushort BB23_ISO_BB2_CLOSED = BB23_ISO_BB2_ALARM + 1;
        public const ushort BB23_ISO_BB3_ALARM = BB23_ISO_BB2_CLOSED + 1;
        public const ushort BB23_ISO_BB3_CLOSED = BB23_ISO_BB3_ALARM + 1;
        public const ushort BB14_ISO_ALARM = BB23_ISO_BB3_CLOSED + 1;
        public const ushort BB14_ISO_CLOSED = BB14_ISO_ALARM + 1;
        public const ushort BB14_ISO_BB1_ALARM = BB14_ISO_CLOSED + 1;
        public const ushort BB14_ISO_BB1_CLOSED = BB14_ISO_BB1_ALARM + 1;
        public const ushort BB14_ISO_BB4_ALARM = BB14_ISO_BB1_CLOSED + 1;
        public const ushort BB14_ISO_BB4_CLOSED = BB14_ISO_BB4_ALARM + 1;
        public const ushort BB24_ISO_ALARM = BB14_ISO_BB4_CLOSED + 1;
        public const ushort BB24_ISO_CLOSED = BB24_ISO_ALARM + 1;
        public const ushort BB24_ISO_BB2_ALARM = BB24_ISO_CLOSED + 1;
        public const ushort BB24_ISO_BB2_CLOSED = BB24_ISO_BB2_ALARM + 1;
        public const ushort BB24_ISO_BB4_ALARM = BB24_ISO_BB2_CLOSED + 1;
        public const ushort BB24_ISO_BB4_CLOSED = BB24_ISO_BB4_ALARM + 1;
        public const ushort BB34_ISO_ALARM = BB24_ISO_BB4_CLOSED + 1;
        public const ushort BB34_ISO_CLOSED = BB34_ISO_ALARM + 1;
        public const ushort BB34_ISO_BB3_ALARM = BB34_ISO_CLOSED + 1;
        public const ushort BB34_ISO_BB3_CLOSED = BB34_ISO_BB3_ALARM + 1;
        public const ushort BB34_ISO_BB4_ALARM = BB34_ISO_BB3_CLOSED + 1;
        public const ushort BB34_ISO_BB4_CLOSED = BB34_ISO_BB4_ALARM + 1;
        #endregion

        #region CTS INDICATION RELATED DEFINES
        /// <summary>
        /// This is 285. CTS_6 = 290 and CTS_7 = 291 is the last of the seven CTS slots, leaving 286
        /// to 289 unnamed.
        /// </summary>
        public const int CTS_1 = BB34_ISO_BB4_CLOSED + 1;
        public const int CTS_6 = CTS_1 + 5;
        public const int CTS_7 = CTS_6 + 1;
        #endregion

        #region CZONE DDB SIGNAL DEFINES
        /// <summary>
        /// This is 292, the common group start: the four zone differential blocks come first, then
        /// the check zone (CZ) at 296.
        /// </summary>
        public const int DIFF_Z1_BLOCKED = CTS_7 + 1;
        public const int DIFF_Z2_BLOCKED = DIFF_Z1_BLOCKED + 1;
        public const int DIFF_Z3_BLOCKED = DIFF_Z2_BLOCKED + 1;
        public const int DIFF_Z4_BLOCKED = DIFF_Z3_BLOCKED + 1;
        public const int DIFF_CZ_BLOCKED = DIFF_Z4_BLOCKED + 1;
        /// <summary>
        /// Breaker-fail zone blocks take 297 to 300.
        /// </summary>
        public const ushort CBF_Z1_BLOCKED = DIFF_CZ_BLOCKED + 1;
        public const ushort CBF_Z2_BLOCKED = CBF_Z1_BLOCKED + 1;
        public const ushort CBF_Z3_BLOCKED = CBF_Z2_BLOCKED + 1;
        public const ushort CBF_Z4_BLOCKED = CBF_Z3_BLOCKED + 1;
        #endregion

        #region DDB_TRIP STATUS
        /// <summary>
        /// Back-trip flags take 301 to 304, one per zone.
        /// </summary>
        public const ushort CBF_BACKTRIP_Z1 = CBF_Z4_BLOCKED + 1;
        public const ushort CBF_BACKTRIP_Z2 = CBF_BACKTRIP_Z1 + 1;
        public const ushort CBF_BACKTRIP_Z3 = CBF_BACKTRIP_Z2 + 1;
        public const ushort CBF_BACKTRIP_Z4 = CBF_BACKTRIP_Z3 + 1;

        /// <summary>
        /// Differential trip flags take 305 to 308, one per zone.
        /// </summary>
        public const ushort DDB_BUS_IDIFF_TRIP_Z1 = CBF_BACKTRIP_Z4 + 1;
        public const ushort DDB_BUS_IDIFF_TRIP_Z2 = DDB_BUS_IDIFF_TRIP_Z1 + 1;
        public const ushort DDB_BUS_IDIFF_TRIP_Z3 = DDB_BUS_IDIFF_TRIP_Z2 + 1;
        public const ushort DDB_BUS_IDIFF_TRIP_Z4 = DDB_BUS_IDIFF_TRIP_Z3 + 1;
        public const ushort DDB_INHIBIT_BUSDIFF_CZ = DDB_BUS_IDIFF_TRIP_Z4 + 1;
        #endregion

        #region DDB_COMMON START DEFINES
        public const ushort CKT_FLT_Z1 = DDB_INHIBIT_BUSDIFF_CZ;
        public const ushort CKT_FLT_Z2 = CKT_FLT_Z1 + 1;
        public const ushort CKT_FLT_Z3 = CKT_FLT_Z2 + 1;
        public const ushort CKT_FLT_Z4 = CKT_FLT_Z3 + 1;
        public const ushort CKT_FLT_CZ = CKT_FLT_Z4 + 1;
        public const ushort DDB_VTS_INDICATION = CKT_FLT_CZ + 1;
        public const ushort DDB_CTS_INDICATION = DDB_VTS_INDICATION + 1;
        public const ushort DDB_BREAKER_FAIL_ALARM = DDB_CTS_INDICATION + 1;
        #endregion

        #region ALARM DDB START DEFINES
        /// <summary>
        /// Failure alarms take one slot per breaker: T18 is T1 + 17 and T21 is T19 + 2, stepping
        /// over the unnamed T20.
        /// </summary>
        public const ushort CB_FAIL_ALM_T1 = DDB_BREAKER_FAIL_ALARM + 1;
        public const ushort CB_FAIL_ALM_T18 = CB_FAIL_ALM_T1 + 17;
        public const ushort CB_FAIL_ALM_T19 = CB_FAIL_ALM_T18 + 1;
        public const ushort CB_FAIL_ALM_T21 = CB_FAIL_ALM_T19 + 2;
        /// <summary>
        /// Six failure entries follow, in the same bus-pair order as the coupler group.
        /// </summary>
        public const ushort CB_FAIL_BUS12_CB = CB_FAIL_ALM_T21 + 1;
        public const ushort CB_FAIL_BUS13_CB = CB_FAIL_BUS12_CB + 1;
        public const ushort CB_FAIL_BUS23_CB = CB_FAIL_BUS13_CB + 1;
        public const ushort CB_FAIL_BUS14_CB = CB_FAIL_BUS23_CB + 1;
        public const ushort CB_FAIL_BUS24_CB = CB_FAIL_BUS14_CB + 1;
        public const ushort CB_FAIL_BUS34_CB = CB_FAIL_BUS24_CB + 1;
        /// <summary>
        /// Four in-test alarms for zones 1 to 4, followed by one breaker-status and one
        /// isolator-status alarm.
        /// </summary>
        public const ushort Z1_INTEST_ALARM = CB_FAIL_BUS34_CB + 1;
        public const ushort Z2_INTEST_ALARM = Z1_INTEST_ALARM + 1;
        public const ushort Z3_INTEST_ALARM = Z2_INTEST_ALARM + 1;
        public const ushort Z4_INTEST_ALARM = Z3_INTEST_ALARM + 1;
        public const ushort CB_STATUS_ALARM = Z4_INTEST_ALARM + 1;
        public const ushort ISO_STATUS_ALARM = CB_STATUS_ALARM + 1;
        #endregion

        #endregion DDB Related Defintions

        #region ANALOGUE ADDRESS START DEFINES
        /* Permanent current values : 0 */
        /* CT Primary : 21 */
        public const int CT_PRIMARY_START = 0;
        /// <summary>
        /// The 21 CT primary values sit at 0 to 20, so the feeder data begins at 21.
        /// </summary>
        private const int NO_OF_CT_PRIMARY = 21;

        /* Feeder data for one group with 1.33 feeders mode 2 box scheme : 28 */
        public const int FDR_1_BOX_START = CT_PRIMARY_START + NO_OF_CT_PRIMARY;
        /// <summary>
        /// 28 equals MAX_NO_OF_FEEDERS_IN_1_BOX_MODE × NO_OF_VALUES_PER_FEEDER_IN_ONE_BOX_MODE = 7
        /// × 4, covering 21 to 48.
        /// </summary>
        private const int NO_OF_FDR_VALUES_1_BOX = 28;

        /* Feeder data for one group with 3 feeders in mode 2 box scheme : 21 */
        public const int FDR_3_BOX_START = FDR_1_BOX_START + NO_OF_FDR_VALUES_1_BOX;
        /// <summary>
        /// 21 values at 49 to 69.
        /// </summary>
        private const int NO_OF_FDR_VALUES_3_BOX = 21;

        /// <summary>
        /// Five blocks of six values each: zone 1 at 70, zone 2 at 76, zone 3 at 82, zone 4 at 88,
        /// check zone at 94.
        /// </summary>
        public const int ZONE1_DIFF_BIAS_START = FDR_3_BOX_START + NO_OF_FDR_VALUES_3_BOX;
        public const int ZONE2_DIFF_BIAS_START = ZONE1_DIFF_BIAS_START + 6;
        public const int ZONE3_DIFF_BIAS_START = ZONE2_DIFF_BIAS_START + 6;
        public const int ZONE4_DIFF_BIAS_START = ZONE3_DIFF_BIAS_START + 6;
        public const int CZ_ZONE_DIFF_BIAS_START = ZONE4_DIFF_BIAS_START + 6;

        /// <summary>
        /// This is 100. The total adds five voltage slots, so the analog space holds 105 values,
        /// indices 0 to 104.
        /// </summary>
        public const int ZONE_VOLTS_START = CZ_ZONE_DIFF_BIAS_START + 6;

        #region MACROS RELATED/USED TO DEFINE ANALOGUE ADDRESSES
        /* One feeder box mode can support up to 7 feeders
         * so taking it as 7 to represent max no.of feeders supported
         */
        private const int MAX_NO_OF_FEEDERS_IN_1_BOX_MODE = 7;
        /* In one box scheme mode the no.of values
         * related to the feeder is 4
         * ie., 1.Status of the feeder polarity(inverted/ normal)
         *      2.Primary current of the feeder
         *      3.Secondary current of the feeder
         *      4.Angle of the feeder
         */
        private const int NO_OF_VALUES_PER_FEEDER_IN_ONE_BOX_MODE = 4;
        #endregion

        /* Total no.of analog quantities */
        public const int TOTAL_NO_OF_ANALOG_QUANTITIES = ZONE_VOLTS_START + 5;
        #endregion ANALOGUE ADDRESS START DEFINES
    }
}
