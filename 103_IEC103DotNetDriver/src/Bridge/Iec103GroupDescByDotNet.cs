/*
 * Node of the settings group tree, holding its id, parent id, fixed-size name buffer, own setting
 * count and child groups.
 */
namespace IEC103DotNetDriver.Bridge
{
    public class Iec103GroupDescByDotNet
    {
        public uint id;
        public uint parentId;

        /// <summary>
        /// Equivalent of GrpA.
        /// </summary>
        public char[] name = new char[21];
        public uint settingCount;

        public Iec103GroupDescListByDotNet children = new Iec103GroupDescListByDotNet();
    }
}
