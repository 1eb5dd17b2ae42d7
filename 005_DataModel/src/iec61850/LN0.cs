/*
 * LN subtype with no added members; LD holds one separately.
 */
namespace DataModel.iec61850
{
    public class LN0 : LN
    {
    }
}
