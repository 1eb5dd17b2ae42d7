/*
 * Adds an in-use flag and three dataset flags, which InAnyDataset combines.
 */
namespace DataModel.G5.iec61850
{
    public class LN0 : DataModel.iec61850.LN0
    {
        public bool InUse { get; set; }

        public bool InAnyDataset => InVertDs[0] || InVertDs[1] || InVertDs[2];

        public bool[] InVertDs { get; } = new bool[3];
    }
}
