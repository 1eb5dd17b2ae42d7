/*
 * Declares the int-backed enums the IEC 103 wrapper uses for booleans, value kinds and logic
 * operators. Each member also gets several alias names that share its value, so code written
 * against any of the naming schemes produces the same numbers. The aliases add no new values: each
 * one equals a member declared earlier in its enum.
 */
namespace Studio.Data.Driver.IEC103DllWrapper.File
{
    /// <summary>
    /// Iec103False is 0 and Iec103True is 1 by implicit numbering, and every alias resolves to one
    /// of these two. Because several names share each value, ToString on a value may return any one
    /// of its names, so compare values rather than name strings.
    /// </summary>
    public enum Iec103Bool_t : int
    {
        Iec103False,
        Iec103True,
        // Names the IEC 103 file code uses for the two values
        Iec103BOOL_FALSE = Iec103False,
        Iec103BOOL_TRUE = Iec103True,
        IEC103_FALSE = Iec103False,
        IEC103_TRUE = Iec103True,
        IEC103LIB_NO = Iec103False,
        IEC103LIB_YES = Iec103True
    };

    /// <summary>
    /// Kinds are numbered explicitly from 0 to 12, with 0 as the invalid or unknown kind, which is
    /// also what a default-initialized field of this type holds.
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
        // Names the IEC 103 file code uses for the kinds above
        Iec103VALUE_UNKNOWN = Iec103Value_Invalid,
        Iec103VALUE_MP_DATE = Iec103Value_MPDate,
        Iec103VALUE_MP_TIME = Iec103Value_MPTime,
        Iec103VALUE_MP_IPADDR = Iec103Value_MPIpAddr,
        Iec103VALUE_DP_ANALOG = Iec103Value_DPAnalog,
        Iec103VALUE_DP_SELECTIONTAB = Iec103Value_DPSelectionTab,
        Iec103VALUE_DP_CONFIGTAB = Iec103Value_DPConfigTab,
        Iec103VALUE_DP_LOGIC = Iec103Value_DPLogic,
        Iec103VALUE_DP_LOGIC_OR = Iec103Value_DPLogicOred,
        Iec103VALUE_DP_LOGIC_DNP = Iec103Value_DPLogicDNP,
        Iec103VALUE_DP_RESET = Iec103Value_DPReset,
        Iec103VALUE_DP_BITSTREAM = Iec103Value_DPBitStream,
        Iec103VALUE_DP_TEXT = Iec103Value_DPText,
        IEC103_VALUE_TYPE_MP_DATE = Iec103Value_MPDate,
        IEC103_VALUE_TYPE_MP_TIME = Iec103Value_MPTime,
        IEC103_VALUE_TYPE_MP_IP_ADDR = Iec103Value_MPIpAddr,
        IEC103_VALUE_TYPE_DP_ANALOG = Iec103Value_DPAnalog,
        IEC103_VALUE_TYPE_DP_SELECTION_TAB = Iec103Value_DPSelectionTab,
        IEC103_VALUE_TYPE_DP_CONFIG_TAB = Iec103Value_DPConfigTab,
        IEC103_VALUE_TYPE_DP_LOGIC = Iec103Value_DPLogic,
        IEC103_VALUE_TYPE_DP_LOGIC_ORED = Iec103Value_DPLogicOred,
        IEC103_VALUE_TYPE_DP_LOGIC_DNP = Iec103Value_DPLogicDNP,
        IEC103_VALUE_TYPE_DP_RESET = Iec103Value_DPReset,
        IEC103_VALUE_TYPE_MP_BIT_STREAM = Iec103Value_DPBitStream,
        IEC103_VALUE_TYPE_DP_TEXT_SETTING = Iec103Value_DPText,
        /// <summary>
        /// This last set names only two kinds, 7 and 8.
        /// </summary>
        IEC103LIB_VALUE_DPLOGIC = Iec103Value_DPLogic,
        IEC103LIB_VALUE_DPLOGICOR = Iec103Value_DPLogicOred
    };

    /// <summary>
    /// Operators take the values 0 to 4. Iec103LogicOperCount, 5, is one past the last operator, so
    /// it can size a table indexed by operator or bound a loop, but it is not an operator itself.
    /// </summary>
    public enum DPLogicOper : int
    {
        Iec103OrOper = 0,
        Iec103AndOper = 1,
        Iec103NotOper = 2,
        Iec103OrNotOper = 3,
        Iec103AndNotOper = 4,
        Iec103LogicOperCount = 5,
        // Names the IEC 103 file code uses for the operators above
        Iec103DPLOGIC_OPER_ODR = Iec103OrOper,
        Iec103DPLOGIC_OPER_UND = Iec103AndOper,
        Iec103DPLOGIC_OPER_NOT = Iec103NotOper,
        Iec103DPLOGIC_OPER_ODR_NICHT = Iec103OrNotOper,
        Iec103DPLOGIC_OPER_UND_NICHT = Iec103AndNotOper,
        Iec103DPLOGIC_OPER_SIZE = Iec103LogicOperCount,
        IEC103_VS_DP_LOGIC_OPER_OR = Iec103OrOper,
        IEC103_VS_DP_LOGIC_OPER_AND = Iec103AndOper,
        IEC103_VS_DP_LOGIC_OPER_NOT = Iec103NotOper,
        IEC103_VS_DP_LOGIC_OPER_OR_NOT = Iec103OrNotOper,
        IEC103_VS_DP_LOGIC_OPER_AND_NOT = Iec103AndNotOper,
        DPLogicOper_OR = Iec103OrOper,
        DPLogicOper_AND = Iec103AndOper,
        DPLogicOper_NOT = Iec103NotOper,
        DPLogicOper_ORNOT = Iec103OrNotOper,
        DPLogicOper_ANDNOT = Iec103AndNotOper
    };

    /// <summary>
    /// Values 0 to 4 cover no class and then classes 0 to 3 in order, and Iec103LogicDNPOperCount,
    /// 5, is one past the last. The aliases match by value, so each alias means the class value it
    /// is set to, whatever its name.
    /// </summary>
    public enum DPLogicDNPOper : int
    {
        Iec103ClassNoneOper = 0,
        Iec103Class0Oper = 1,
        Iec103Class1Oper = 2,
        Iec103Class2Oper = 3,
        Iec103Class3Oper = 4,
        Iec103LogicDNPOperCount = 5,
        // Names the IEC 103 file code uses for the operators above, in the same order
        Iec103DPLOGICDNP_OPER_NUL = Iec103ClassNoneOper,
        Iec103DPLOGICDNP_OPER_EIN = Iec103Class0Oper,
        Iec103DPLOGICDNP_OPER_ODR = Iec103Class1Oper,
        Iec103DPLOGICDNP_OPER_NOT = Iec103Class2Oper,
        Iec103DPLOGICDNP_OPER_UND = Iec103Class3Oper,
        Iec103DPLOGICDNP_OPER_SIZE = Iec103LogicDNPOperCount,
        IEC103_VS_DP_LOGIC_DNP_OPER_OFF = Iec103ClassNoneOper,
        IEC103_VS_DP_LOGIC_DNP_OPER_CLASS0 = Iec103Class0Oper,
        IEC103_VS_DP_LOGIC_DNP_OPER_CLASS1 = Iec103Class1Oper,
        IEC103_VS_DP_LOGIC_DNP_OPER_CLASS2 = Iec103Class2Oper,
        IEC103_VS_DP_LOGIC_DNP_OPER_CLASS3 = Iec103Class3Oper,
        DPLogicDNPOper_NONE = Iec103ClassNoneOper,
        DPLogicDNPOper_DNP_CLASS0 = Iec103Class0Oper,
        DPLogicDNPOper_DNP_CLASS1 = Iec103Class1Oper,
        DPLogicDNPOper_DNP_CLASS2 = Iec103Class2Oper,
        DPLogicDNPOper_DNP_CLASS3 = Iec103Class3Oper
    };
}
