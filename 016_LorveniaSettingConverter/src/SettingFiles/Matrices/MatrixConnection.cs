using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Tools;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Consts;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    /// <summary>
    /// Connection in a modulation matrix.
    /// </summary>
    public class MatrixConnection : ErrorCollection
    {
        /// <summary>
        /// Expression for getting the name of the input.
        /// </summary>
        public IScalarOperand InputExpression { get; set; }

        /// <summary>
        /// Input item.
        /// </summary>
        public string Input { get; set; }

        /// <summary>
        /// The translated name of the input item.
        /// </summary>
        public string InputTranslatedName { get; set; }

        /// <summary>
        /// Expression for getting the name of the output.
        /// </summary>
        public IScalarOperand OutputExpression { get; set; }

        /// <summary>
        /// Output item.
        /// </summary>
        public string Output { get; set; }

        /// <summary>
        /// The translated name of the output item.
        /// </summary>
        public string OutputTranslatedName { get; set; }

        /// <summary>
        /// Output setting of the connection.
        /// </summary>
        public MatrixConnectionType Type { get; set; }

        /// <summary>
        /// The internal representation of the input expression with full names of the variables.
        /// </summary>
        private string inputRepresentationWithFullNames = string.Empty;

        /// <summary>
        /// The internal representation of the input expression with identifiers of the variables.
        /// </summary>
        private string inputRepresentationWithIdentifiers = string.Empty;

        /// <summary>
        /// The internal representation of the output expression with full names of the variables.
        /// </summary>
        private string outputRepresentationWithFullNames = string.Empty;

        /// <summary>
        /// The internal representation of the output expression with identifiers of the variables.
        /// </summary>
        private string outputRepresentationWithIdentifiers = string.Empty;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="inputExpression">Expression for getting the name of the input.</param>
        /// <param name="outputExpression">Expression for getting the name of the output.</param>
        /// <param name="type">The output setting of the connection.</param>
        public MatrixConnection(IScalarOperand inputExpression, IScalarOperand outputExpression, MatrixConnectionType type)
        {
            // Input and Output are seeded from the expression so a connection has a usable name
            // before Evaluate runs; Evaluate overwrites them with the evaluated values.
            InputExpression = inputExpression;
            OutputExpression = outputExpression;
            Type = type;
            var sInput = inputExpression as ScalarValueOperand;
            // A literal value is used as is, a variable operand yields its Id text, and any other
            // operand kind leaves the name empty until evaluation.
            Input = (sInput != null) ? sInput.Value : ((inputExpression is IVariableOperand) ? ((IVariableOperand)inputExpression).Id.ToString() : string.Empty);
            // The translated name starts as the trimmed raw name; CheckInput replaces it with the
            // device description when the input is found.
            InputTranslatedName = (Input != null) ? Input.Trim() : string.Empty;
            var sOutput = outputExpression as ScalarValueOperand;
            Output = (sOutput != null) ? sOutput.Value : ((outputExpression is IVariableOperand) ? ((IVariableOperand)outputExpression).Id.ToString() : string.Empty);
            OutputTranslatedName = (Output != null) ? Output.Trim() : string.Empty;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="input">The name of the input.</param>
        /// <param name="output">The name of the output.</param>
        /// <param name="type">The output setting of the connection.</param>
        public MatrixConnection(string input, string output, MatrixConnectionType type)
        {
            // ExpressionFactory.CreateValue is cast with "as", so InputExpression is null if the
            // created operand is not scalar, and Evaluate would then throw before its try blocks.
            InputExpression = ExpressionFactory.CreateValue(input) as IScalarOperand;
            OutputExpression = ExpressionFactory.CreateValue(output) as IScalarOperand;
            Type = type;
            Input = input;
            InputTranslatedName = (Input != null) ? Input.Trim() : string.Empty;
            Output = output;
            OutputTranslatedName = (Output != null) ? Output.Trim() : string.Empty;
        }

        /// <summary>
        /// Resets the evaluation of this connection.
        /// </summary>
        public void Reset()
        {
            ClearErrors();
            inputRepresentationWithFullNames = string.Empty;
            inputRepresentationWithIdentifiers = string.Empty;
            outputRepresentationWithFullNames = string.Empty;
            outputRepresentationWithIdentifiers = string.Empty;
        }

        /// <summary>
        /// Evaluates the connection expression.
        /// </summary>
        /// <returns>Returns the status of the evaluation.</returns>
        public MatrixRuleStatus Evaluate(Matrix matrix)
        {
            // Clearing first keeps errors and representations from an earlier evaluation out of
            // this result.
            Reset();
            // The four representations are captured before evaluation so they are available for
            // reporting even when evaluating the input or output fails.
            inputRepresentationWithFullNames = InputExpression.ToFormattedString(OperandFormat.ReportFullNames);
            inputRepresentationWithIdentifiers = InputExpression.ToFormattedString(OperandFormat.ReportIdentifiers);
            outputRepresentationWithFullNames = OutputExpression.ToFormattedString(OperandFormat.ReportFullNames);
            outputRepresentationWithIdentifiers = OutputExpression.ToFormattedString(OperandFormat.ReportIdentifiers);
            // Status keeps the first failure from the input check, but an output failure below
            // always overwrites it.
            MatrixRuleStatus status = MatrixRuleStatus.Succeeded;

            try
            {
                IErrorCollection inputErrors = ExpressionFactory.ValidateAccessibility(InputExpression);
                // Accessibility is checked before GetValue so a missing or hidden item is reported
                // as such rather than through an exception.
                if (inputErrors.Errors.Count == 0)
                {
                    // Input is replaced by the evaluated value, which CheckInput matches against
                    // the device inputs.
                    Input = InputExpression.GetValue();
                    // The status guard keeps an earlier failure from being masked by a later "not
                    // found" result.
                    if (!matrix.CheckInput(this) && status == MatrixRuleStatus.Succeeded)
                    {
                        // not found
                        status = MatrixRuleStatus.InputNotFound;
                    }
                }
                else
                {
                    // Input not found or no accessible 
                    AddErrors(inputErrors);
                    status = MatrixRuleStatus.InputItemNotFoundOrHidden;
                }
            }
            catch (System.Exception ex)
            {
                // Any exception thrown while evaluating is turned into a collected error so the
                // output side is still checked.
                string msg = string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixErrorRuleConnectionInputExpressionFailed, matrix.ToFormattedString(OperandFormat.Preview), InputExpression, ex.Message);
                AddError(msg);
                status = MatrixRuleStatus.InputFailed;
            }

            // The output side is checked even when the input failed, so one evaluation reports
            // problems on both sides.
            try
            {
                IErrorCollection outputErrors = ExpressionFactory.ValidateAccessibility(OutputExpression);
                if (outputErrors.Errors.Count == 0)
                {
                    Output = OutputExpression.GetValue();
                    if (!matrix.CheckOutput(this) && status == MatrixRuleStatus.Succeeded)
                    {
                        // not found
                        status = MatrixRuleStatus.OutputNotFound;
                    }
                }
                else
                {
                    // Output not found or no accessible 
                    AddErrors(outputErrors);
                    // This overwrites any input status, so a caller sees the output failure when
                    // both sides fail.
                    status = MatrixRuleStatus.OutputItemNotFoundOrHidden;
                }
            }
            catch (System.Exception ex)
            {
                string msg = string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixErrorRuleConnectionOutputExpressionFailed, matrix.ToFormattedString(OperandFormat.Preview), OutputExpression, ex.Message);
                AddError(msg);
                status = MatrixRuleStatus.OutputFailed;
            }

            // The connection type is only checked when both ends resolved, to avoid reporting a
            // type error against unknown items.
            if (status == MatrixRuleStatus.Succeeded && !matrix.CheckConnectionType(this))
            {
                status = MatrixRuleStatus.UnsupportedConnectionType;
                string type = GetConnectionTypeText(Type);
                // unsupported connection
                AddError(string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixDoesNotSupportConnectionType, matrix.FullDisplayName, type));
            }

            return status;
        }

        /// <summary>
        /// Returns the expression for the input.
        /// </summary>
        /// <returns>Returns a string.</returns>
        public string GetInputExpressionWithFullNames()
        {
            return inputRepresentationWithFullNames;
        }

        /// <summary>
        /// Returns the expression for the input.
        /// </summary>
        /// <returns>Returns a string.</returns>
        public string GetInputExpressionWithIdentifiers()
        {
            return inputRepresentationWithIdentifiers;
        }

        /// <summary>
        /// Returns the input setting.
        /// </summary>
        /// <returns>Returns the value of the setting.</returns>
        public string GetInputExpressionValue()
        {
            // Null is mapped to an empty string so callers can format the value without a null
            // check.
            return Input ?? string.Empty;
        }

        /// <summary>
        /// Returns the expression for the output.
        /// </summary>
        /// <returns>Returns a string.</returns>
        public string GetOutputExpressionWithFullNames()
        {
            return outputRepresentationWithFullNames;
        }

        /// <summary>
        /// Returns the expression for the output.
        /// </summary>
        /// <returns>Returns a string.</returns>
        public string GetOutputExpressionWithIdentifiers()
        {
            return outputRepresentationWithIdentifiers;
        }

        /// <summary>
        /// Returns the output setting.
        /// </summary>
        /// <returns>Returns the value of the setting.</returns>
        public string GetOutputExpressionValue()
        {
            return Output ?? string.Empty;
        }

        /// <summary>
        /// Returns the text representing the matrix connection.
        /// </summary>
        /// <param name="type">The type of the connection.</param>
        /// <returns>Returns a string.</returns>
        public static string GetConnectionTypeText(MatrixConnectionType type)
        {
            switch (type)
            {
                case MatrixConnectionType.NotConnected:
                    return Resources.MatrixConnectionNotConnected;

                case MatrixConnectionType.Connected:
                    return Resources.MatrixConnectionConnected;

                case MatrixConnectionType.ConnectedAndLatched:
                    return Resources.MatrixConnectionConnectedAndLatched;

                case MatrixConnectionType.Unknown:
                // Unknown and any unlisted enum value share the same text, so new enum members
                // display as unknown until they are added here.
                default:
                    return Resources.MatrixConnectionUnknown;
            }
        }
    }
}
