/*
 * Parses and formats a one-line unit configuration record such as "05: A=007 W=1.5 H=04 T=1/02
 * L=0/00 I=0/00 P=0/00 C=L-- extra". TryParse splits the line on spaces and takes the index from
 * the text before the colon. It finds every other field by its leading letter and keeps any tokens
 * after the ninth as UnknownParams. ConfigResult rebuilds the same layout, and equality and
 * hashing compare that text. SetFieldValue returns an edited copy, since the setters are private.
 * The nested PositionIndex and OptionGroup structs parse and format the slash-pair fields and the
 * three-character flag field.
 */
using VelraBex.Common;
using VelraBex.Infrastructure.Enums;
using System;
using System.Linq;
using System.Globalization;

namespace DataModel.G5.ArcAEM
{
    /// <summary>
    ///     MPU configuration for:
    ///     - Address
    ///     - SW Version
    ///     - Channels
    ///     - OptionMode (Multi Elements)
    ///     - GroupL
    ///     - GroupI
    ///     - Scheme
    ///     - Relay Mode and Latchable
    /// </summary>
    public struct ArcAEMUnitMap : IEquatable<ArcAEMUnitMap>
    {
        #region Fields

        /// <summary>
        /// Never assigned, so it is the default value: numeric fields zero, nested structs at their
        /// own defaults, UnknownParams null.
        /// </summary>
        public static ArcAEMUnitMap Empty { get; }

        #endregion Fields

        #region Properties

        public ushort Index { get; private set; }
        /// <summary>
        /// Pads to at least two digits: 5 gives "05", while 123 stays "123".
        /// </summary>
        public string IndexStr { get { return string.Format("{0:#00}", Index); } }

        public ushort AddressId { get; private set; }
        public string AddressIdStr { get { return string.Format("{0:000}", AddressId); } }

        public float SoftwareVersion { get; private set; }
        /// <summary>
        /// Rounds to one decimal with a culture-independent dot, so versions that differ only past
        /// the first decimal format alike and compare equal.
        /// </summary>
        public string SoftwareVersionStr { get { return SoftwareVersion.ToString("0.0", CultureInfo.InvariantCulture); } }

        public byte Channels { get; private set; }
        public string ChannelsStr { get { return string.Format("{0:00}", Channels); } }

        public PositionIndex Type { get; private set; }
        public PositionIndex GroupL { get; private set; }
        public PositionIndex GroupI { get; private set; }
        public PositionIndex Scheme { get; private set; }
        public OptionGroup Option { get; private set; }

        /// <summary>
        /// Holds the tokens after the ninth one read by TryParse, and is null on Empty and on a new
        /// instance.
        /// </summary>
        public string[] UnknownParams { get; private set; }

        public string[] FieldsValues
        {
            get
            {
                // GetFieldValue indexes this array by the integer value of ArcAEMConfiFieldIndex,
                // so positions run Index at 0 through Option at 8, with unknown parameters from 9.
                // An index past the end throws IndexOutOfRangeException.
                return new[] { IndexStr, AddressIdStr, SoftwareVersionStr, ChannelsStr, Type.ToString(), GroupL.ToString(), GroupI.ToString(), Scheme.ToString(), Option.ToString() }
                    .Concat(UnknownParams ?? new string[0])
                    .ToArray();
            }
        }

        public string GetFieldValue(ArcAEMConfiFieldIndex index)
        {
            return this.FieldsValues[(int)index];
        }

        public string ConfigResult
        {
            get
            {
                // Uses the same letters and order that TryParse looks for. With no unknown
                // parameters, the result ends in a trailing space, which is part of the text
                // compared by Equals.
                return string.Format("{0}: A={1} W={2} H={3} T={4} L={5} I={6} P={7} C={8} {9}", IndexStr, AddressIdStr, SoftwareVersionStr, ChannelsStr, Type, GroupL, GroupI, Scheme, Option, UnknownParams != null ? string.Join(" ", UnknownParams) : string.Empty);
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Returns a changed copy and leaves this instance untouched. If the input does not parse,
        /// or the index has no case below, the copy is returned unchanged. UnknownParams cannot be
        /// set here. Any exception is logged and Empty is returned.
        /// </summary>
        public ArcAEMUnitMap SetFieldValue(string input, ArcAEMConfiFieldIndex index)
        {
            try
            {
                // Struct assignment copies the value, so the private setters below change only the
                // copy.
                ArcAEMUnitMap unitMap = this;

                switch (index)
                {
                    case ArcAEMConfiFieldIndex.Index: { ushort val = 0; if (ushort.TryParse(input, out val)) unitMap.Index = val; break; }
                    case ArcAEMConfiFieldIndex.AddressId: { ushort val = 0; if (ushort.TryParse(input, out val)) unitMap.AddressId = val; break; }
                    // Parses with the invariant culture so that "1.5" reads the same as
                    // SoftwareVersionStr writes it.
                    case ArcAEMConfiFieldIndex.SoftwareVersion: { float val = 0; if (float.TryParse(input, NumberStyles.Number, CultureInfo.InvariantCulture, out val)) unitMap.SoftwareVersion = val; break; }
                    case ArcAEMConfiFieldIndex.Channels: { byte val = 0; if (byte.TryParse(input, out val)) unitMap.Channels = val; break; }
                    case ArcAEMConfiFieldIndex.Type: { PositionIndex val; if (PositionIndex.TryParse(input, out val)) unitMap.Type = val; break; }
                    case ArcAEMConfiFieldIndex.GroupL: { PositionIndex val; if (PositionIndex.TryParse(input, out val)) unitMap.GroupL = val; break; }
                    case ArcAEMConfiFieldIndex.GroupI: { PositionIndex val; if (PositionIndex.TryParse(input, out val)) unitMap.GroupI = val; break; }
                    case ArcAEMConfiFieldIndex.Scheme: { PositionIndex val; if (PositionIndex.TryParse(input, out val)) unitMap.Scheme = val; break; }
                    case ArcAEMConfiFieldIndex.OptionGroup: { OptionGroup val; if (OptionGroup.TryParse(input, out val)) unitMap.Option = val; break; }
                    default:
                        break;
                }

                return unitMap;
            }
            catch (Exception ex)
            {
                EPLogger.Current.Warn(LogPrefix.Device, "ArcAEMUnitMap.SetFieldValue Unknown error while parsing string value", ex);
            }

            return ArcAEMUnitMap.Empty;
        }

        public static bool TryParse(string input, out ArcAEMUnitMap result)
        {
            result = new ArcAEMUnitMap();

            if (string.IsNullOrEmpty(input))
                return false;

            // Removing empty entries keeps repeated spaces from creating empty tokens.
            string[] splitted = input.Split(new[] { " " }, StringSplitOptions.RemoveEmptyEntries);

            // Nine tokens are required, but this does not check which letters they start with;
            // each lookup below does that.
            if (splitted.Length < 9)
                return false;

            int colon = splitted[0].IndexOf(':');
            if (colon < 0)
                return false;

            ushort uIndex;
            // Drops everything from the colon on, so "05:" yields 5.
            if (!ushort.TryParse(splitted[0].Remove(colon), out uIndex))
                return false;

            ushort uAddr;
            // Takes the first token starting with the letter and drops the letter and the
            // character after it: "A=007" becomes "007". If no token matches, ?. passes null, the
            // parse fails and the method returns false.
            if (!ushort.TryParse(splitted.FirstOrDefault(s => s.StartsWith("A"))?.Remove(0, 2), out uAddr))
                return false;

            float uVer;
            if (!float.TryParse(splitted.FirstOrDefault(s => s.StartsWith("W"))?.Remove(0, 2), NumberStyles.Number, CultureInfo.InvariantCulture, out uVer))
                return false;

            byte uChan;
            if (!byte.TryParse(splitted.FirstOrDefault(s => s.StartsWith("H"))?.Remove(0, 2), out uChan))
                return false;

            PositionIndex type;
            // Field lookup does not depend on order, so "L=" could come before "T=". Only the
            // first token with each letter is used.
            if (!PositionIndex.TryParse(splitted.FirstOrDefault(s => s.StartsWith("T"))?.Remove(0, 2), out type))
                return false;

            PositionIndex gl;
            if (!PositionIndex.TryParse(splitted.FirstOrDefault(s => s.StartsWith("L"))?.Remove(0, 2), out gl))
                return false;

            PositionIndex gi;
            if (!PositionIndex.TryParse(splitted.FirstOrDefault(s => s.StartsWith("I"))?.Remove(0, 2), out gi))
                return false;

            PositionIndex sc;
            if (!PositionIndex.TryParse(splitted.FirstOrDefault(s => s.StartsWith("P"))?.Remove(0, 2), out sc))
                return false;

            OptionGroup op;
            if (!OptionGroup.TryParse(splitted.FirstOrDefault(s => s.StartsWith("C"))?.Remove(0, 2), out op))
                return false;

            // Unlike the lookups above, unknown parameters are taken by position, on the
            // assumption that the nine known fields fill the first nine tokens.
            result = new ArcAEMUnitMap() { Index = uIndex, AddressId = uAddr, Channels = uChan, Type = type, GroupI = gi, GroupL = gl, Option = op, Scheme = sc, SoftwareVersion = uVer, UnknownParams = splitted.Skip(9).ToArray() };
            return true;
        }

        #endregion Methods

        #region IEquatable

        public bool Equals(ArcAEMUnitMap other)
        {
            // Compares the formatted ConfigResult text, so two maps whose fields render
            // identically are equal even if the stored floats differ.
            return this.ConfigResult == other.ConfigResult;
        }

        public override int GetHashCode()
        {
            return ConfigResult.GetHashCode();
        }

        #endregion IEquatable

        #region Structs

        /// <summary>
        ///     Position/Index
        /// </summary>
        public struct PositionIndex : IEquatable<PositionIndex>
        {
            public static PositionIndex Empty { get; }

            #region Position

            public byte Position { get; private set; }
            /// <summary>
            /// Position is written with at least one digit and Index with two, so position 1 and
            /// index 2 give "1/02".
            /// </summary>
            public string PositionStr { get { return string.Format("{0:0}", Position); } }

            public byte Index { get; private set; }
            public string IndexStr { get { return string.Format("{0:00}", Index); } }


            #endregion Position

            public bool Equals(PositionIndex other)
            {
                // Equality and hashing go through ToString, so they follow the padded text form.
                return this.ToString() == other.ToString();
            }

            public override string ToString()
            {
                return PositionStr + "/" + IndexStr;
            }

            public override int GetHashCode()
            {
                return this.ToString().GetHashCode();
            }

            /// <summary>
            /// Splits at the first slash: "1/02" gives position 1 and index 2. "1/2/3" fails
            /// because "2/3" is not a byte, and so does any part above 255.
            /// </summary>
            public static bool TryParse(string input, out PositionIndex value)
            {
                value = Empty;

                if (input == null || input.Length <= 0)
                    return false;

                int i = input.IndexOf('/');

                if (i == -1) //not found
                    return false;

                byte pos;
                if (!byte.TryParse(input.Substring(0, i), out pos))
                    return false;

                byte idx;
                if (!byte.TryParse(input.Substring(i + 1), out idx))
                    return false;

                value = new PositionIndex() { Position = pos, Index = idx };
                return true;
            }
        }

        public struct OptionGroup : IEquatable<OptionGroup>
        {
            public static OptionGroup Empty { get; }

            public bool GroupL { get; private set; }
            public bool GroupI { get; private set; }
            public bool RelayLatch { get; private set; }

            public bool Equals(OptionGroup other)
            {
                return this.ToString() == other.ToString();
            }

            public override string ToString()
            {
                // Each flag is written as its letter when set and as '-' when not, always three
                // characters.
                return (GroupL ? "L" : "-") + (GroupI ? "I" : "-") + (RelayLatch ? "R" : "-");
            }

            public override int GetHashCode()
            {
                return this.ToString().GetHashCode();
            }

            /// <summary>
            /// Accepts only exactly three characters. Any character other than the expected letter
            /// in its slot reads as false, so "XYZ" parses the same as "---".
            /// </summary>
            public static bool TryParse(string input, out OptionGroup value)
            {
                value = Empty;
                if (input == null || input.Length != 3)
                    return false;

                value = new OptionGroup() { GroupL = input[0] == 'L', GroupI = input[1] == 'I', RelayLatch = input[2] == 'R' };
                return true;
            }
        }

        #endregion Structs
    }
}
