/*
 * Links a data-model record number to its model and its owning file descriptor.
 */
using IEC103DotNetDriver.SR;

namespace IEC103DotNetDriver.Bridge
{
    public class Iec103SettingIdByDotNet
    {
        public Iec103FileDesc fileDesc;
        public P6DMOD model;
        public uint recNum;
    }
}
