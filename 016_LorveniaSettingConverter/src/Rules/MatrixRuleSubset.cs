using System;
using System.Collections.Generic;

using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules
{
  /// <summary>
  /// Models a matrix rule subset.
  /// </summary>
  public class MatrixRuleSubset : IValidator
  {
    #region Properties.
    /// <summary>
    /// Gets or sets the (optional) description of this rule subset (as a comment in the XML).
    /// </summary>
    public string Description
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the type of the subset.
    /// </summary>
    public RuleSubsetType Type
    {
      get;
      protected set;
    }

    /// <summary>
    /// Gets or sets the list of variable IDs that are used in this subset (<c>null</c> if not used).
    /// </summary>
    public List<string> VariableIds
    {
      get;
      protected set;
    }

    /// <summary>
    /// Gets or sets the list of matrix rules of this subset.
    /// </summary>
    public List<MatrixRule> Rules
    {
      get;
      protected set;
    }
    #endregion

    #region Construction and initialization.
    /// <summary>
    /// Creates an instance of RuleSubset.
    /// </summary>
    /// <param name="type">the type of the subset</param>
    public MatrixRuleSubset(RuleSubsetType type)
    {
      Description = string.Empty;
      Type = type;
      VariableIds = new List<string>();
      Rules = new List<MatrixRule>();
    }
    #endregion

    #region Validation and reset.
    /// <summary>
    /// Validates the rule subset.
    /// </summary>
    /// <returns>a collection of errors (which may contain warnings for example, but also fatal errors)</returns>
    public IErrorCollection Validate()
    {
      // The errors of each rule are copied in, with the rule's 1-based position added to the
      // message and the original severity kept.
      ErrorCollection errors = new ErrorCollection();
      // A missing description is fatal, while an empty rule list is only a warning.
      if (string.IsNullOrEmpty(Description))
        errors.AddFatal(Resources.RuleSubsetErrorDescriptionIsUndefined);
      if (Rules.Count == 0)
        errors.AddWarning(Resources.RuleSubsetErrorNoRules);
      for (int i = 0; i < Rules.Count; i++)
      {
        var error = Rules[i].Validate();
        foreach (var internalError in error.Errors)
        {
          // The i + 1 gives users a 1-based rule number, so the first rule shows as rule 1.
          var formattedMessage = string.Format(Globals.ErrorMessageFormatProvider, Resources.RuleError, i + 1, internalError.Message);
          errors.Add(internalError.Level, formattedMessage);
        }
      }
      return errors;
    }

    /// <summary>
    /// Resets this rule subset.
    /// </summary>
    public void Reset()
    {
      // Reset only clears the per-rule evaluation state; Description, VariableIds and the rule
      // list stay as they are.
      foreach (var rule in Rules)
      {
        rule.Reset();
      }
    }
    #endregion
  }
}
