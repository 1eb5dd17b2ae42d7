using System.Collections.Generic;
using System.Linq;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Infrastructure.Domain
{
    /// <summary>
    /// Whether the values of one item can be copied to its counterpart, value index by value
    /// index, and why not where they cannot.
    /// </summary>
    public class ParameterCopyStatus
    {
        /// <summary>
        /// Why a value is or is not copied; the names are the endings of the copy messages.
        /// </summary>
        public enum Reason
        {
            Allowed,
            NoChanges,
            DifferentRangeType,
            DifferentValueLength,
            InvalidValue,
            NonEnumMember,
            NoTargetItem,
            ReadOnly,
            ConvertedWithWarning
        }

        public static readonly ParameterCopyStatus Empty = new ParameterCopyStatus(new Reason[0]);

        private readonly Reason[] reasons;

        public ParameterCopyStatus(Reason[] reasons)
        {
            this.reasons = reasons;
        }

        public ParameterCopyStatus(CopyItemStatus[] statuses) : this(statuses.Select(ToReason).ToArray())
        {
        }

        public ParameterCopyStatus(CopyItemStatus status) : this(new[] { status })
        {
        }

        public IReadOnlyList<Reason> Reasons => reasons;

        /// <summary>
        /// The first reason that blocks a value; NoChanges when nothing changes; else Allowed.
        /// </summary>
        public Reason GeneralItemStatus
        {
            get
            {
                var blocking = reasons.Where(IsWarning).ToList();
                if (blocking.Any())
                {
                    return blocking.First();
                }

                return reasons.Length > 0 && reasons.All(r => r == Reason.NoChanges) ? Reason.NoChanges : Reason.Allowed;
            }
        }

        public bool CanCopy() => reasons.Any(r => r == Reason.Allowed || r == Reason.ConvertedWithWarning);

        public bool CanCopyOrNoChanges() => CanCopy() || (reasons.Length > 0 && reasons.All(r => r == Reason.NoChanges));

        /// <summary>
        /// Value indices that can be copied.
        /// </summary>
        public int[] CanCopyIndices() => Enumerable.Range(0, reasons.Length).Where(i => reasons[i] == Reason.Allowed || reasons[i] == Reason.ConvertedWithWarning).ToArray();

        public bool CanLog() => reasons.Any(IsWarning);

        /// <summary>
        /// The value indices not copied (or copied with a warning), grouped by reason.
        /// </summary>
        public Dictionary<Reason, List<int>> WarningIndicesReason()
        {
            return Enumerable.Range(0, reasons.Length).Where(i => IsWarning(reasons[i]))
                .GroupBy(i => reasons[i]).ToDictionary(g => g.Key, g => g.ToList());
        }

        private static bool IsWarning(Reason reason) => reason != Reason.Allowed && reason != Reason.NoChanges;

        private static Reason ToReason(CopyItemStatus status)
        {
            switch (status)
            {
                case CopyItemStatus.ALLOW:
                    return Reason.Allowed;
                case CopyItemStatus.SAME:
                    return Reason.NoChanges;
                case CopyItemStatus.TOOLONG:
                    return Reason.DifferentValueLength;
                case CopyItemStatus.NO_DESTINATION:
                    return Reason.NoTargetItem;
                default:
                    return Reason.ConvertedWithWarning;
            }
        }
    }
}
