using VelraBex.Common.DataTypes;

namespace DataModel.G5.Logic
{
    /// <summary>
    /// A 128-bit mask kept as four 32-bit words, lowest word first, as the device stores it.
    /// </summary>
    public class BitMaskExtended
    {
        public BitMaskExtended(int[] words)
        {
            Words = new int[4];
            System.Array.Copy(words, Words, System.Math.Min(words.Length, 4));
        }

        public int[] Words { get; }

        public bool IsBitSet(int bit) => (((UInt128)this >> bit) & 1) != 0;

        public static explicit operator UInt128(BitMaskExtended mask)
        {
            return new UInt128(((ulong)(uint)mask.Words[3] << 32) | (uint)mask.Words[2], ((ulong)(uint)mask.Words[1] << 32) | (uint)mask.Words[0]);
        }

        public static explicit operator BitMaskExtended(UInt128 value)
        {
            return new BitMaskExtended(new[]
            {
                unchecked((int)(uint)value.Lower), unchecked((int)(uint)(value.Lower >> 32)),
                unchecked((int)(uint)value.Upper), unchecked((int)(uint)(value.Upper >> 32))
            });
        }

        public static explicit operator BitMaskExtended(int value) => (BitMaskExtended)(UInt128)value;

        public override string ToString() => ((UInt128)this).ToString();
    }
}
