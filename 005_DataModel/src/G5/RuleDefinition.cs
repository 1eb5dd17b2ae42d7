using System.Collections.Generic;
using System.Linq;

namespace DataModel.G5
{
    /// <summary>
    /// Defines a dependency rule
    /// A rule specifies a parameter that has an impact on the validity and visibility of another or multiple parameters
    /// Typically, dependency rules define relationships between multiple items. For example the timer can be enabled using an additional check box ("Enable timer" - checkbox checked or not?)
    /// Examples: "Enable timer" -> yes or no? -> if enabled, timer1 and timer2 are editable; if disabled, timer1 and timer2 are set to read-only
    /// </summary>
    public class RuleDefinition : IRemoveEventHandlers
    {
        /// <summary>
        /// Defines a source source parameter the rule is defined on. This is the parent.
        /// </summary>
        public Parameter Source { get; set; }

        /// <summary>
        /// Defines the rule
        /// 1. Source = F_DAT_01_REMOTE_ALARM       Rule = 0x0000  (rule flag, value is Other settings.Disabled)
        /// 2. Source = F_DAT_01_REMOTE_ALARM       Rule = 0x0001  (rule flag, value is Other settings.Enabled)
        /// 3. Source = F_DAT_01_SOME_PARAMETER     Rule = 0x0000  (rule value)
        /// 4. Source = F_DAT_01_SOME_PARAMETER     Rule = 0x0034  (rule value)
        /// 5. Source = F_DAT_01_SOME_ENUM_PARAMETER  Rule = 1  (number)
        /// 6. Source = F_DAT_01_SOME_ENUM_PARAMETER  Rule = 2  (number)
        /// </summary>
        public Parameter Rule { get; set; }

        /// <summary>
        /// Defines all parameters which are affected by the rule.
        /// </summary>
        public IList<RuleTargetParameter> Targets { get; set; }

        /// <summary>
        /// Defines the rule evaluation
        /// Block = the parameter value or flag must not be set by the The targeted parameterChild
        /// Required = the parameter value or flag must match the child
        /// </summary>
        public ParameterFlag RuleFlag { get; set; }

        /// <summary>
        /// Evaluates whether the targets are local
        /// Local means that they are defined within the application and not remotely, meaning that they are not mapped to a CANOpen object
        /// </summary>
        public bool IsLocalRule { get; set; }

        /// <summary>
        /// Defines which content view path is affected by this rule
        /// </summary>
        public RuleViewType ViewType { get; set; }

        /// <summary>
        /// Indicates whether the first source parameter is used for all other parameters (always true) or whether it is distributed
        /// according to their array length
        /// If TargetParameter.Length == Source.Length then it us distributed
        /// If TargetParameter.Length != Source.Length then it is not distributed
        /// </summary>
        public bool DistributeFirstSourceParameter => Source.ItemLength != (Targets.FirstOrDefault(t => t.TargetParameter != null)?.TargetParameter?.Length ?? 0);

        /// <summary>
        /// Equality covers Rule, Source, Targets in order and RuleFlag; ViewType and IsLocalRule
        /// are not compared.
        /// </summary>
        public override bool Equals(object obj)
        {
            var comparer = obj as RuleDefinition;
            // Rule and Source must be non-null on this instance or Equals throws.
            return comparer != null && Rule.Equals(comparer.Rule) && Source.Equals(comparer.Source) && Targets.SequenceEqual(comparer.Targets) && RuleFlag == comparer.RuleFlag;
        }

        /// <summary>
        /// Targets is left out of the hash so it can change without moving the rule's hash; equal
        /// rules still hash equally.
        /// </summary>
        public override int GetHashCode()
        {
            int rule = Rule?.GetHashCode() ?? 0;
            int source = Source?.GetHashCode() ?? 0;
            // Example: rule hash 0, source hash 0, flag 1 gives (391*23)*23+1 = 206840.
            return ((391 + rule) * 23 + source) * 23 + (int)RuleFlag;
        }

        /// <summary>
        /// Clears every target's parameter link before emptying the list, so no target keeps its
        /// parameter.
        /// </summary>
        public void RemoveEventHandlers()
        {
            foreach (RuleTargetParameter dep in Targets)
            {
                dep.RemoveEventHandlers();
            }

            Targets.Clear();
        }
    }

    /// <summary>
    /// Tracks the per-element validation result of one rule target.
    /// </summary>
    public class RuleTargetParameter : IRemoveEventHandlers
    {
        public Parameter TargetParameter { get; set; }

        public bool IsApplied { get; set; }

        /// <summary>
        /// Fixed at construction; a later change to TargetParameter does not resize ResultArray.
        /// </summary>
        private readonly int resultArrayLength;

        /// <summary>
        /// Indicates whether all elements are applied
        /// Setting the property
        /// Either sets the first element if the array has only one entry or sets all elements to the same value.
        /// </summary>
        public bool Result
        {
            get
            {
                // An empty ResultArray yields true, since All over no elements is true.
                return ResultArray.All(x => x);
            }

            set
            {
                // The single-element case writes index 0 only; the loop below covers every other
                // length.
                if (this.resultArrayLength == 1)
                {
                    this.ResultArray[0] = value;
                    return;
                }

                for (int i = 0; i < this.ResultArray.Length; i++)
                {
                    this.ResultArray[i] = value;
                }
            }
        }

        /// <summary>
        /// Indicates whether the rule has been validated successfully
        /// </summary>
        public bool[] ResultArray { get; set; }

        public RuleTargetParameter(Parameter parameter)
        {
            this.TargetParameter = parameter;
            // Without a parameter one result slot is kept, so Result still has something to hold.
            this.resultArrayLength = parameter != null ? parameter.Length : 1;
            this.ResultArray = new bool[this.resultArrayLength];
        }

        public void RemoveEventHandlers()
        {
            // Drops only the parameter reference; ResultArray stays as it is.
            this.TargetParameter = null;
        }
    }
}
