using System;

namespace VelraBex.Common.DataTypes
{
    /// <summary>
    /// A 128-bit unsigned integer (the framework has none): the bit masks of the logic blocks.
    /// </summary>
    public readonly struct UInt128 : IEquatable<UInt128>
    {
        public UInt128(ulong upper, ulong lower)
        {
            Upper = upper;
            Lower = lower;
        }

        public ulong Upper { get; }

        public ulong Lower { get; }

        public static implicit operator UInt128(ulong value) => new UInt128(0, value);

        public static implicit operator UInt128(int value) => new UInt128(0, unchecked((ulong)value));

        public static UInt128 operator |(UInt128 left, UInt128 right) => new UInt128(left.Upper | right.Upper, left.Lower | right.Lower);

        public static UInt128 operator &(UInt128 left, UInt128 right) => new UInt128(left.Upper & right.Upper, left.Lower & right.Lower);

        public static UInt128 operator <<(UInt128 value, int shift)
        {
            shift &= 127;
            if (shift == 0)
            {
                return value;
            }

            if (shift >= 64)
            {
                return new UInt128(value.Lower << (shift - 64), 0);
            }

            return new UInt128((value.Upper << shift) | (value.Lower >> (64 - shift)), value.Lower << shift);
        }

        public static UInt128 operator >>(UInt128 value, int shift)
        {
            shift &= 127;
            if (shift == 0)
            {
                return value;
            }

            if (shift >= 64)
            {
                return new UInt128(0, value.Upper >> (shift - 64));
            }

            return new UInt128(value.Upper >> shift, (value.Lower >> shift) | (value.Upper << (64 - shift)));
        }

        public static bool operator ==(UInt128 left, UInt128 right) => left.Equals(right);

        public static bool operator !=(UInt128 left, UInt128 right) => !left.Equals(right);

        public bool Equals(UInt128 other) => Upper == other.Upper && Lower == other.Lower;

        public override bool Equals(object obj) => obj is UInt128 other && Equals(other);

        public override int GetHashCode() => Upper.GetHashCode() ^ Lower.GetHashCode();

        public override string ToString() => Upper == 0 ? Lower.ToString() : $"0x{Upper:X16}{Lower:X16}";
    }
}
