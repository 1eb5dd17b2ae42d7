/*
 * Extends the base GoCB with two settable flags and sets the inherited MinTime to 5 when it is
 * constructed.
 */
namespace DataModel.G5.iec61850
{
    public class GoCB : DataModel.iec61850.GoCB
    {
        public bool AddQt
        {
            get;
            set;
        }

        public bool AddTm
        {
            get;
            set;
        }

        public GoCB()
        {
            MinTime = 5;        
        }
    }
}
