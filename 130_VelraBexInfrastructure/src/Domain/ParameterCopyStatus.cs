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
        public static readonly ParameterCopyStatus Empty = new ParameterCopyStatus(new CopyItemStatus[0]);

        private readonly CopyItemStatus[] statuses;

        public ParameterCopyStatus(CopyItemStatus[] statuses)
        {
            this.statuses = statuses;
        }

        public ParameterCopyStatus(CopyItemStatus status) : this(new[] { status })
        {
        }

        public IReadOnlyList<CopyItemStatus> Statuses => statuses;

        /// <summary>
        /// The first status that is a warning; NoChanges when nothing changes; ALLOW otherwise;
        /// null for no values.
        /// </summary>
        public CopyItemStatus? GeneralItemStatus
        {
            get
            {
                if (statuses.Length == 0)
                {
                    return null;
                }

                var warning = statuses.Where(IsWarning).Select(s => (CopyItemStatus?)s).FirstOrDefault();
                if (warning != null)
                {
                    return warning;
                }

                return statuses.All(s => s == CopyItemStatus.NoChanges) ? CopyItemStatus.NoChanges : CopyItemStatus.ALLOW;
            }
        }

        public bool CanCopy() => statuses.Any(IsCopied);

        public bool CanCopyOrNoChanges() => CanCopy() || (statuses.Length > 0 && statuses.All(s => s == CopyItemStatus.NoChanges));

        /// <summary>
        /// Value indices that are copied.
        /// </summary>
        public int[] CanCopyIndices() => Enumerable.Range(0, statuses.Length).Where(i => IsCopied(statuses[i])).ToArray();

        public bool CanLog() => statuses.Any(IsWarning);

        /// <summary>
        /// True when values were converted with a warning.
        /// </summary>
        public bool ConvertWarningStatus() => statuses.Any(s => s == CopyItemStatus.ConvertedWithWarning);

        /// <summary>
        /// The value indices not copied (or copied with a warning), grouped by status.
        /// </summary>
        public Dictionary<CopyItemStatus, int[]> WarningIndicesReason()
        {
            return Enumerable.Range(0, statuses.Length).Where(i => IsWarning(statuses[i]))
                .GroupBy(i => statuses[i]).ToDictionary(g => g.Key, g => g.ToArray());
        }

        private static bool IsCopied(CopyItemStatus status) => status == CopyItemStatus.ALLOW || status == CopyItemStatus.ConvertedWithWarning;

        private static bool IsWarning(CopyItemStatus status) => status != CopyItemStatus.ALLOW && status != CopyItemStatus.NoChanges;
    }
}
