using System.Collections.Generic;

namespace RelayCom.VepsetStack
{
    /// <summary>
    /// Device task that reads or writes a set of database items.
    /// </summary>
    public class ItemTransferTask : SingleTaskHandler
    {
        public ItemTransferTask(Device device) : base(device, true)
        {
        }

        public List<DBItem> Items { get; } = new List<DBItem>();
    }
}
