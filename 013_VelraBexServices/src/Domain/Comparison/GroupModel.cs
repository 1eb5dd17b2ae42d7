/*
 * Group of compared parameters that derives its comparison status from the BasicParameterModel
 * items it holds. Other IParameterModel kinds in Parameters are ignored by the check, and
 * subclasses override GetGroupComparisonStatus with their own rules.
 */
using System.Collections.Generic;
using System.Linq;
using DataModel.G5;
using VelraBex.Infrastructure.Enums.Comparison;
using VelraBex.Common.Common.Utils;

namespace VelraBex.Services.Domain.Comparison
{
    public class GroupModel
    {
        public GroupModel()
        {
            Parameters = new List<IParameterModel>();
        }
       
        public string DisplayName { get; set; }
        public string ToolTip { get; set; }
        public string Name { get; set; }
        public ParameterFlag ViewType { get; set; }
        public IList<IParameterModel> Parameters { get; set; }

        /// <summary>
        /// Checks run in priority order. Any shared parameter whose primary values differ gives
        /// Different, then any left-only parameter gives LeftSirenOnly, then any right-only one
        /// gives RightSirenOnly, and otherwise the result is Same. So a group holding both
        /// left-only and right-only parameters reports LeftSirenOnly, and an empty group reports
        /// Same.
        /// </summary>
        public virtual ComparisonStatus GetGroupComparisonStatus()
        {
            if (Parameters.OfType<BasicParameterModel>().Any(p => p.Occurance == ComparisonParameterOccurrence.Both && ParameterValuesHelper.CheckChanges(p.Name, p.PrimaryLeftValues, p.PrimaryRightValues, p.IsNumber)))
            {
                return ComparisonStatus.Different;
            }

            if (Parameters.OfType<BasicParameterModel>().Any(p => p.Occurance == ComparisonParameterOccurrence.Left))
            {
                return ComparisonStatus.LeftSirenOnly;
            }

            bool parameterFoundOnlyOnRight = Parameters.OfType<BasicParameterModel>().Any(p => p.Occurance == ComparisonParameterOccurrence.Right);
            if (parameterFoundOnlyOnRight)
            {
                return ComparisonStatus.RightSirenOnly;
            }

            return ComparisonStatus.Same;
        }
    }
}
