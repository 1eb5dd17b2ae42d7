/*
 * Plain data record for one channel: number, type code, state flags, label and description texts,
 * plus a value element index and bit index.
 */
namespace DataModel.G5
{
    public class Channel
    {
        public enum Type
        {
            Undefined = 0,
            Common = 1,
            Stage = 2,
            Reclose = 3,
            Object = 4,
            Arcl = 5,
            Logic = 6,
            Application = 7,
            Illegal = 255
        }

        public int ChnNro { get; set; }
        /// <summary>
        /// Held as a plain int; nothing here converts it to the Type enum.
        /// </summary>
        public int ChnType { get; set; }
        public bool Valid { get; set; }
        public bool Blockable { get; set; }
        public bool Enabled { get; set; }
        public string Label { get; set; }
        public string Description { get; set; }
        public bool InUse { get; set;  }
        public int ValueElementIndex { get; set; }
        public int BitIndex { get; set; }
        
    }
}
