namespace Studio.Data.Driver.IEC103DllWrapper
{
    // The rest of AIec103FileDll: the native enums its imports pass and return.
    public partial class AIec103FileDll
    {
        /// <summary>
        /// Native Iec103Bool_t, passed by Iec103WriteOnlineModel(C): false is 0, true is 1.
        /// </summary>
        public struct Iec103Bool_t
        {
            public enum Iec103Bool_tEnum
            {
                Iec103False,
                Iec103True
            }
        }

        /// <summary>
        /// Native Iec103MPAType_t; the values follow the native enum in declared order.
        /// </summary>
        public struct Iec103MPAType_t
        {
            public enum Iec103MPAType_tEnum
            {
                Iec103MPAType_Undef,
                Iec103MPAType_UInt16,
                Iec103MPAType_Int16,
                Iec103MPAType_UInt32,
                Iec103MPAType_Config,
                Iec103MPAType_Logic,
                Iec103MPAType_MausN,
                Iec103MPAType_DNP,
                Iec103MPAType_Text
            }
        }
    }
}
