/*
 * Holds the data for one GOOSE virtual input and renders its XML pieces. Each instance carries its
 * number, DDB ordinal, source references and receive settings, all set to fixed defaults. It also
 * holds a Param shared with other inputs for the evaluation values. The Format methods fill static
 * templates from these values for GooseSubcribing_Px34x to assemble.
 */
using System;

namespace SclMng.Core
{
    public class VI_Px34x
    {
        public uint No { get; set; }
        public uint DDB { get; set; }

        public string setSrcCB { get; set; }
        public string setSrcRef { get; set; }
        public bool Configured { get; set; }

        public string MAC { get; set; }
        public uint AppID { get; set; }
        public uint ConfRev { get; set; }
        public uint DataIdx { get; set; }
        public uint ElmntIdx { get; set; }
        public uint DataTyp { get; set; }
        public bool QtyIdxEnabled { get; set; }
        public uint QtyIdx { get; set; }
        public uint QElmntIdx { get; set; }

        public class Param
        {
            public int EvalExpType;
            public int EvalExpVal;
            public int QualBits;
            public int DefVal;

            public Param()
            {
                EvalExpType = 0;
                EvalExpVal = 1;
                QualBits = 0;
                DefVal = 0;
            }
            /// <summary>
            /// Stores any value but returns true only for 0, so a caller sees false for anything
            /// else while the value is already kept.
            /// </summary>
            public bool SetEvalExpType(int value)
            {
                EvalExpType = value;
                if (EvalExpType != 0)
                {
                    return false;
                }
                return true;
            }
            public bool SetEvalExpVal(int value)
            {
                EvalExpVal = value;
                return true;
            }
            public bool SetQualBits(int value)
            {
                QualBits = value;
                return true;
            }
            public bool SetDefVal(int value)
            {
                DefVal = value;
                return true;
            }
        }
        public uint Exp { get; set; }
        public uint TargetVal { get; set; }
        public uint QtyBit { get; set; }
        public uint DefVal { get; set; }

        /// <summary>
        /// Held by reference, not copied, so every VI built in one Build call points to the same
        /// Param.
        /// </summary>
        public Param PrivateField;

        public VI_Px34x(uint no, uint ddb, Param param)
        {
            No = no;
            DDB = ddb;
            setSrcCB = String.Empty;
            setSrcRef = String.Empty;
            Configured = false;
            // MAC starts from the default address in its converted text form.
            MAC = PhyComAddress.ConvertMacAddress(PhyComAddress.macAddressDefault);
            AppID = 0;
            ConfRev = 0;
            DataIdx = 1;
            ElmntIdx = 1;
            DataTyp = 0;
            QtyIdxEnabled = false;
            QtyIdx = 1;
            QElmntIdx = 1;

            PrivateField = param;
        }

        private static string ViName = "Ind{0}.stVal";
        private static string xmlDOIIn = "\r\n            <DOI name = \"Ind{0}\"> \r\n\t\t\t<DAI name=\"d\" valKind=\"RO\" desc=\"DDB Ordinal: {1}\"/>\r\n\r\n\t\t\t<DAI name = \"stVal\" valKind=\"RO\" desc=\"DDB Ordinal: {1}\"/>\r\n\t\t\t</DOI>";
        private static string xmlDOIInRef = "\r\n            <DOI name = \"InRef{0}\"> \r\n\t\t\t\t<DAI name=\"setSrcCB\" valKind=\"RO\"><Val>{1}</Val></DAI>\t\t\t\t\t\r\n\t\t\t\t<DAI name =\"setSrcRef\" valKind=\"RO\"><Val>{2}</Val></DAI>\r\n\t\t\t</DOI>";
        private static string xmlExtRef =@"<ExtRef intAddr=""{0}""/>";

        public string FormatName()
        {
            // No 3 gives Ind3.stVal.
            return string.Format(ViName, No);
        }
        public string FormatDOIInd()
        {
            // No 1 with DDB 1856 gives DOI Ind1, whose d and stVal both carry the description DDB
            // Ordinal: 1856.
            return string.Format(xmlDOIIn, No, DDB);
        }
        public string FormatDOIInRef()
        {
            // setSrcCB and setSrcRef start empty, so a new VI yields empty Val elements.
            return string.Format(xmlDOIInRef, No, setSrcCB, setSrcRef);
        }
        public string FormatExtRef()
        {
            // The ExtRef intAddr repeats FormatName, for example Ind3.stVal for No 3.
            return string.Format(xmlExtRef, FormatName());
        }
    }
}
