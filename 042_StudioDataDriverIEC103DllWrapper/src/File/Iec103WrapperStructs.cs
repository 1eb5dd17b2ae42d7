/*
 * Plain structs pair an index with a logic or DNP operator, or text with an Iec103Bool_t flag; the
 * char array fields are references, so struct copies share them and default structs hold null.
 */
namespace Studio.Data.Driver.IEC103DllWrapper.File
{
    public struct DPLogicTerm
    {
        public int index;
        public DPLogicOper oper;
    }

    public struct DPLogicDNPTerm
    {
        public int index;
        public DPLogicDNPOper oper;
    }

    public struct DPConfigSelectTabItem
    {
        public char[] MPAGrpText;
        public char[] FktGrpText;
        public char[] DescrText;
        public Iec103Bool_t visible;
    }

    public struct DPBitStreamItem
    {
        public char[] desc;
        public Iec103Bool_t on;
    }
}
