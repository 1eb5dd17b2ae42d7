namespace Studio.Data.Driver.IEC103DllWrapper.File
{
    /// <summary>
    /// Backed by int with False as 0 and True as 1.
    /// </summary>
    public enum Iec103Bool_t : int
    {
        Iec103False,
        Iec103True
    };

    /// <summary>
    /// Zero marks an invalid value kind.
    /// </summary>
    public enum Iec103Value_t : int
    {
        Iec103Value_Invalid = 0,
        Iec103Value_MPDate = 1,
        Iec103Value_MPTime = 2,
        Iec103Value_MPIpAddr = 3,
        Iec103Value_DPAnalog = 4,
        Iec103Value_DPSelectionTab = 5,
        Iec103Value_DPConfigTab = 6,
        Iec103Value_DPLogic = 7,
        Iec103Value_DPLogicOred = 8,
        Iec103Value_DPLogicDNP = 9,
        Iec103Value_DPReset = 10,
        Iec103Value_DPBitStream = 11,
        Iec103Value_DPText = 12,
    };

    public enum DPLogicOper : int
    {
        Iec103OrOper = 0,
        Iec103AndOper = 1,
        Iec103NotOper = 2,
        Iec103OrNotOper = 3,
        Iec103AndNotOper = 4,
        /// <summary>
        /// The Count member is not an operator; it equals the number of operators before it.
        /// </summary>
        Iec103LogicOperCount = 5,
    };

    public enum DPLogicDNPOper : int
    {
        Iec103ClassNoneOper = 0,
        Iec103Class0Oper = 1,
        Iec103Class1Oper = 2,
        Iec103Class2Oper = 3,
        Iec103Class3Oper = 4,
        /// <summary>
        /// Same as above: the count of the five preceding class operators.
        /// </summary>
        Iec103LogicDNPOperCount = 5,
    };
}
