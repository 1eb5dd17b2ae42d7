/*
 * Logic group that only ever reports Same or Different. It first compares which input signals each
 * side uses in logic, then compares selected value indices of each parameter. Output signals are
 * recognised by name prefix, and inputs by membership in the per-side usage arrays passed to the
 * constructor. GetIndicesToCompare uses these two tests to choose the index set handed to
 * CheckChanges.
 */
using DataModel.G5;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums.Comparison;
using System.Linq;

namespace VelraBex.Services.Domain.Comparison
{
    public class LogicGroupModel : GroupModel
    {
        /// <summary>
        /// Index sets passed to CheckChanges, one for input signals used in logic and one for logic
        /// output signals.
        /// </summary>
        private static readonly int[] InputIndexesToCompare = new int[] { 7, 10, 19, 20, 21, 22, 23, 24 };
        private static readonly int[] OutputIndexesToCompare = new int[] { 0, 1, 2, 3, 11, 12, 14, 15, 17, 18 };

        /// <summary>
        /// Either array may be null; a null array means no signal counts as used on that side, and
        /// the usage comparison in GetGroupComparisonStatus is skipped.
        /// </summary>
        private readonly string[] leftInputSignalsUsedInLogic;
        private readonly string[] rightInputSignalsUsedInLogic;
        
        public bool IsInputSignalUsedInLogic(bool firstSide, string itemName)
        {
            if (firstSide)
            {
                return leftInputSignalsUsedInLogic != null && leftInputSignalsUsedInLogic.Contains(itemName);
            }

            return rightInputSignalsUsedInLogic != null && rightInputSignalsUsedInLogic.Contains(itemName);
        }

        public bool IsLogicOutputSignal(string itemName)
        {
            // A null itemName throws here. In GetIndicesToCompare this prefix test wins over the
            // input usage test.
            return itemName.StartsWith("OMC_LMatrix");
        }

        public LogicGroupModel(string[] leftInputSignalsUsedInLogic, string[] rightInputSignalsUsedInLogic)
        {
            this.leftInputSignalsUsedInLogic = leftInputSignalsUsedInLogic;
            this.rightInputSignalsUsedInLogic = rightInputSignalsUsedInLogic;
        }

        public override ComparisonStatus GetGroupComparisonStatus()
        {
            if (leftInputSignalsUsedInLogic != null && rightInputSignalsUsedInLogic != null)
            {
                // SequenceEqual is order-sensitive, so the same signals listed in a different
                // order count as Different.
                if (!leftInputSignalsUsedInLogic.SequenceEqual(rightInputSignalsUsedInLogic))
                {
                    return ComparisonStatus.Different;
                }
            }

            // Indices are always chosen from the left side's usage list, including for the right
            // values.
            if (Parameters.OfType<BasicParameterModel>().Any(p => p.Occurance == ComparisonParameterOccurrence.Both && ParameterValuesHelper.CheckChanges(p.Name, p.PrimaryLeftValues, p.PrimaryRightValues, p.IsNumber, GetIndicesToCompare(true, p.Name))))
            {
                return ComparisonStatus.Different;
            }

            // One-sided parameters give Different only when CheckIfValueIsSet accepts their
            // values, whereas GroupModel reports LeftSirenOnly or RightSirenOnly for them.
            if (Parameters.OfType<BasicParameterModel>().Any(p => p.Occurance == ComparisonParameterOccurrence.Left && ParameterValuesHelper.CheckIfValueIsSet(p.PrimaryLeftValues)))
            {
                return ComparisonStatus.Different;
            }

            if (Parameters.OfType<BasicParameterModel>().Any(p => p.Occurance == ComparisonParameterOccurrence.Right && ParameterValuesHelper.CheckIfValueIsSet(p.PrimaryRightValues)))
            {
                return ComparisonStatus.Different;
            }

            return ComparisonStatus.Same;
        }

        private int[] GetIndicesToCompare(bool firstSide, string itemName)
        {
            if (IsLogicOutputSignal(itemName))
            {
                return LogicGroupModel.OutputIndexesToCompare;
            }

            if (IsInputSignalUsedInLogic(firstSide, itemName))
            {
                return LogicGroupModel.InputIndexesToCompare;
            }

            // Signals that are neither outputs nor used inputs pass a null index set to
            // CheckChanges.
            return null;
        }
    }
}
