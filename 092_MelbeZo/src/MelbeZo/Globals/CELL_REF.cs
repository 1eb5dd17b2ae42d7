namespace MelbeZo.Globals
{
    using System;
    using System.IO;
    using System.Windows.Forms;

    /// <summary>
    /// Holds the cell addresses read from "P746 Database.ini". The fields stay at their defaults (0
    /// or null) until ReadP746Database has run, so callers must not read them earlier.
    /// </summary>
    public static class CELL_REF
    {

        #region Public Variables

        public static ushort DEV_DESCRIPTION;
        public static ushort MODEL_NUMBER;
        public static ushort SERIAL_NUMBER;
        public static ushort ACTIVE_SETTINGS;

        public static ushort VOLTAGE_CHECK_GROUP_1;
        public static ushort VOLTAGE_CHECK_GROUP_2;
        public static ushort VOLTAGE_CHECK_GROUP_3;
        public static ushort VOLTAGE_CHECK_GROUP_4;

        public static ushort VT_CONNECTED_TO_GROUP_1;
        public static ushort VT_CONNECTED_TO_GROUP_2;
        public static ushort VT_CONNECTED_TO_GROUP_3;
        public static ushort VT_CONNECTED_TO_GROUP_4;

        public static ushort PROTECTED_PHASE_GROUP_1;
        public static ushort PROTECTED_PHASE_GROUP_2;
        public static ushort PROTECTED_PHASE_GROUP_3;
        public static ushort PROTECTED_PHASE_GROUP_4;

        public static ushort DEV_BOX_MODE;
        
        public static ushort[] CT_PRIMARY;
        public static ushort[] FDR_1_BOX;
        public static ushort[] FEEDER_3_BOX;

        public static ushort[] ZONE_1_DIFF_AND_BIAS;
        public static ushort[] ZONE_2_DIFF_AND_BIAS;
        public static ushort[] ZONE_3_DIFF_AND_BIAS;
        public static ushort[] ZONE_4_DIFF_AND_BIAS;
        public static ushort[] ZONE_CZ_DIFF_AND_BIAS;
        public static ushort[] ZONE_CZ_DIFF_AND_BIAS_P746_1K;

        public static ushort[] ZONE_1_VOLTS;
        public static ushort[] ZONE_2_VOLTS;
        public static ushort[] ZONE_3_VOLTS;
        public static ushort[] ZONE_4_VOLTS;
      
        #endregion

        #region Private Variables

        /// <summary>
        /// Sets the length of FDR_1_BOX together with NO_OF_PHASE_VALUES: 7 * 4 = 28 entries.
        /// </summary>
        private const int MAX_NO_OF_FEEDERS_1_BOX = 7;
        /// <summary>
        /// Sets the length of both CT_PRIMARY and FEEDER_3_BOX, 21 entries each.
        /// </summary>
        private const int MAX_NO_OF_FEEDERS_3_BOX = 21;
        /// <summary>
        /// Sets the length of each ZONE_n_VOLTS array and acts as the per-feeder multiplier for
        /// FDR_1_BOX.
        /// </summary>
        private const int NO_OF_PHASE_VALUES = 4;
        /// <summary>
        /// Shared by GetKeyValue and ReadP746Database. Each call to GetKeyValue consumes exactly
        /// one line, which is why the order of calls defines the file layout.
        /// </summary>
        private static StreamReader gIniFileReader;

        #endregion

        #region Private Methods

        /******************************************************************
                 FUNCTION NAME:Get Key Value
                 DESCRIPTION  :This function gets the key value from the ini file.
                               This function reads the next line of the ini file
                               and returns the value after the "=" sign,
                               converted according to the key type.
                 PARAMETERS   :eKeyType-Type of the key value.
                 RETURNS      :Value of the Key
           *****************************************************************/
        private static object GetKeyValue(teKeyType eKeyType)
        {
            // Returns a boxed ushort for HEXADECIMAL and DECIMAL and a string for STRING. Any
            // other key type leaves this null, and Convert.ToUInt16(null) in the callers then
            // silently yields 0.
            object objKeyValue = null;
            // ReadLine returns null once the end of the file is reached, so a file shorter than
            // this method expects fails on the next Substring call with a NullReferenceException
            // rather than producing a default value.
            string strReadLine = gIniFileReader.ReadLine(); //Reads the "Line" from the ini file and stores in the string variable.
            //ASCII Code for "=" == 61
            //strReadLine.IndexOf('=') function finds the first occurance of "=" in the string
            //where strReadLine.IndexOf('=') is the index of the "=" character
            //So it returns the value after the "=" sign in the config file
            string strKeyValue = strReadLine.Substring(1 + strReadLine.IndexOf('='));
            // A line with no "=" gives IndexOf -1, so the Substring starts at 0 and the whole line
            // is parsed as the value. For "Cell=00A0" the text "00A0" is parsed.
            switch (eKeyType)
            {
                case teKeyType.HEXADECIMAL:
                    // Base-16 parsing accepts an optional "0x" prefix. A value above FFFF throws
                    // OverflowException, and any non-hex character, including a trailing space,
                    // throws FormatException.
                    objKeyValue = Convert.ToUInt16(strKeyValue, 16);
                    break;
                case teKeyType.DECIMAL:
                    // Decimal text must fit 0 to 65535, or OverflowException is thrown.
                    // Surrounding spaces are tolerated, but an empty value throws.
                    objKeyValue = Convert.ToUInt16(strKeyValue);
                    break;
                case teKeyType.STRING:
                    // The text after "=" is kept exactly as written, including any trailing
                    // spaces.
                    objKeyValue = Convert.ToString(strKeyValue);
                    break;
            }
            
            return objKeyValue;
        }

        #endregion

        #region Public Methods

        /******************************************************************
             FUNCTION NAME:Read P746 Database
             DESCRIPTION  :This function reads the database ini file and gets the
                           cell references and DDB numbers of the device.
             PARAMETERS   :None
             RETURNS      :None
       *****************************************************************/
        public static void ReadP746Database()
        {
            // The whole file is read strictly by position, so every value, header line and section
            // length below must match the file line for line. Adding, removing or reordering one
            // entry shifts every later value into the wrong field. A missing file throws here
            // before any field is set. If an exception is thrown part way through, the fields read
            // so far keep their new values and the stream is left open.
            gIniFileReader = new StreamReader(Application.StartupPath + "\\" + "P746 Database.ini");
          

            //Clearing the first line of header file
            //Because Index = 0 does not exist and hence the first line is a header
            gIniFileReader.ReadLine();

            //Reading the P746 Database.ini
            //Only the first lines are read to get the starting point of device specific cells
            //These cells are fixed cells
            DEV_DESCRIPTION = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            MODEL_NUMBER = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            SERIAL_NUMBER = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            // DEV_BOX_MODE is the fourth entry in the file even though it is declared after the
            // group fields. It must stay in this position.
            DEV_BOX_MODE = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            ACTIVE_SETTINGS = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VOLTAGE_CHECK_GROUP_1 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VOLTAGE_CHECK_GROUP_2 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VOLTAGE_CHECK_GROUP_3 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VOLTAGE_CHECK_GROUP_4 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VT_CONNECTED_TO_GROUP_1 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VT_CONNECTED_TO_GROUP_2 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VT_CONNECTED_TO_GROUP_3 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            VT_CONNECTED_TO_GROUP_4 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            PROTECTED_PHASE_GROUP_1 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            PROTECTED_PHASE_GROUP_2 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            PROTECTED_PHASE_GROUP_3 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            PROTECTED_PHASE_GROUP_4 = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the cell values section the first line is a header
            gIniFileReader.ReadLine();
            //Reading the cell values
            CELL_VALUES.ONE_BOX_MODE = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // These ten decimal and string values fill CELL_VALUES in this exact order.
            // PREFIX_P746_MODEL_NO is the only STRING entry in the file.
            CELL_VALUES.THREE_BOX_MODE = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.PHASE_A = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.PHASE_B = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.PHASE_C = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.ZONE_1 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.ZONE_2 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.ZONE_3 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.ZONE_4 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CELL_VALUES.PREFIX_P746_MODEL_NO = Convert.ToString(GetKeyValue(teKeyType.STRING));
            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            CT_PRIMARY = new ushort[MAX_NO_OF_FEEDERS_3_BOX];

            // Expects 21 hexadecimal lines (MAX_NO_OF_FEEDERS_3_BOX) in this section.
            for (int iCount = 0; iCount < CT_PRIMARY.Length; iCount++)
            {
                CT_PRIMARY[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            FDR_1_BOX = new ushort[MAX_NO_OF_FEEDERS_1_BOX * NO_OF_PHASE_VALUES];

            // Expects 7 * 4 = 28 hexadecimal lines, four consecutive entries per feeder.
            for (int iCount = 0; iCount < FDR_1_BOX.Length; iCount++)
            {
                FDR_1_BOX[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();


            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            FEEDER_3_BOX = new ushort[MAX_NO_OF_FEEDERS_3_BOX];

            // Expects 21 hexadecimal lines, the same count as CT_PRIMARY.
            for (int iCount = 0; iCount < FEEDER_3_BOX.Length; iCount++)
            {
                FEEDER_3_BOX[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_1_DIFF_AND_BIAS = new ushort[6];

            // From here on, each zone block is separated from the next by a single header line,
            // not by the two lines used between the other sections. Each zone block expects six
            // entries.
            for (int iCount = 0; iCount < ZONE_1_DIFF_AND_BIAS.Length; iCount++)
            {
                ZONE_1_DIFF_AND_BIAS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_2_DIFF_AND_BIAS = new ushort[6];

            for (int iCount = 0; iCount < ZONE_2_DIFF_AND_BIAS.Length; iCount++)
            {
                ZONE_2_DIFF_AND_BIAS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_3_DIFF_AND_BIAS = new ushort[6];

            for (int iCount = 0; iCount < ZONE_3_DIFF_AND_BIAS.Length; iCount++)
            {
                ZONE_3_DIFF_AND_BIAS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_4_DIFF_AND_BIAS = new ushort[6];

            for (int iCount = 0; iCount < ZONE_4_DIFF_AND_BIAS.Length; iCount++)
            {
                ZONE_4_DIFF_AND_BIAS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_CZ_DIFF_AND_BIAS = new ushort[6];

            for (int iCount = 0; iCount < ZONE_CZ_DIFF_AND_BIAS.Length; iCount++)
            {
                ZONE_CZ_DIFF_AND_BIAS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_CZ_DIFF_AND_BIAS_P746_1K = new ushort[6];

            for (int iCount = 0; iCount < ZONE_CZ_DIFF_AND_BIAS_P746_1K.Length; iCount++)
            {
                ZONE_CZ_DIFF_AND_BIAS_P746_1K[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_1_VOLTS = new ushort[NO_OF_PHASE_VALUES];

            // Each voltage block expects four entries (NO_OF_PHASE_VALUES).
            for (int iCount = 0; iCount < ZONE_1_VOLTS.Length; iCount++)
            {
                ZONE_1_VOLTS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_2_VOLTS = new ushort[NO_OF_PHASE_VALUES];

            for (int iCount = 0; iCount < ZONE_2_VOLTS.Length; iCount++)
            {
                ZONE_2_VOLTS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_3_VOLTS = new ushort[NO_OF_PHASE_VALUES];

            for (int iCount = 0; iCount < ZONE_3_VOLTS.Length; iCount++)
            {
                ZONE_3_VOLTS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the header line of the next section
            gIniFileReader.ReadLine();
            //Reading the P746_DATABASE.ini
            ZONE_4_VOLTS = new ushort[NO_OF_PHASE_VALUES];

            for (int iCount = 0; iCount < ZONE_4_VOLTS.Length; iCount++)
            {
                ZONE_4_VOLTS[iCount] = Convert.ToUInt16(GetKeyValue(teKeyType.HEXADECIMAL));
            }

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the Circuit Breaker DDB's
            DDB_ORDER.CB1_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB1_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // Only CB1 is read from the file; the other breakers are derived at 2 DDBs per
            // breaker, so CBn = CB1 + 2*(n-1). For example, with CB1_ALARM = 1000, CB6 = 1010, CB7
            // = 1012 and CB18 = 1034.
            DDB_ORDER.CB6_ALARM = (ushort)(DDB_ORDER.CB1_ALARM + 10);
            DDB_ORDER.CB6_CLOSED = (ushort)(DDB_ORDER.CB1_CLOSED + 10);
            DDB_ORDER.CB7_ALARM = (ushort)(DDB_ORDER.CB1_ALARM + 12);
            DDB_ORDER.CB7_CLOSED = (ushort)(DDB_ORDER.CB1_CLOSED + 12);
            DDB_ORDER.CB18_ALARM = (ushort)(DDB_ORDER.CB1_ALARM + 34);
            DDB_ORDER.CB18_CLOSED = (ushort)(DDB_ORDER.CB1_CLOSED + 34);
            // CB19 starts a second, separately read base. CB21 = CB19 + 4 follows the same
            // 2-per-breaker spacing. For example, CB19_ALARM = 1200 gives CB21_ALARM = 1204.
            DDB_ORDER.CB19_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB19_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB21_ALARM = (ushort)(DDB_ORDER.CB19_ALARM + 4);
            DDB_ORDER.CB21_CLOSED = (ushort)(DDB_ORDER.CB19_CLOSED + 4);

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the Bus Couplers
            DDB_ORDER.BUS12_COUPLER_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS12_COUPLER_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS13_COUPLER_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS13_COUPLER_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS23_COUPLER_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS23_COUPLER_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS14_COUPLER_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS14_COUPLER_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS24_COUPLER_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS24_COUPLER_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS34_COUPLER_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS34_COUPLER_CLOSED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));

            // The six not-ready values are read directly, in the same coupler order as the alarm
            // and closed pairs above.
            DDB_ORDER.BUS12_CB_NOT_READY = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS13_CB_NOT_READY = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS23_CB_NOT_READY = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS14_CB_NOT_READY = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS24_CB_NOT_READY = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.BUS34_CB_NOT_READY = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));


            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the CB Not Readys
            DDB_ORDER.CB1_NOT_READY = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // Not-ready DDBs are spaced 1 per breaker, so CBn = CB1 + (n-1). For example, with
            // CB1_NOT_READY = 500, CB6 = 505, CB18 = 517 and CB21 = 520.
            DDB_ORDER.CB6_NOT_READY = (ushort)(DDB_ORDER.CB1_NOT_READY + 5);
            DDB_ORDER.CB7_NOT_READY = (ushort)(DDB_ORDER.CB1_NOT_READY + 6);
            DDB_ORDER.CB18_NOT_READY = (ushort)(DDB_ORDER.CB1_NOT_READY + 17);
            DDB_ORDER.CB19_NOT_READY = (ushort)(DDB_ORDER.CB1_NOT_READY + 18);
            DDB_ORDER.CB21_NOT_READY = (ushort)(DDB_ORDER.CB1_NOT_READY + 20);

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the Isolators
            DDB_ORDER.Q1_BB1_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // Three bases are read from the file in this order: Q1 bus bar 1, Q1 bus bar 3, and
            // Q16 bus bar 3. All other isolator DDBs are offsets from these.
            DDB_ORDER.Q1_BB3_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.Q16_BB3_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));

            // Within a base there are four consecutive DDBs: alarm and closed for the first bus
            // bar, then alarm and closed for the second. For example, Q1_BB1_ALARM = 2000 gives
            // Q1_BB1_CLOSED 2001, Q1_BB2_ALARM 2002 and Q1_BB2_CLOSED 2003.
            DDB_ORDER.Q1_BB1_CLOSED = (ushort)(DDB_ORDER.Q1_BB1_ALARM + 1);
            DDB_ORDER.Q1_BB2_ALARM = (ushort)(DDB_ORDER.Q1_BB1_ALARM + 2);
            DDB_ORDER.Q1_BB2_CLOSED = (ushort)(DDB_ORDER.Q1_BB1_ALARM + 3);
            DDB_ORDER.Q1_BB3_CLOSED = (ushort)(DDB_ORDER.Q1_BB3_ALARM + 1);
            DDB_ORDER.Q1_BB4_ALARM = (ushort)(DDB_ORDER.Q1_BB3_ALARM + 2);
            DDB_ORDER.Q1_BB4_CLOSED = (ushort)(DDB_ORDER.Q1_BB3_ALARM + 3);

            // Isolators step 4 DDBs per feeder from the matching Q1 signal: Q6 is +20 (5 * 4), Q7
            // is +24, Q15 is +56 and Q18 is +68 (17 * 4). Q1_BB1_ALARM = 2000 gives Q6_BB1_ALARM =
            // 2020.
            DDB_ORDER.Q6_BB1_ALARM = (ushort)(DDB_ORDER.Q1_BB1_ALARM + 20);
            DDB_ORDER.Q6_BB1_CLOSED = (ushort)(DDB_ORDER.Q1_BB1_CLOSED + 20);
            DDB_ORDER.Q6_BB2_ALARM = (ushort)(DDB_ORDER.Q1_BB2_ALARM + 20);
            DDB_ORDER.Q6_BB2_CLOSED = (ushort)(DDB_ORDER.Q1_BB2_CLOSED + 20);
            DDB_ORDER.Q6_BB3_ALARM = (ushort)(DDB_ORDER.Q1_BB3_ALARM + 20);
            DDB_ORDER.Q6_BB3_CLOSED = (ushort)(DDB_ORDER.Q1_BB3_CLOSED + 20);
            DDB_ORDER.Q6_BB4_ALARM = (ushort)(DDB_ORDER.Q1_BB4_ALARM + 20);
            DDB_ORDER.Q6_BB4_CLOSED = (ushort)(DDB_ORDER.Q1_BB4_CLOSED + 20);

            DDB_ORDER.Q7_BB1_ALARM = (ushort)(DDB_ORDER.Q1_BB1_ALARM + 24);
            DDB_ORDER.Q7_BB1_CLOSED = (ushort)(DDB_ORDER.Q1_BB1_CLOSED + 24);
            DDB_ORDER.Q7_BB2_ALARM = (ushort)(DDB_ORDER.Q1_BB2_ALARM + 24);
            DDB_ORDER.Q7_BB2_CLOSED = (ushort)(DDB_ORDER.Q1_BB2_CLOSED + 24);
            DDB_ORDER.Q7_BB3_ALARM = (ushort)(DDB_ORDER.Q1_BB3_ALARM + 24);
            DDB_ORDER.Q7_BB3_CLOSED = (ushort)(DDB_ORDER.Q1_BB3_CLOSED + 24);
            DDB_ORDER.Q7_BB4_ALARM = (ushort)(DDB_ORDER.Q1_BB4_ALARM + 24);
            DDB_ORDER.Q7_BB4_CLOSED = (ushort)(DDB_ORDER.Q1_BB4_CLOSED + 24);

            // Q18 takes only its bus bar 1 and 2 signals from the Q1 base. Its bus bar 3 and 4
            // signals come from the Q16 base below.
            DDB_ORDER.Q18_BB1_ALARM = (ushort)(DDB_ORDER.Q1_BB1_ALARM + 68);
            DDB_ORDER.Q18_BB1_CLOSED = (ushort)(DDB_ORDER.Q1_BB1_CLOSED + 68);
            DDB_ORDER.Q18_BB2_ALARM = (ushort)(DDB_ORDER.Q1_BB2_ALARM + 68);
            DDB_ORDER.Q18_BB2_CLOSED = (ushort)(DDB_ORDER.Q1_BB2_CLOSED + 68);


            DDB_ORDER.Q15_BB3_ALARM = (ushort)(DDB_ORDER.Q1_BB3_ALARM + 56);
            DDB_ORDER.Q15_BB3_CLOSED = (ushort)(DDB_ORDER.Q1_BB3_CLOSED + 56);
            DDB_ORDER.Q15_BB4_ALARM = (ushort)(DDB_ORDER.Q1_BB4_ALARM + 56);
            DDB_ORDER.Q15_BB4_CLOSED = (ushort)(DDB_ORDER.Q1_BB4_CLOSED + 56);

            // This uses the same four-consecutive layout as Q1. Q16_BB3_ALARM = 3000 gives
            // Q16_BB4_CLOSED = 3003, and Q18 bus bar 3 = 3008 (two feeders * 4).
            DDB_ORDER.Q16_BB3_CLOSED = (ushort)(DDB_ORDER.Q16_BB3_ALARM + 1);
            DDB_ORDER.Q16_BB4_ALARM = (ushort)(DDB_ORDER.Q16_BB3_ALARM + 2);
            DDB_ORDER.Q16_BB4_CLOSED = (ushort)(DDB_ORDER.Q16_BB3_ALARM + 3);

            DDB_ORDER.Q18_BB3_ALARM = (ushort)(DDB_ORDER.Q16_BB3_ALARM + 8);
            DDB_ORDER.Q18_BB3_CLOSED = (ushort)(DDB_ORDER.Q16_BB3_CLOSED + 8);
            DDB_ORDER.Q18_BB4_ALARM = (ushort)(DDB_ORDER.Q16_BB4_ALARM + 8);
            DDB_ORDER.Q18_BB4_CLOSED = (ushort)(DDB_ORDER.Q16_BB4_CLOSED + 8);

            // Q19 starts immediately after Q18_BB4_CLOSED, so it depends on the Q16 base and must
            // be computed after the Q18 lines. Its eight DDBs run consecutively: with
            // Q18_BB4_CLOSED = 3011, Q19_BB1_ALARM = 3012 through Q19_BB4_CLOSED = 3019.
            DDB_ORDER.Q19_BB1_ALARM = (ushort)(DDB_ORDER.Q18_BB4_CLOSED + 1);
            DDB_ORDER.Q19_BB1_CLOSED = (ushort)(DDB_ORDER.Q19_BB1_ALARM + 1);
            DDB_ORDER.Q19_BB2_ALARM = (ushort)(DDB_ORDER.Q19_BB1_CLOSED + 1);
            DDB_ORDER.Q19_BB2_CLOSED = (ushort)(DDB_ORDER.Q19_BB2_ALARM + 1);
            DDB_ORDER.Q19_BB3_ALARM = (ushort)(DDB_ORDER.Q19_BB2_CLOSED + 1);
            DDB_ORDER.Q19_BB3_CLOSED = (ushort)(DDB_ORDER.Q19_BB3_ALARM + 1);
            DDB_ORDER.Q19_BB4_ALARM = (ushort)(DDB_ORDER.Q19_BB3_CLOSED + 1);
            DDB_ORDER.Q19_BB4_CLOSED = (ushort)(DDB_ORDER.Q19_BB4_ALARM + 1);

            DDB_ORDER.Q20_BB1_ALARM = (ushort)(DDB_ORDER.Q19_BB1_ALARM + 24);
            DDB_ORDER.Q20_BB1_CLOSED = (ushort)(DDB_ORDER.Q19_BB1_CLOSED + 24);
            DDB_ORDER.Q20_BB2_ALARM = (ushort)(DDB_ORDER.Q19_BB2_ALARM + 24);
            DDB_ORDER.Q20_BB2_CLOSED = (ushort)(DDB_ORDER.Q19_BB2_CLOSED + 24);
            DDB_ORDER.Q20_BB3_ALARM = (ushort)(DDB_ORDER.Q19_BB3_ALARM + 24);
            DDB_ORDER.Q20_BB3_CLOSED = (ushort)(DDB_ORDER.Q19_BB3_CLOSED + 24);
            DDB_ORDER.Q20_BB4_ALARM = (ushort)(DDB_ORDER.Q19_BB4_ALARM + 24);
            DDB_ORDER.Q20_BB4_CLOSED = (ushort)(DDB_ORDER.Q19_BB4_CLOSED + 24);

            // Q21 is 4 feeders * 8 DDBs = 32 past Q19.
            DDB_ORDER.Q21_BB1_ALARM = (ushort)(DDB_ORDER.Q19_BB1_ALARM + 32);
            DDB_ORDER.Q21_BB1_CLOSED = (ushort)(DDB_ORDER.Q19_BB1_CLOSED + 32);
            DDB_ORDER.Q21_BB2_ALARM = (ushort)(DDB_ORDER.Q19_BB2_ALARM + 32);
            DDB_ORDER.Q21_BB2_CLOSED = (ushort)(DDB_ORDER.Q19_BB2_CLOSED + 32);
            DDB_ORDER.Q21_BB3_ALARM = (ushort)(DDB_ORDER.Q19_BB3_ALARM + 32);
            DDB_ORDER.Q21_BB3_CLOSED = (ushort)(DDB_ORDER.Q19_BB3_CLOSED + 32);
            DDB_ORDER.Q21_BB4_ALARM = (ushort)(DDB_ORDER.Q19_BB4_ALARM + 32);
            DDB_ORDER.Q21_BB4_CLOSED = (ushort)(DDB_ORDER.Q19_BB4_CLOSED + 32);

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the Bus Isolators
            DDB_ORDER.Q_BB12_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // Each bus coupler isolator uses 6 consecutive DDBs: coupler alarm and closed, then
            // alarm and closed for each of its two bus bars.
            DDB_ORDER.Q_BB12_CLOSED = (ushort)(DDB_ORDER.Q_BB12_ALARM + 1);
            DDB_ORDER.Q_BB12_BB1_ALARM = (ushort)(DDB_ORDER.Q_BB12_ALARM + 2);
            DDB_ORDER.Q_BB12_BB1_CLOSED = (ushort)(DDB_ORDER.Q_BB12_ALARM + 3);
            DDB_ORDER.Q_BB12_BB2_ALARM = (ushort)(DDB_ORDER.Q_BB12_ALARM + 4);
            DDB_ORDER.Q_BB12_BB2_CLOSED = (ushort)(DDB_ORDER.Q_BB12_ALARM + 5);

            // Only Q_BB13 is read. Q_BB14, Q_BB23, Q_BB24 and Q_BB34 follow at +6, +12, +18 and
            // +24, so this order is fixed. Q_BB13_ALARM = 4000 gives Q_BB34_BB4_CLOSED = 4029.
            DDB_ORDER.Q_BB13_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.Q_BB13_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 1);
            DDB_ORDER.Q_BB13_BB1_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 2);
            DDB_ORDER.Q_BB13_BB1_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 3);
            DDB_ORDER.Q_BB13_BB3_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 4);
            DDB_ORDER.Q_BB13_BB3_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 5);

            DDB_ORDER.Q_BB14_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 6);
            DDB_ORDER.Q_BB14_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 7);
            DDB_ORDER.Q_BB14_BB1_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 8);
            DDB_ORDER.Q_BB14_BB1_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 9);
            DDB_ORDER.Q_BB14_BB4_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 10);
            DDB_ORDER.Q_BB14_BB4_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 11);

            DDB_ORDER.Q_BB23_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 12);
            DDB_ORDER.Q_BB23_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 13);
            DDB_ORDER.Q_BB23_BB2_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 14);
            DDB_ORDER.Q_BB23_BB2_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 15);
            DDB_ORDER.Q_BB23_BB3_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 16);
            DDB_ORDER.Q_BB23_BB3_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 17);

            DDB_ORDER.Q_BB24_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 18);
            DDB_ORDER.Q_BB24_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 19);
            DDB_ORDER.Q_BB24_BB2_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 20);
            DDB_ORDER.Q_BB24_BB2_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 21);
            DDB_ORDER.Q_BB24_BB4_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 22);
            DDB_ORDER.Q_BB24_BB4_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 23);

            DDB_ORDER.Q_BB34_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 24);
            DDB_ORDER.Q_BB34_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 25);
            DDB_ORDER.Q_BB34_BB3_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 26);
            DDB_ORDER.Q_BB34_BB3_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 27);
            DDB_ORDER.Q_BB34_BB4_ALARM = (ushort)(DDB_ORDER.Q_BB13_ALARM + 28);
            DDB_ORDER.Q_BB34_BB4_CLOSED = (ushort)(DDB_ORDER.Q_BB13_ALARM + 29);

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the CT Supervision
            DDB_ORDER.CTS_1 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // CT supervision uses 1 DDB per feeder: CTS_6 = CTS_1 + 5 and CTS_7 = CTS_1 + 6.
            DDB_ORDER.CTS_6 = (ushort)(DDB_ORDER.CTS_1 + 5);
            DDB_ORDER.CTS_7 = (ushort)(DDB_ORDER.CTS_1 + 6);

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the Block All
            DDB_ORDER.DIFF_Z1_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // Every value in this section is read directly, in the listed order. There are 18
            // lines and no derived offsets.
            DDB_ORDER.DIFF_Z2_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DIFF_Z3_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DIFF_Z4_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DIFF_CZ_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_INHIBIT_BUSDIFF_CZ = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_Z1_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_Z2_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_Z3_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_Z4_BLOCKED = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_BACKTRIP_Z1 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_BACKTRIP_Z2 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_BACKTRIP_Z3 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CBF_BACKTRIP_Z4 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z1 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z2 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z3 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_BUS_IDIFF_TRIP_Z4 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));

            //Clearing the second line of header file 
            //A new header section starts
            gIniFileReader.ReadLine();

            //Clearing the first line of header file 
            //Because in the P746_DATABASE.ini File the first line for all sections is a header
            gIniFileReader.ReadLine();

            //Reading the Alarms
            DDB_ORDER.CB_STATUS_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            // There are 24 directly read lines, in the listed order. This is the last section, so
            // any lines after it are ignored.
            DDB_ORDER.ISO_STATUS_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CKT_FLT_Z1 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CKT_FLT_Z2 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CKT_FLT_Z3 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CKT_FLT_Z4 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CKT_FLT_CZ = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_VTS_INDICATION = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_CTS_INDICATION = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.DDB_BREAKER_FAIL_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_ALM_T1 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_ALM_T18 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_ALM_T19 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_ALM_T21 = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_BB12_CB = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_BB13_CB = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_BB23_CB = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_BB14_CB = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_BB24_CB = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.CB_FAIL_BB34_CB = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.Z1_INTEST_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.Z2_INTEST_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.Z3_INTEST_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            DDB_ORDER.Z4_INTEST_ALARM = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));

            // The stream is only closed on success. Any exception above leaves it open until the
            // reader is collected.
            gIniFileReader.Close();

        }//ReadP746Database()

        #endregion

    }
}
