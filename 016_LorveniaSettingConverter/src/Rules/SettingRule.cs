using System;

using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Operations;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules
{
  /// <summary>
  /// Models a setting rule.
  /// </summary>
  public class SettingRule : ErrorCollection, IValidator
  {
    #region Properties.
    /// <summary>
    /// Gets or sets the full name of the setting.
    /// </summary>
    public string FullName
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the type of the rule.
    /// </summary>
    public RuleType Type
    {
      get;
      set;
    }

    /// <summary>
    /// Gets the reported type of the rule.
    /// </summary>
    public RuleType ReportedType
    {
      get
      {
        // A Recommended rule that produced no value (condition false, failure, or not yet
        // evaluated) is reported as Manual; every other type is reported unchanged.
        return (Type != RuleType.Recommended) || (Value != null) ? Type : RuleType.Manual;
      }
    }

    /// <summary>
    /// Gets or sets the condition expression of the rule.
    /// </summary>
    public IBoolScalarOperand ConditionExpression
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the result expression of the rule.
    /// </summary>
    public IScalarOperand ResultExpression
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the index of the value of the setting that is the result of the rule.
    /// </summary>
    public int ValueIndex
    {
      get;
      set;
    }

    /// <summary>
    /// Gets the value of the setting that is the result of the rule.
    /// </summary>
    public string Value
    {
      get;
      private set;
    }

    /// <summary>
    /// Gets the unit of the value of the setting that is the result of the rule.
    /// </summary>
    public IUnit Unit
    {
      get;
      private set;
    }

    /// <summary>
    /// Gets or sets the (optional) comment of the rule. In XML, this is the comment just before the rule element.
    /// </summary>
    public string Comment
    {
      get;
      set;
    }

    /// <summary>
    /// Gets the (optional) content of the "notes" element of the rule. In XML, this is the text of the "notes" element that comes after the "result" element.
    /// </summary>
    public string Notes
    {
      get;
    }

    /// <summary>
    /// Gets or sets the status of the evaluation of this rule.
    /// </summary>
    public SettingRuleStatus Status
    {
      get;
      set;
    }
    #endregion

    #region Fields.
    private string conditionRepresentationWithFullNames = string.Empty;    // The representation of the condition with full names of settings used to have this setting selected.
    private string conditionRepresentationWithIdentifiers = string.Empty;    // The representation of the condition with identifiers of settings used to have this setting selected.
    private bool conditionValue;    // The value of the first argument of the condition operand used to have this setting selected.
    private string resultRepresentationWithFullNames = string.Empty;    // The representation of the result with full names of settings used to have this setting selected.
    private string resultRepresentationWithIdentifiers = string.Empty;    // The representation of the result with identifiers of settings used to have this setting selected.
    #endregion

    #region Construction and initialization.
    /// <summary>
    /// Creates an instance of SettingRule.
    /// </summary>
    /// <param name="type">type of the rule</param>
    /// <param name="conditionExpression">condition of the rule</param>
    /// <param name="resultExpression">result of the rule</param>
    /// <param name="valueIndex">index of the value of the setting set by this rule</param>
    /// <param name="comment">comment of the rule</param>
    /// <param name="notes">notes related to the rule</param>
    public SettingRule(RuleType type, IBoolScalarOperand conditionExpression, IScalarOperand resultExpression, int valueIndex, string comment, string notes)
    {
      Type = type;
      ConditionExpression = conditionExpression;
      ResultExpression = resultExpression;
      ValueIndex = valueIndex;
      // Null and empty comments are both stored as empty, so readers never see null here.
      Comment = !string.IsNullOrEmpty(comment) ? comment : string.Empty;
      Notes = !string.IsNullOrEmpty(notes) ? notes : string.Empty;
      // A new rule starts unevaluated; Evaluate and Reset return it to this state before doing
      // anything else.
      Status = SettingRuleStatus.NotEvaluated;
    }
    #endregion

    #region Validation and reset.
    /// <summary>
    /// Validates the setting rule.
    /// </summary>
    /// <returns>a collection of errors (which may contain warnings for example, but also fatal errors)</returns>
    public IErrorCollection Validate()
    {
      ErrorCollection errors = new ErrorCollection();
      // 1. Validate the type of the rule.
      if (Type == RuleType.Unknown)
        errors.AddFatal(Resources.RuleErrorTypeIsUndefined);
      // 2. Validate the condition expression of the rule. The condition expression can be empty (i.e., always true), but if it string parsed, then it has to be an operand.
      var errors1 = ExpressionFactory.ValidateCondition(ConditionExpression);
      // Condition errors keep their own severity level when merged into this rule's collection.
      foreach (var error in errors1.Errors)
        errors.Add(error.Level, error.Message);
      // 3. Validate the result expression of the rule. The result expression cannot be empty for obvious reasons.
      if (ResultExpression == null)
        errors.AddFatal(Resources.RuleErrorResultExpressionIsUndefined);
      else if (ResultExpression.ResultType != OperandResultType.Scalar)
      {
        errors.AddFatal(Resources.RuleErrorResultExpressionIsInvalid);
      }
      else if (Type == RuleType.Strict)
      {
        // Only Strict rules get this extra check, and only when the result is an operation whose
        // first operand is a string with no value.
        var resultExpressionAsOperation = ResultExpression as IOperation;
        if (resultExpressionAsOperation != null)
        {
          var firstOperand = resultExpressionAsOperation.GetOperand(0) as IScalarOperand;
          if ((firstOperand != null) && (firstOperand.Type == OperandType.Value) && (firstOperand.GetValue() == null))
            errors.AddError(Resources.RuleErrorResultExpressionIsEmpty);
        }
      }
      // The returned collection is separate from the errors this rule collects during evaluation.
      return errors;
    }

    /// <summary>
    /// Resets this setting rule.
    /// </summary>
    public void Reset()
    {
      // Every result field is cleared so a rule evaluated twice never keeps a value, unit or
      // message from the earlier run.
      ClearErrors();
      Value = null;
      Unit = null;
      Status = SettingRuleStatus.NotEvaluated;
      conditionValue = false;
      conditionRepresentationWithFullNames = string.Empty;
      conditionRepresentationWithIdentifiers = string.Empty;
      resultRepresentationWithFullNames = string.Empty;
      resultRepresentationWithIdentifiers = string.Empty;
    }
    #endregion

    #region Evaluation.
    /// <summary>
    /// Evaluates the setting rule.
    /// </summary>
    /// <param name="item">the setting targeted by the recommendation; its value will be set after evaluation succeeds</param>
    /// <param name="evaluate">specifies whether the value of the setting must be calculated (a validation rule may not require evaluation)</param>
    public void Evaluate(IOperand item, bool evaluate)
    {
      // The reset comes first, so a failing or skipped evaluation leaves Value null and
      // ReportedType falls back to Manual for Recommended rules.
      Reset();
      // The text forms are filled even when evaluate is false, so reports can show the expressions
      // of rules that are not calculated.
      conditionRepresentationWithFullNames = ConditionExpression.ToFormattedString(OperandFormat.ReportFullNames);
      conditionRepresentationWithIdentifiers = ConditionExpression.ToFormattedString(OperandFormat.ReportIdentifiers);
      resultRepresentationWithFullNames = ResultExpression.ToFormattedString(OperandFormat.ReportFullNames);
      resultRepresentationWithIdentifiers = ResultExpression.ToFormattedString(OperandFormat.ReportIdentifiers);
      // When evaluate is false, Status stays NotEvaluated and Value stays null.
      if (evaluate)
      {
        var conditionAccessibilityErrors = ExpressionFactory.ValidateAccessibility(ConditionExpression);
        // The condition is only computed when every setting it refers to is accessible; otherwise
        // its accessibility errors become this rule's errors.
        if (conditionAccessibilityErrors.Errors.Count == 0)
        {
          try
          {
            conditionValue = ConditionExpression.GetBoolValue();
            // The result is evaluated only when the condition holds, so a false condition never
            // touches the result settings.
            if (conditionValue)
            {
              var resultAccessibilityErrors = ExpressionFactory.ValidateAccessibility(ResultExpression);
              if (resultAccessibilityErrors.Errors.Count == 0)
              {
                try
                {
                  // Value and Unit are set before the unit warnings, so an exception thrown while
                  // collecting warnings still leaves Value set while the status becomes
                  // ValueFailed.
                  Value = ResultExpression.GetValue();
                  Unit = ResultExpression.Unit;
                  // Unrecognised unit symbols only produce warnings; the rule still succeeds.
                  foreach (var unrecognizedUnitSymbol in ExpressionFactory.GetUnrecognizedUnitSymbols(ConditionExpression))
                  {
                    var warning = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingWarningRuleConditionExpressionContainsAnUnrecognizedUnitSymbol, item.ToFormattedString(OperandFormat.ReportIdentifiers), GetConditionExpressionWithFullNames(), unrecognizedUnitSymbol);
                    AddWarning(warning);
                  }
                  foreach (var unrecognizedUnitSymbol in ExpressionFactory.GetUnrecognizedUnitSymbols(ResultExpression))
                  {
                    var warning = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingWarningRuleResultExpressionContainsAnUnrecognizedUnitSymbol, item.ToFormattedString(OperandFormat.ReportIdentifiers), GetResultExpressionWithFullNames(), unrecognizedUnitSymbol);
                    AddWarning(warning);
                  }
                  Status = SettingRuleStatus.Succeeded;
                }
                catch (Exception ex)
                {
                  var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorRuleResultExpressionFailed, item.ToFormattedString(OperandFormat.ReportIdentifiers), ResultExpression, ex.Message);
                  AddError(error);
                  Status = SettingRuleStatus.ValueFailed;
                }
              }
              else
              {
                AddErrors(resultAccessibilityErrors);
                Status = SettingRuleStatus.ValueItemNotFoundOrHidden;
              }
            }
            else
              Status = SettingRuleStatus.ConditionNotSatisfied;
          }
          catch (Exception ex)
          {
            var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorRuleConditionExpressionFailed, item.ToFormattedString(OperandFormat.ReportIdentifiers), ConditionExpression, ex.Message);
            AddError(error);
            Status = SettingRuleStatus.ConditionFailed;
          }
        }
        else
        {
          AddErrors(conditionAccessibilityErrors);
          Status = SettingRuleStatus.ConditionItemNotFoundOrHidden;
        }
      }
    }
    #endregion
     
    #region Helper methods.
    /// <summary>
    /// Gets the value of the setting that is the result of this rule, formatted for display.
    /// </summary>
    /// <param name="unit">unit of the returned value</param>
    /// <param name="numericFormat">the format of the value if it is numeric (as a double)</param>
    /// <returns>The formatted value.</returns>
    public string GetFormattedValue(IUnit unit, string numericFormat)
    {
      // A value that does not parse as a double is returned unchanged, with no unit conversion or
      // numeric format applied.
      var formattedValue = Value;
      // Let's format the value as a number using the specified format.
      if (ExpressionFactory.IsDouble(formattedValue))
      {
        // Unit is the unit captured from the result expression, so it must be set; a numeric Value
        // with a null Unit throws here.
        var multiplier = Unit.GetMultiplier(unit);
        var newValue = ExpressionFactory.ConvertToDouble(formattedValue);
        // For example, a stored 1500 with a multiplier of 0.001 to the requested unit gives 1.5
        // before formatting.
        newValue *= multiplier;
        // The internal format provider keeps the decimal separator independent of the user's
        // culture.
        formattedValue = newValue.ToString(numericFormat, Globals.InternalFormatProvider);
      }
      return formattedValue;
    }
    #endregion

    #region Getters.
    /// <summary>
    /// Gets the representation the condition expression of this rule with either full names or identifiers of settings.
    /// </summary>
    /// <returns>The representation of the condition, empty if rule not evaluated.</returns>
    public string GetConditionExpressionWithFullNames()
    {
      return conditionRepresentationWithFullNames;
    }

    /// <summary>
    /// Gets the representation the condition expression of this rule with either full names or identifiers of settings.
    /// </summary>
    /// <returns>The representation of the condition, empty if rule not evaluated.</returns>
    public string GetConditionExpressionWithIdentifiers()
    {
      return conditionRepresentationWithIdentifiers;
    }

    /// <summary>
    /// Gets the value of the condition expression. Applies only after the rule was evaluated.
    /// </summary>
    /// <returns>The value of the condition.</returns>
    public string GetConditionExpressionValue()
    {
      // conditionValue defaults to false, so the value is hidden when the condition was never
      // computed or threw, to avoid reporting a false that never came from evaluation.
      return (Status == SettingRuleStatus.NotEvaluated) || (Status == SettingRuleStatus.ConditionFailed) ? string.Empty : conditionValue.ToString();
    }

    /// <summary>
    /// Gets the representation the result expression of this rule with either full names or identifiers of settings.
    /// </summary>
    /// <returns>The representation of the result, empty if rule not evaluated.</returns>
    public string GetResultExpressionWithFullNames()
    {
      return resultRepresentationWithFullNames;
    }

    /// <summary>
    /// Gets the representation the result expression of this rule with either full names or identifiers of settings.
    /// </summary>
    /// <returns>The representation of the result, empty if rule not evaluated.</returns>
    public string GetResultExpressionWithIdentifiers()
    {
      return resultRepresentationWithIdentifiers;
    }

    /// <summary>
    /// Gets the value of the result expression. Applies only after the rule was evaluated.
    /// </summary>
    /// <param name="unit">unit of the returned value</param>
    /// <param name="numericFormat">the format of the value if it is numeric (as a double)</param>
    /// <returns>The value of the result.</returns>
    public string GetResultExpressionValue(IUnit unit, string numericFormat)
    {
      return GetFormattedValue(unit, numericFormat);
    }
    #endregion
  }
}
