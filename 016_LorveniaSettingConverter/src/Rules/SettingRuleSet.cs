using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.SettingFiles;
using System.Collections.Generic;
using System.Linq;

namespace Lorvenia.SettingConverter.Rules
{
    /// <summary>
    /// A rule set.
    /// </summary>
    public class SettingRuleSet : ErrorCollection, IValidator
    {
        /// <summary>
        /// Gets or sets the item identifier.
        /// </summary>
        public IItemId Id { get; set; }

        /// <summary>
        /// Gets or sets the setting the rule set is applied to.
        /// </summary>
        public Setting Setting { get; set; }

        /// <summary>
        /// Gets or sets the setting's full name. This full name is for output and logging purposes.
        /// </summary>
        public string FullName { get; set; }

        /// <summary>
        /// Gets or sets remarks about the rule set.
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// The back reference to the setting file manager.
        /// </summary>
        public ISettingFileManager FileManager { get; protected set; }

        /// <summary>
        /// Gets or sets the evaluation policy of the rule subsets of the rule set.
        /// </summary>
        public RuleHitPolicy RuleHitPolicy { get; set; }

        /// <summary>
        /// Gets the rule subsets holded by the rule set.
        /// </summary>
        public List<SettingRuleSubset> RuleSubsets { get; protected set; }

        /// <summary>
        /// Gets or sets the status of the rule set.
        /// </summary>
        public SettingRuleSetStatus Status { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SettingRuleSet " /> class.
        /// </summary>
        /// <param name="id">The identifier of the setting the rule set is applied to.</param>
        /// <param name="setting">The setting the rule set is applied to.</param>
        /// <param name="fullName">The full name of the setting the rule set is applied to.</param>
        /// <param name="ruleHitPolicy">The evaluation policy.</param>
        /// <param name="notes">Remarks.</param>
        /// <param name="fileManager">The reference to the setting file manager.</param>
        public SettingRuleSet(IItemId id, Setting setting, string fullName, RuleHitPolicy ruleHitPolicy, string notes, ISettingFileManager fileManager)
        {
            this.Id = id;
            this.Setting = setting;
            this.FullName = fullName;
            this.RuleHitPolicy = ruleHitPolicy;
            this.RuleSubsets = new List<SettingRuleSubset>();
            // A null note is stored as an empty string.
            this.Notes = !string.IsNullOrEmpty(notes) ? notes : string.Empty;
            this.FileManager = fileManager;
            this.Status = SettingRuleSetStatus.OK;
        }

        /// <summary>
        /// Validates this instance.
        /// </summary>
        /// <returns>The validation errors.</returns>
        public IErrorCollection Validate()
        {
            var ret = new ErrorCollection();

            if (RuleSubsets.Count == 0)
            {
                ret.AddWarning(Resources.RuleSetErrorNoRuleSubsets);
            }

            // Subset numbers in messages are one-based, so the first subset is reported as 1.
            for (int i = 0; i < RuleSubsets.Count; i++)
            {
                foreach (var err in RuleSubsets[i].Validate().Errors)
                {
                    string m = string.Format(Globals.ErrorMessageFormatProvider,
                         Resources.RuleSubsetError, i + 1, err.Message);

                    ret.Add(err.Level, m);
                }
            }

            return ret;
        }

        /// <summary>
        /// Resets this instance and all its rule subsets.
        /// </summary>
        public void Reset()
        {
            // Only this instance's own errors are cleared here. Each subset clears its own through
            // Reset.
            ClearErrors();

            foreach (var s in this.RuleSubsets)
            {
                s.Reset();
            }
        }

        /// <summary>
        /// Evaluates this instance.
        /// </summary>
        public void Evaluate()
        {
            // A rule set that has been marked as not found stays skipped on every later call until
            // Status is set back to OK.
            if (this.Status != SettingRuleSetStatus.OK)
            {
                return;
            }

            var operand = FileManager.GetSettingOperand(this.Id);

            if (operand != null)
            {
                // The stored full name is replaced by the setting's display name. From then on the
                // name given to the constructor no longer appears in output.
                this.FullName = Setting.FullDisplayName;

                bool ruleEval = true;

                // Evaluate all rules.
                foreach (var r in GetRules())
                {
                    r.FullName = this.Setting.GetFullDisplayName(r.ValueIndex);
                    r.Evaluate(operand, ruleEval);

                    // Only these three outcomes are copied into the rule set's errors here. Value
                    // failures are added further down, where they arise.
                    switch (r.Status)
                    {
                        case SettingRuleStatus.ConditionFailed:
                        case SettingRuleStatus.ValueItemNotFoundOrHidden:
                        case SettingRuleStatus.SettingNotFound:
                            AddErrors(r);
                            break;
                        default:
                            break;
                    }

                    // Set the setting values.
                    if (Id.ItemSource == SettingFileType.Output || Id.ItemSource == SettingFileType.Variable)
                    {
                        if (r.Status == SettingRuleStatus.Succeeded)
                        {
                            // The && binds tighter than ||, so a Strict rule is written even when
                            // its value is null. A Recommended rule is written only when it has a
                            // non-null value.
                            if (r.Type == RuleType.Strict || r.Type == RuleType.Recommended && !(r.Value is null))
                            {
                                string v = r.GetFormattedValue(this.Setting.Unit, this.Setting.NumericFormat);

                                // The formatted value goes in by ref, so the setting may change it
                                // before it is written. Whatever comes back from Validate is what
                                // the operand receives.
                                var err = this.Setting.Validate(this.Id, r.ValueIndex, ref v);

                                if (err.Errors.Count == 0)
                                {
                                    switch (operand.ResultType)
                                    {
                                        case OperandResultType.Scalar:
                                            if (operand is IScalarOperand so && !so.SetValue(v))
                                            {
                                                AddError(string.Format(Globals.ErrorMessageFormatProvider,
                                                         Resources.SettingErrorCannotSetValue,
                                                         operand.ToFormattedString(OperandFormat.Generic),
                                                         v));
                                            }
                                            break;
                                        case OperandResultType.Vector:
                                            if (operand is IVectorOperand vo && !vo.SetValue(r.ValueIndex, v))
                                            {
                                                AddError(string.Format(Globals.ErrorMessageFormatProvider,
                                                         Resources.SettingErrorCannotSetValueAtIndex,
                                                         operand.ToFormattedString(OperandFormat.Generic),
                                                         v, r.ValueIndex));
                                            }
                                            break;
                                        default:
                                            break;
                                    }

                                    // Dependency rules run only after a value passed validation.
                                    // They run even when the operand refused the value, since that
                                    // case only adds an error.
                                    this.Setting.ApplyDependencyRules(r.ValueIndex);
                                }
                                else
                                {
                                    // A value rejected by the setting turns a succeeded rule into
                                    // ValueFailed. Its errors are recorded on both the rule and
                                    // the rule set, and the failure stops evaluation of the rules
                                    // that follow.
                                    r.Status = SettingRuleStatus.ValueFailed;
                                    r.AddErrors(err);
                                    this.AddErrors(err);
                                }
                            }
                        }
                    }

                    // Evaluation of later rules is switched off once a rule fails its condition or
                    // its value, and under the First hit policy also once a rule succeeds. The
                    // flag never turns back on, so every later rule is passed false.
                    ruleEval = ruleEval && r.Status != SettingRuleStatus.ConditionFailed
                                        && r.Status != SettingRuleStatus.ValueFailed
                                        && (r.Status != SettingRuleStatus.Succeeded || this.RuleHitPolicy != RuleHitPolicy.Single);
                }
            }
            else
            {
                // With no operand for the id, no rule is evaluated. The status change makes every
                // later Evaluate return at once.
                this.Status = SettingRuleSetStatus.SettingNotFoundOrHidden;
                Loggers.Warn(Resources.SettingErrorSettingWithIdNotFound, this.Id);
            }
        }

        /// <summary>
        /// Gets the rules.
        /// </summary>
        /// <returns>The rules of all rule subsets.</returns>
        public IEnumerable<SettingRule> GetRules()
        {
            // Rules are returned subset by subset in list order. This order decides which rule
            // counts as the first hit.
            return this.RuleSubsets.SelectMany(x => x.Rules);
        }
    }
}
