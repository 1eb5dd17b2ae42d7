/*
 * One device port: name, address and index are fixed at construction, while Enabled and Connected
 * are settable flags that start false.
 */
using System;

namespace Studio.Data.Library.Device.Command
{
    public class PortsListItem
    {
        public PortsListItem(string name, int address, int index)
        {
            this.Name = name;
            this.Address = address;
            this.Index = index;
        }

        #region Properties
        public string Name { get; private set; }

        public int Address { get; private set; }

        public int Index { get; private set; }

        public bool Enabled { get; set; }

        public bool Connected { get; set; }
        #endregion
    }
}
