using System.Collections.Generic;
using System.Linq;
using DataModel.Matrix;
using RelayCom.VepsetStack;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// The output matrix of a device, and the rules deciding whether an item's values can be
    /// copied or converted to another configuration.
    /// </summary>
    public class MatrixCodec
    {
        /// <summary>
        /// OMC values that hold the extended logic connections.
        /// </summary>
        public static readonly OMCIndex[] LogicConnectionExtendIndices = new OMCIndex[0];

        private readonly OutputMatrix outputMatrix;

        public MatrixCodec(OutputMatrix outputMatrix)
        {
            this.outputMatrix = outputMatrix;
        }

        public OutputMatrix GetOutputMatrix() => outputMatrix;

        /// <summary>
        /// Per value: the same value is NoChanges; a read-only target ReadOnly; another kind of
        /// range DifferentRangeType; a text longer than the target's length DifferentValueLength;
        /// an option the target lacks NonEnumMember; a number outside its range InvalidValue.
        /// </summary>
        public static ParameterCopyStatus GetCopyItemStatus(string[] rangeOptions, RangeType range, string[] userValues, DBItem.ItemType type, DBItem destinationItem, int itemLength)
        {
            var destination = destinationItem.Parameter;
            var reasons = new List<CopyItemStatus>();
            for (int i = 0; i < userValues.Length; i++)
            {
                var value = userValues[i];
                if (i >= destination.Length)
                {
                    reasons.Add(CopyItemStatus.NoTargetItem);
                }
                else if (destination.GetUserValue(i) == value)
                {
                    reasons.Add(CopyItemStatus.NoChanges);
                }
                else if (!destination.CanBeWritten)
                {
                    reasons.Add(CopyItemStatus.ReadOnly);
                }
                else if (destination.Range != range && !(IsText(destination.Range) && IsText(range)))
                {
                    reasons.Add(CopyItemStatus.DifferentRangeType);
                }
                else if (IsText(range) && destination.ItemLength > 0 && System.Text.Encoding.UTF8.GetByteCount(value ?? string.Empty) > destination.ItemLength)
                {
                    reasons.Add(CopyItemStatus.DifferentValueLength);
                }
                else if (!destination.IsValidValue(i, value))
                {
                    reasons.Add(IsChoice(range) ? CopyItemStatus.NonEnumMember : CopyItemStatus.InvalidValue);
                }
                else
                {
                    reasons.Add(CopyItemStatus.ALLOW);
                }
            }

            return new ParameterCopyStatus(reasons.ToArray());
        }

        /// <summary>
        /// Conversion to another device or protocol set follows the same rules as a copy.
        /// </summary>
        public static ParameterCopyStatus GetConvertItemStatus(DBItem sourceItem, DBItem destinationItem)
        {
            return GetCopyItemStatus(sourceItem.RangeOptions, sourceItem.Range, sourceItem.GetUserValueArray(), sourceItem.Type, destinationItem, sourceItem.Parameter.ItemLength);
        }

        private static bool IsText(RangeType range) => range == RangeType.TEXT || range == RangeType.TextOrEmpty || range == RangeType.TextBox || range == RangeType.TextAndNumber;

        private static bool IsChoice(RangeType range) => range == RangeType.Set || range == RangeType.Comboxbox;
    }
}
