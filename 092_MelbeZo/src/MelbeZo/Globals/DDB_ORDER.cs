/*
 * Holds a set of shared ushort values, one per named signal, grouped under section comments. Every
 * field is static and mutable, and none has an initializer. So each holds 0 until outside code
 * assigns it, and all of them read the same until then. Any code in the process can read or
 * overwrite them, and nothing here orders or locks those writes.
 */
namespace MelbeZo.Globals
{
    /// <summary>
    /// The class has no constructor logic or instance members, so creating an instance gives access
    /// to nothing extra. All state lives in the static fields.
    /// </summary>
    public class DDB_ORDER
    {
        /// <summary>
        /// CBS       
        /// </summary>
        public static ushort CB1_ALARM;
        /// <summary>
        /// Fields come in ALARM and CLOSED pairs per name. Nothing links the two members of a pair,
        /// so each must be assigned on its own. A ushort holds 0 to 65535: an int above that needs
        /// a cast, and in an unchecked context 65536 wraps to 0.
        /// </summary>
        public static ushort CB1_CLOSED;
        public static ushort CB6_ALARM;
        public static ushort CB6_CLOSED;
        public static ushort CB7_ALARM;
        public static ushort CB7_CLOSED;
        public static ushort CB18_ALARM;
        public static ushort CB18_CLOSED;
        public static ushort CB19_ALARM;
        public static ushort CB19_CLOSED;
        public static ushort CB21_ALARM;
        public static ushort CB21_CLOSED;

        /// <summary>
        /// This NOT_READY group uses the same six numbers as the pairs above (1, 6, 7, 18, 19, 21).
        /// A new number added to one list is not reflected in the other automatically.
        /// </summary>
        public static ushort CB1_NOT_READY;
        public static ushort CB6_NOT_READY;
        public static ushort CB7_NOT_READY;
        public static ushort CB18_NOT_READY;
        public static ushort CB19_NOT_READY;
        public static ushort CB21_NOT_READY;

        /// <summary>
        /// COUPLERS
        /// </summary>
        public static ushort BUS12_COUPLER_ALARM;
        /// <summary>
        /// The six two-digit names cover every pairing of 1 to 4, in the order 12, 13, 23, 14, 24,
        /// 34. The later NOT_READY and CB_FAIL groups repeat that order.
        /// </summary>
        public static ushort BUS12_COUPLER_CLOSED;
        public static ushort BUS13_COUPLER_ALARM;
        public static ushort BUS13_COUPLER_CLOSED;
        public static ushort BUS23_COUPLER_ALARM;
        public static ushort BUS23_COUPLER_CLOSED;
        public static ushort BUS14_COUPLER_ALARM;
        public static ushort BUS14_COUPLER_CLOSED;
        public static ushort BUS24_COUPLER_ALARM;
        public static ushort BUS24_COUPLER_CLOSED;
        public static ushort BUS34_COUPLER_ALARM;
        public static ushort BUS34_COUPLER_CLOSED;

        /// <summary>
        /// Same six pairings and order as the coupler fields just above, one NOT_READY value each.
        /// </summary>
        public static ushort BUS12_CB_NOT_READY;
        public static ushort BUS13_CB_NOT_READY;
        public static ushort BUS23_CB_NOT_READY;
        public static ushort BUS14_CB_NOT_READY;
        public static ushort BUS24_CB_NOT_READY;
        public static ushort BUS34_CB_NOT_READY;

        /// <summary>
        /// DC'S 
        /// </summary>
        public static ushort Q_BB12_ALARM;
        /// <summary>
        /// Each Q_BBxy group has its own ALARM/CLOSED pair plus one pair per digit in its name. For
        /// example, Q_BB13 carries BB1 and BB3, and Q_BB34 carries BB3 and BB4.
        /// </summary>
        public static ushort Q_BB12_CLOSED;
        public static ushort Q_BB12_BB1_ALARM;
        public static ushort Q_BB12_BB1_CLOSED;
        public static ushort Q_BB12_BB2_ALARM;
        public static ushort Q_BB12_BB2_CLOSED;

        public static ushort Q_BB13_ALARM;
        public static ushort Q_BB13_CLOSED;
        public static ushort Q_BB13_BB1_ALARM;
        public static ushort Q_BB13_BB1_CLOSED;
        public static ushort Q_BB13_BB3_ALARM;
        public static ushort Q_BB13_BB3_CLOSED;

        public static ushort Q_BB14_ALARM;
        public static ushort Q_BB14_CLOSED;
        public static ushort Q_BB14_BB1_ALARM;
        public static ushort Q_BB14_BB1_CLOSED;
        public static ushort Q_BB14_BB4_ALARM;
        public static ushort Q_BB14_BB4_CLOSED;

        public static ushort Q_BB23_ALARM;
        public static ushort Q_BB23_CLOSED;
        public static ushort Q_BB23_BB2_ALARM;
        public static ushort Q_BB23_BB2_CLOSED;
        public static ushort Q_BB23_BB3_ALARM;
        public static ushort Q_BB23_BB3_CLOSED;

        public static ushort Q_BB24_ALARM;
        public static ushort Q_BB24_CLOSED;
        public static ushort Q_BB24_BB2_ALARM;
        public static ushort Q_BB24_BB2_CLOSED;
        public static ushort Q_BB24_BB4_ALARM;
        public static ushort Q_BB24_BB4_CLOSED;

        public static ushort Q_BB34_ALARM;
        public static ushort Q_BB34_CLOSED;
        public static ushort Q_BB34_BB3_ALARM;
        public static ushort Q_BB34_BB3_CLOSED;
        public static ushort Q_BB34_BB4_ALARM;
        public static ushort Q_BB34_BB4_CLOSED;

        /// <summary>
        /// Q1, Q6, Q7, Q18, Q19, Q20 and Q21 each carry all four BB1 to BB4 pairs, for eight fields
        /// per group.
        /// </summary>
        public static ushort Q1_BB1_ALARM;
        public static ushort Q1_BB1_CLOSED;
        public static ushort Q1_BB2_ALARM;
        public static ushort Q1_BB2_CLOSED;
        public static ushort Q1_BB3_ALARM;
        public static ushort Q1_BB3_CLOSED;
        public static ushort Q1_BB4_ALARM;
        public static ushort Q1_BB4_CLOSED;

        public static ushort Q6_BB1_ALARM;
        public static ushort Q6_BB1_CLOSED;
        public static ushort Q6_BB2_ALARM;
        public static ushort Q6_BB2_CLOSED;
        public static ushort Q6_BB3_ALARM;
        public static ushort Q6_BB3_CLOSED;
        public static ushort Q6_BB4_ALARM;
        public static ushort Q6_BB4_CLOSED;

        public static ushort Q7_BB1_ALARM;
        public static ushort Q7_BB1_CLOSED;
        public static ushort Q7_BB2_ALARM;
        public static ushort Q7_BB2_CLOSED;
        public static ushort Q7_BB3_ALARM;
        public static ushort Q7_BB3_CLOSED;
        public static ushort Q7_BB4_ALARM;
        public static ushort Q7_BB4_CLOSED;

        /// <summary>
        /// Q15 and Q16 differ from the other single-number groups: they carry only the BB3 and BB4
        /// pairs.
        /// </summary>
        public static ushort Q15_BB3_ALARM;
        public static ushort Q15_BB3_CLOSED;
        public static ushort Q15_BB4_ALARM;
        public static ushort Q15_BB4_CLOSED;

        public static ushort Q16_BB3_ALARM;
        public static ushort Q16_BB3_CLOSED;
        public static ushort Q16_BB4_ALARM;
        public static ushort Q16_BB4_CLOSED;

        public static ushort Q18_BB1_ALARM;
        public static ushort Q18_BB1_CLOSED;
        public static ushort Q18_BB2_ALARM;
        public static ushort Q18_BB2_CLOSED;
        public static ushort Q18_BB3_ALARM;
        public static ushort Q18_BB3_CLOSED;
        public static ushort Q18_BB4_ALARM;
        public static ushort Q18_BB4_CLOSED;

        public static ushort Q19_BB1_ALARM;
        public static ushort Q19_BB1_CLOSED;
        public static ushort Q19_BB2_ALARM;
        public static ushort Q19_BB2_CLOSED;
        public static ushort Q19_BB3_ALARM;
        public static ushort Q19_BB3_CLOSED;
        public static ushort Q19_BB4_ALARM;
        public static ushort Q19_BB4_CLOSED;

        public static ushort Q20_BB1_ALARM;
        public static ushort Q20_BB1_CLOSED;
        public static ushort Q20_BB2_ALARM;
        public static ushort Q20_BB2_CLOSED;
        public static ushort Q20_BB3_ALARM;
        public static ushort Q20_BB3_CLOSED;
        public static ushort Q20_BB4_ALARM;
        public static ushort Q20_BB4_CLOSED;

        public static ushort Q21_BB1_ALARM;
        public static ushort Q21_BB1_CLOSED;
        public static ushort Q21_BB2_ALARM;
        public static ushort Q21_BB2_CLOSED;
        public static ushort Q21_BB3_ALARM;
        public static ushort Q21_BB3_CLOSED;
        public static ushort Q21_BB4_ALARM;
        public static ushort Q21_BB4_CLOSED;

        /// <summary>
        /// CT ALARMS
        /// </summary>
        public static ushort CTS_1;
        /// <summary>
        /// Only 1, 6 and 7 appear here, a subset of the six CB numbers declared at the top.
        /// </summary>
        public static ushort CTS_6;
        public static ushort CTS_7;


        /// <summary>
        /// DIFFERENTIAL PROTECTION 
        /// </summary>
        public static ushort DIFF_Z1_BLOCKED;
        /// <summary>
        /// The suffixes are Z1 to Z4 plus CZ. The CBF_..._BLOCKED and CKT_FLT groups use the same
        /// five, while the backtrip, trip and in-test groups stop at Z4.
        /// </summary>
        public static ushort DIFF_Z2_BLOCKED;
        public static ushort DIFF_Z3_BLOCKED;
        public static ushort DIFF_Z4_BLOCKED;
        public static ushort DIFF_CZ_BLOCKED;

        /// <summary>
        /// The DDB_ prefix here and on later fields is only part of the name. These fields have the
        /// same ushort type and default of 0 as the rest.
        /// </summary>
        public static ushort DDB_INHIBIT_BUSDIFF_CZ;

        /// <summary>
        /// CIRCUIT BREAKER FAILURE 
        /// </summary>
        public static ushort CBF_Z1_BLOCKED;
        /// <summary>
        /// Same five-suffix layout (Z1 to Z4, then CZ) as the DIFF_..._BLOCKED fields above.
        /// </summary>
        public static ushort CBF_Z2_BLOCKED;
        public static ushort CBF_Z3_BLOCKED;
        public static ushort CBF_Z4_BLOCKED;
        public static ushort CBF_CZ_BLOCKED;

        /// <summary>
        /// No CZ entry exists in this group, unlike the blocked fields just above it.
        /// </summary>
        public static ushort CBF_BACKTRIP_Z1;
        public static ushort CBF_BACKTRIP_Z2;
        public static ushort CBF_BACKTRIP_Z3;
        public static ushort CBF_BACKTRIP_Z4;

        /// <summary>
        /// TRIP
        /// </summary>
        public static ushort IDIFF_TRIP;

        /// <summary>
        /// IDIFF_TRIP above is a single value, while these four are split per zone. Assigning one
        /// does not change the others.
        /// </summary>
        public static ushort DDB_BUS_IDIFF_TRIP_Z1;
        public static ushort DDB_BUS_IDIFF_TRIP_Z2;
        public static ushort DDB_BUS_IDIFF_TRIP_Z3;
        public static ushort DDB_BUS_IDIFF_TRIP_Z4;

        /// <summary>
        /// CKT_FLT runs Z1 to Z4 and CZ, followed by one ALARM value that has no zone suffix.
        /// </summary>
        public static ushort CB_STATUS_ALARM;
        public static ushort ISO_STATUS_ALARM;
        public static ushort CKT_FLT_Z1;
        public static ushort CKT_FLT_Z2;
        public static ushort CKT_FLT_Z3;
        public static ushort CKT_FLT_Z4;
        public static ushort CKT_FLT_CZ;
        public static ushort CKT_FLT_ALARM;

        /// <summary>
        /// These three share the DDB_ prefix but belong to different groups by name. CTS_INDICATION
        /// is separate from the CTS_1/6/7 fields above.
        /// </summary>
        public static ushort DDB_VTS_INDICATION;
        public static ushort DDB_CTS_INDICATION;
        public static ushort DDB_BREAKER_FAIL_ALARM;

        /// <summary>
        /// C BREAKER FAIL
        /// </summary>
        public static ushort CB_FAIL_ALM_T1;
        /// <summary>
        /// Only 1, 18, 19 and 21 have a T-numbered entry; 6 and 7 from the CB list have none here.
        /// </summary>
        public static ushort CB_FAIL_ALM_T18;
        public static ushort CB_FAIL_ALM_T19;
        public static ushort CB_FAIL_ALM_T21;

        /// <summary>
        /// The names follow the BB12 to BB34 pairings in the same 12, 13, 23, 14, 24, 34 order as
        /// the coupler fields.
        /// </summary>
        public static ushort CB_FAIL_BB12_CB;
        public static ushort CB_FAIL_BB13_CB;
        public static ushort CB_FAIL_BB23_CB;
        public static ushort CB_FAIL_BB14_CB;
        public static ushort CB_FAIL_BB24_CB;
        public static ushort CB_FAIL_BB34_CB;


        /// <summary>
        /// FREQUENCY ALARM
        /// </summary>
        public static ushort FREQ_PROTALM;

        /// <summary>
        /// THROUGH FAULT 
        /// </summary>
        public static ushort THROUGH_FAULT_ALARM;

        /// <summary>
        /// IN TEST
        /// </summary>
        public static ushort Z1_INTEST_ALARM;
        /// <summary>
        /// Like the trip and backtrip groups, the in-test values stop at Z4 with no CZ entry. Each
        /// must be assigned separately, since none is derived from another.
        /// </summary>
        public static ushort Z2_INTEST_ALARM;
        public static ushort Z3_INTEST_ALARM;
        public static ushort Z4_INTEST_ALARM;
    }
}
