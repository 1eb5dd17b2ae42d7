/*
 * Adds in-use and availability flags, plus three dataset flags that InAnyDataset reads.
 */
namespace DataModel.G5.iec61850
{
    public class LN : DataModel.iec61850.LN
    {
        public bool InUse { get; set; }

        public  bool InAnyDataset => InVertDs[0] || InVertDs[1] || InVertDs[2];

        public bool Available { get; set; }

        public bool[] InVertDs { get; } = new bool[3];
    }
}
