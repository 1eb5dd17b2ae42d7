/*
 * Pairs a boolean condition with a matrix connection and tracks the outcome of checking them
 * against a matrix. Validate inspects the rule's structure and returns a new error collection
 * without touching the rule's own errors. Evaluate first calls Reset, then caches two text forms
 * of the condition, computes the condition and evaluates the connection, recording errors on the
 * rule itself, since it derives from ErrorCollection. The Get accessors read the cached strings
 * and the condition value, gated by Status, so they give meaningful text only after Evaluate.
 */
using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter.Rules
{
    public class MatrixRule : ErrorCollection, IValidator
    {
        private string conditionRepresentationWithFullNames = string.Empty;
        private string conditionRepresentationWithIdentifiers = string.Empty;
        private bool conditionValue;

        public RuleType Type { get; set; }

        /// <summary>
        /// A Recommended rule whose connection type is still Unknown is reported as Manual; every
        /// other type passes through unchanged. Connection is read only when Type is Recommended.
        /// </summary>
        public RuleType ReportedType => Type == RuleType.Recommended && Connection.Type == MatrixConnectionType.Unknown ? RuleType.Manual : Type;

        public IBoolScalarOperand ConditionExpression { get; set; }

        public MatrixConnection Connection { get; set; }

        public string Comment { get; set; }

        public string Notes { get; set; }

        public MatrixRuleStatus Status { get; set; }

        public MatrixRule(RuleType type, IBoolScalarOperand conditionExpression, MatrixConnection connection, string comment, string notes)
        {
            Type = type;
            ConditionExpression = conditionExpression;
            Connection = connection;
            // Null and empty comments are both stored as an empty string, so readers never see
            // null here.
            Comment = !string.IsNullOrEmpty(comment) ? comment : string.Empty;
            Notes = !string.IsNullOrEmpty(notes) ? notes : string.Empty;
            Status = MatrixRuleStatus.NotEvaluated;
        }

        /// <summary>
        /// Checks do not stop at the first failure, so one call can return several messages. A null
        /// Connection yields one fatal and skips the later connection checks, because each of them
        /// tests Connection != null first.
        /// </summary>
        public IErrorCollection Validate()
        {
            var retVal = new ErrorCollection();

            if (Type == RuleType.Unknown)
            {
                retVal.AddFatal(Resources.RuleErrorTypeIsUndefined);
            }

            foreach (IError error in ExpressionFactory.ValidateCondition(ConditionExpression).Errors)
            {
                retVal.Add(error.Level, error.Message);
            }

            if (Connection == null)
            {
                retVal.AddFatal(Resources.RuleErrorConnectionIsUndefined);
            }

            if (Connection != null && Connection.Type == MatrixConnectionType.Unknown)
            {
                retVal.AddFatal(Resources.RuleErrorConnectionTypeIsUndefined);
            }

            if (Connection != null && Connection.InputExpression == null)
            {
                retVal.AddFatal(Resources.RuleErrorConnectionInputIsUndefined);
            }

            // A missing input expression is fatal, but an expression that exists and yields an
            // empty value is reported only at Error level.
            if (Connection != null && Connection.InputExpression != null && string.IsNullOrEmpty(Connection.InputExpression.GetValue()))
            {
                retVal.AddError(Resources.RuleErrorConnectionInputIsUndefined);
            }

            if (Connection != null && Connection.OutputExpression == null)
            {
                retVal.AddFatal(Resources.RuleErrorConnectionOutputIsUndefined);
            }

            if (Connection != null && Connection.OutputExpression != null && string.IsNullOrEmpty(Connection.OutputExpression.GetValue()))
            {
                retVal.AddError(Resources.RuleErrorConnectionOutputIsUndefined);
            }

            return retVal;
        }

        /// <summary>
        /// Also resets the connection, so Connection must be non-null here and in Evaluate, which
        /// calls Reset first.
        /// </summary>
        public void Reset()
        {
            ClearErrors();

            Status = MatrixRuleStatus.NotEvaluated;
            conditionRepresentationWithFullNames = string.Empty;
            conditionRepresentationWithIdentifiers = string.Empty;
            conditionValue = false;
            Connection.Reset();
        }

        public void Evaluate(Matrix matrix, bool evaluate)
        {
            Reset();
            // Both text forms are built even when evaluate is false, so the getters have text for
            // skipped rules too.
            conditionRepresentationWithFullNames = ConditionExpression.ToFormattedString(OperandFormat.ReportFullNames);
            conditionRepresentationWithIdentifiers = ConditionExpression.ToFormattedString(OperandFormat.ReportIdentifiers);
            // With evaluate false, the condition is not computed and Status stays NotEvaluated,
            // but the connection below is still evaluated.
            if (evaluate)
            {
                // Any accessibility error skips computing the value and sets
                // ConditionItemNotFoundOrHidden; conditionValue then stays false from Reset.
                IErrorCollection validation = ExpressionFactory.ValidateAccessibility(ConditionExpression);
                if (validation.Errors.Count == 0)
                {
                    try
                    {
                        conditionValue = ConditionExpression.GetBoolValue();
                        if (conditionValue)
                        {
                            // Unit-symbol warnings are added only when the condition is true, one
                            // per symbol returned.
                            foreach (string symbol in ExpressionFactory.GetUnrecognizedUnitSymbols(ConditionExpression))
                            {
                                string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixWarningRuleConditionExpressionContainsAnUnrecognizedUnitSymbol, matrix.ToFormattedString(OperandFormat.Preview), GetConditionExpressionWithFullNames(), symbol);
                                AddWarning(message);
                            }
                            Status = MatrixRuleStatus.Succeeded;
                        }
                        else
                        {
                            Status = MatrixRuleStatus.ConditionNotSatisfied;
                        }
                    }
                    catch (Exception exception)
                    {
                        // The exception is turned into an error on the rule rather than rethrown,
                        // so the caller can go on to later rules.
                        string error = string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixErrorRuleConditionExpressionFailed, matrix.ToFormattedString(OperandFormat.Preview), ConditionExpression, exception.Message);
                        AddError(error);
                        Status = MatrixRuleStatus.ConditionFailed;
                    }
                }
                else
                {
                    Status = MatrixRuleStatus.ConditionItemNotFoundOrHidden;
                    AddErrors(validation);
                }
            }

            // The connection is evaluated whatever the condition result was, and its errors are
            // copied whenever it does not succeed.
            MatrixRuleStatus connectionStatus = Connection.Evaluate(matrix);
            if (connectionStatus != MatrixRuleStatus.Succeeded)
            {
                AddErrors(Connection);
                // Only a successful condition is overwritten by the connection's status; for
                // example, ConditionNotSatisfied or NotEvaluated stays as it is even if the
                // connection failed.
                if (Status == MatrixRuleStatus.Succeeded)
                {
                    Status = connectionStatus;
                }
            }
        }

        public string GetConditionExpressionWithFullNames()
        {
            return conditionRepresentationWithFullNames;
        }

        public string GetConditionExpressionWithIdentifiers()
        {
            return conditionRepresentationWithIdentifiers;
        }

        /// <summary>
        /// For ConditionItemNotFoundOrHidden this returns "False", because Reset cleared
        /// conditionValue and no value was computed.
        /// </summary>
        public string GetConditionExpressionValue()
        {
            if (Status == MatrixRuleStatus.NotEvaluated || Status == MatrixRuleStatus.ConditionFailed)
            {
                return string.Empty;
            }

            return conditionValue.ToString();
        }

        public string GetConnectionValue()
        {
            // The connection type is shown only when both condition and connection succeeded.
            if (Status != MatrixRuleStatus.Succeeded)
            {
                return string.Empty;
            }

            return Connection.Type.ToString();
        }
    }
}
