/*
 * LN subtype with no added members of its own.
 */
namespace DataModel.iec61850
{
    public class LPHD : LN
    {
    }
}
