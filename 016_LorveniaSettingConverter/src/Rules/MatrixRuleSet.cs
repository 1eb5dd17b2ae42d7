/*
 * Runs an ordered list of rule subsets against one matrix, looked up by item id. Validate prefixes
 * each subset's errors with its position. Evaluate fetches the matrix from the file manager,
 * evaluates every rule in subset order and merges their errors. For output-side ids it also writes
 * each applicable successful rule's connection into a VampsetMatrix. A flag carried from rule to
 * rule stops later conditions from being computed after a failure or, under the Single hit policy,
 * after the first success.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NLog;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using Lorvenia.SettingConverter.Tools;
using IItemId = Lorvenia.SettingConverter.Interface.SettingFiles.IItemId;
using SettingFileType = Lorvenia.SettingConverter.Interface.SettingFiles.SettingFileType;

namespace Lorvenia.SettingConverter.Rules
{
    public class MatrixRuleSet : ErrorCollection, IValidator
    {
        public IItemId Id { get; }

        public Matrix Matrix { get; }

        public string FullName { get; private set; }

        public string Notes { get; set; }

        public ISettingFileManager FileManager { get; }

        public RuleHitPolicy RuleHitPolicy { get; set; }

        public List<MatrixRuleSubset> RuleSubsets { get; set; }

        public MatrixRuleSetStatus Status { get; set; }

        public MatrixRuleSet(IItemId id, Matrix matrix, string fullName, RuleHitPolicy ruleHitPolicy, string notes, ISettingFileManager fileManager)
        {
            Id = id;
            Matrix = matrix;
            FullName = fullName;
            RuleHitPolicy = ruleHitPolicy;
            RuleSubsets = new List<MatrixRuleSubset>();
            Notes = !string.IsNullOrEmpty(notes) ? notes : string.Empty;
            FileManager = fileManager;
            // Status begins as OK; once it becomes anything else, Evaluate returns at once.
            Status = MatrixRuleSetStatus.OK;
        }

        public IErrorCollection Validate()
        {
            var retVal = new ErrorCollection();

            if (RuleSubsets.Count == 0)
            {
                retVal.AddWarning(Resources.RuleSetErrorNoRuleSubsets);
            }

            for (int index = 0; index < RuleSubsets.Count; index++)
            {
                foreach (IError error in RuleSubsets[index].Validate().Errors)
                {
                    // Subsets are numbered from 1 in messages, so the first subset's errors read
                    // as subset 1.
                    string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.RuleSubsetError, index + 1, error.Message);
                    retVal.Add(error.Level, message);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Status is left as it is, so a set already marked MatrixNotFound is still skipped after
        /// Reset.
        /// </summary>
        public void Reset()
        {
            ClearErrors();
            foreach (MatrixRuleSubset matrixRuleSubset in RuleSubsets)
            {
                matrixRuleSubset.Reset();
            }
        }

        public void Evaluate()
        {
            if (Status != MatrixRuleSetStatus.OK)
            {
                return;
            }

            // The matrix is fetched anew by Id on each call; the Matrix property given at
            // construction is used only for the display name below.
            Matrix matrix = FileManager.GetMatrix(Id);
            if (matrix != null)
            {
                FullName = Matrix.FullDisplayName;
                bool evaluate = true;               
                // Rules come subset by subset, and in list order within each subset, so the order
                // of RuleSubsets decides which rule hits first.
                foreach (var rule in GetRules())
                {
                    rule.Evaluate(matrix, evaluate);
                    // Only the listed statuses pass the rule's errors up; a rule that is
                    // NotEvaluated, ConditionNotSatisfied or ConditionItemNotFoundOrHidden keeps
                    // its errors to itself.
                    switch (rule.Status)
                    {
                        case MatrixRuleStatus.ConditionFailed:
                        case MatrixRuleStatus.InputFailed:
                        case MatrixRuleStatus.OutputFailed:
                        case MatrixRuleStatus.UnsupportedConnectionType:
                        case MatrixRuleStatus.Succeeded:
                        {
                            AddErrors(rule);
                            break;
                        }
                    }
                    // Strict rules are applied whenever they succeed, Recommended ones only with a
                    // known connection type, and other types never; a matrix that is not a
                    // VampsetMatrix is skipped without any message.
                    if (Id.ItemSource == SettingFileType.Output && rule.Status == MatrixRuleStatus.Succeeded)
                    {
                        if (rule.Type == RuleType.Strict || (rule.Type == RuleType.Recommended && rule.Connection.Type != MatrixConnectionType.Unknown))
                        {
                            if (matrix is VampsetMatrix vampsetMatrix)
                            {
                                IErrorCollection errors = vampsetMatrix.AddConnection(rule.Connection.Input, rule.Connection.Output, rule.Connection.Type);
                                if (errors.Errors.Count != 0)
                                {
                                    // A failed write turns the rule's Succeeded into
                                    // ConnectionFailed and records the errors on both the rule and
                                    // the set.
                                    rule.Status = MatrixRuleStatus.ConnectionFailed;
                                    rule.AddErrors(errors);
                                    AddErrors(errors);
                                }
                            }
                        }
                    }
                    // Once false, the flag stays false, and later rules get only their connections
                    // evaluated. Example: under Single, rule 1 is ConditionNotSatisfied and rule 2
                    // Succeeded, so conditions from rule 3 on are skipped. A rule changed to
                    // ConnectionFailed above no longer counts as Succeeded and does not stop them.
                    evaluate = evaluate && rule.Status != MatrixRuleStatus.ConditionFailed
                                        && rule.Status != MatrixRuleStatus.InputFailed
                                        && rule.Status != MatrixRuleStatus.OutputFailed
                                        && rule.Status != MatrixRuleStatus.ConditionFailed
                                        && rule.Status != MatrixRuleStatus.UnsupportedConnectionType
                                        && !(rule.Status == MatrixRuleStatus.Succeeded && RuleHitPolicy == RuleHitPolicy.Single);
                }
            }
            else
            {
                // Marking the set stops every later Evaluate call, because of the OK check at the
                // top.
                Status = MatrixRuleSetStatus.MatrixNotFound;
                Loggers.Warn(Resources.MatrixErrorMatrixWithIdNotFound, Id);
            }
        }

        public IEnumerable<MatrixRule> GetRules()
        {
            // Flattened lazily, so enumerating reflects the subsets and rules present at that
            // moment.
            return RuleSubsets.SelectMany(x => x.Rules);
        }
    }
}
