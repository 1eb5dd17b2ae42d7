using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.SettingFiles;
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Rules.Parser
{
    /// <summary>
    /// A class providing methods to parse expression items and build operand trees.
    /// </summary>
    public class ExpressionParser
    {
        #region Private fields

        private readonly SettingFileManager fileManager;
        private readonly ExpressionParserRegex regex = new ExpressionParserRegex();

        /// <summary>
        /// A stack containing operands.
        /// </summary>
        /// <remarks>
        /// Operands are sorted as a Last In, First Out structure. The last elements added to the stack is one of the first processed.
        /// </remarks>
        private readonly Stack<ExpressionItemMatch> operands = new Stack<ExpressionItemMatch>();

        /// <summary>
        /// A stack containing operators.
        /// </summary>
        /// <remarks>
        /// Operators are sorted as a Last In, First Out structure. The last elements added to the stack is one of the first processed.
        /// </remarks>
        private readonly Stack<ExpressionItemMatch> operators = new Stack<ExpressionItemMatch>();

        /// <summary>
        /// A stack counting the number of items for each operator, for variable arity operators.
        /// </summary>
        private readonly Stack<int> operationArity = new Stack<int>();

        #endregion Private fields

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ExpressionParser"/> class.
        /// </summary>
        /// <param name="fileManager">The file manager used to identify settings in parsed expressions.</param>
        public ExpressionParser(SettingFileManager fileManager)
        {
            this.fileManager = fileManager;
        }

        #endregion Constructor

        #region Methods

        /// <summary>
        /// Parses the specified expression.
        /// Specific to expressions setting the value of a variable: expecting scalar value expression, like a constant or a function returning scalar value based on a setting.
        /// </summary>
        /// <param name="expression">The expression to parse.</param>
        /// <returns>An operand corresponding to the expression.</returns>
        /// <exception cref="ExpressionException">with parsing errors.</exception>
        public IOperand ParseVariableExpression(string expression)
        {
            IOperand result = ParseExpression(expression);

            if (result != null && !(result is ScalarValueOperand))
            {
                string message = string.Format(Globals.ErrorMessageFormatProvider, "{0} {1}", Resources.ExpressionIsInvalid, Resources.ExpectingAConstantValue);

                throw new ExpressionException(ExpressionExceptionType.InvalidExpression, message);
            }

            return result;
        }

        /// <summary>
        /// Parses the specified expression.
        /// Specific to expressions evaluating "if" conditions: expecting bool scalar value expression, like an operation with at least one scalar operand or a function returning bool scalar value based on settings.
        /// </summary>
        /// <param name="expression">The expression to parse.</param>
        /// <returns>An operand corresponding to the expression.</returns>
        /// <exception cref="ExpressionException">with parsing errors.</exception>
        public IOperand ParseConditionExpression(string expression)
        {
            IOperand result = ParseExpression(expression);

            if (result != null && !(result is IBoolScalarOperand))
            {
                string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.ExpressionHasInvalidReturnType, OperandResultType.BoolScalar.ToString().ToLowerInvariant(), result.ResultType.ToString().ToLowerInvariant());

                throw new ExpressionException(ExpressionExceptionType.InvalidExpressionReturnTypeException, message);
            }

            return result;
        }

        /// <summary>
        /// Parses the specified expression.
        /// Specific to expressions evaluating a result: expecting scalar value expression (see <see cref="ParseVariableExpression(string)"/>).
        /// </summary>
        /// <param name="expression">The expression to parse.</param>
        /// <returns>An operand corresponding to the expression.</returns>
        /// <exception cref="ExpressionException">with parsing errors.</exception>
        public IOperand ParseResultExpression(string expression)
        {
            IOperand result = ParseExpression(expression);

            if (result != null && !(result is IScalarOperand))
            {
                string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.ExpressionHasInvalidReturnType, OperandResultType.Scalar.ToString().ToLowerInvariant(), result.ResultType.ToString().ToLowerInvariant());

                throw new ExpressionException(ExpressionExceptionType.InvalidExpressionReturnTypeException, message);
            }

            return result;
        }

        /// <summary>
        /// Parses the specified expression.
        /// </summary>
        /// <param name="expression">The expression to parse.</param>
        /// <returns>An operand corresponding to the expression.</returns>
        /// <exception cref="ExpressionException">with parsing errors.</exception>
        private IOperand ParseExpression(string expression)
        {
            // The stacks are instance fields shared by every call, so they are reset before each
            // parse. One parser instance therefore must not parse two expressions at the same
            // time.
            operands.Clear();
            operators.Clear();
            operationArity.Clear();

            ExpressionItemType previousItemType = ExpressionItemType.None;
            int index = 0;

            do
            {
                // The matcher receives the type of the last meaningful item, so the same text can
                // be read differently depending on what came before it.
                ExpressionItemMatch currentItem = regex.Match(expression, index, previousItemType);
                ExpressionItemType type = currentItem.Type;

                switch (type)
                {
                    case ExpressionItemType.Unit:
                        {
                            // A unit always refers to the operand pushed just before it: it is set
                            // on a value operand, or it starts an implicit multiplication after a
                            // unit operand.
                            Unit unit = UnitParser.Parse(currentItem.Capture.Value);
                            ExpressionItemMatch previousItem = operands.Peek();

                            switch (previousItem?.Operand.Type)
                            {
                                case OperandType.Value: // Setting a unit to a value operand
                                    previousItem.Operand.SetUnit(unit);
                                    break;

                                case OperandType.Unit: // No value provided, unit operand becomes predecessor of the multiplication sign
                                    currentItem.Operand = ExpressionFactory.CreateUnit(unit);

                                    operands.Push(currentItem);

                                    // This multiplication is built here rather than read from the
                                    // text, so it has no captures. Its arity of 2 consumes the
                                    // previous unit operand and the one just pushed.
                                    ExpressionItemMatch previousOperator = new ExpressionItemMatch(new ExpressionItem(ExpressionItemType.Operation, ExpressionItemType.NumericValuePredecessors, ExpressionItemPrecedence.Operands, ExpressionItemAssociativity.Left, OperandType.Multiply, 2), null, null);

                                    operators.Push(previousOperator);
                                    break;

                                default:
                                    throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOrUnrecognizedExpressionItemFound, currentItem.FullCapture.Value, currentItem.FullCapture.Index + 1));
                            }
                        }
                        break;

                    case ExpressionItemType.NullValue:
                        currentItem.Operand = ExpressionFactory.CreateValue(null);

                        operands.Push(currentItem);
                        break;

                    case ExpressionItemType.BoolValue:
                        currentItem.Operand = ExpressionFactory.CreateBoolValue(currentItem.Capture.Value);

                        operands.Push(currentItem);
                        break;

                    case ExpressionItemType.NumericValue:
                        currentItem.Operand = ExpressionFactory.CreateValue(currentItem.Capture.Value);

                        operands.Push(currentItem);
                        break;

                    case ExpressionItemType.StringValue:
                        currentItem.Operand = ExpressionFactory.CreateValue(currentItem.Capture.Value);

                        operands.Push(currentItem);
                        break;

                    case ExpressionItemType.Variable:
                        {
                            // Settings known to the file manager become setting operands. Any
                            // other parsed identifier becomes a variable operand holding only its
                            // id.
                            IItemId variableId = ItemId.ParseSettingIdentifier(currentItem.Capture.Value);

                            if (variableId != null)
                            {
                                currentItem.Operand = fileManager.GetSettingOperand(variableId);

                                if (currentItem.Operand != null)
                                {
                                    operands.Push(currentItem);
                                }
                                else
                                {
                                    currentItem.Operand = new VariableOperand(variableId);

                                    operands.Push(currentItem);
                                }
                            }
                        }
                        break;

                    case ExpressionItemType.Operation:
                        operators.Push(currentItem);
                        // Each function call gets its own argument counter. Separators add to it,
                        // and the closing parenthesis adds it to the call's arity. Example: f(a,
                        // b, c) has two separators, so 2 is added.
                        operationArity.Push(0);
                        // This steps back one character so that the last character of this match
                        // is read again as the next item once the index advances by the full
                        // capture.
                        index--;
                        break;

                    case ExpressionItemType.OperationSeparator:
                        if (operators.Count > 0)
                        {
                            // Pending operators inside the current argument are reduced first, so
                            // the argument is a single operand before the counter goes up.
                            while (DoPopOperationWithOperands(currentItem))
                            {
                                PopOperationWithOperands();
                            }
                        }

                        {
                            // A separator is accepted only when at least two operators are stacked
                            // and either the top one is an opening parenthesis or the one below
                            // the top is a function operation.
                            ExpressionItemMatch[] operatorsArray = operators.ToArray();

                            if (operatorsArray.Length < 2 || (operatorsArray[0].Type != ExpressionItemType.OpeningParenthesis && operatorsArray[1].Type != ExpressionItemType.Operation))
                            {
                                throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOrUnrecognizedExpressionItemFound, currentItem.FullCapture.Value, currentItem.FullCapture.Index + 1));
                            }
                        }

                        if (operationArity.Count > 0)
                        {
                            int arity = operationArity.Pop();

                            operationArity.Push(arity + 1);
                        }
                        break;

                    // A unary operator whose operation type is None, such as a plain sign, adds
                    // nothing to the tree.
                    case ExpressionItemType.UnaryOperator:
                        if (currentItem.OperationType != OperandType.None)
                        {
                            operators.Push(currentItem);
                        }
                        break;

                    case ExpressionItemType.EqualityOperator:
                    case ExpressionItemType.RelationalOperator:
                        if (operators.Count > 0)
                        {
                            while (DoPopOperationWithOperands(currentItem))
                            {
                                PopOperationWithOperands();
                            }
                        }

                        operators.Push(currentItem);
                        break;

                    case ExpressionItemType.ConditionalOrOperator:
                    case ExpressionItemType.ConditionalAndOperator:
                    case ExpressionItemType.AdditiveOperator:
                    case ExpressionItemType.MultiplicativeOperator:
                        if (operators.Count > 0)
                        {
                            while (DoPopOperationWithOperands(currentItem))
                            {
                                PopOperationWithOperands();
                            }
                        }

                        // Repeated use of the same operator grows a single operation instead of
                        // nesting a new one. For example, a + b + c becomes one addition whose
                        // arity is one more than for a + b.
                        if (operators.Count > 0 && operators.Peek().OperationType == currentItem.OperationType)
                        {
                            operators.Peek().OperationArity++;
                        }
                        else
                        {
                            operators.Push(currentItem);
                        }
                        break;

                    case ExpressionItemType.OpeningParenthesis:
                        operators.Push(currentItem);
                        break;

                    case ExpressionItemType.ClosingParenthesis:
                        // Everything above the matching opening parenthesis is reduced into one
                        // operand. The parenthesis itself is then removed.
                        while (operators.Count > 0 && operators.Peek().Type != ExpressionItemType.OpeningParenthesis)
                        {
                            PopOperationWithOperands();
                        }

                        if (operators.Count > 0 && operators.Peek().Type == ExpressionItemType.OpeningParenthesis)
                        {
                            operators.Pop();

                            // When the parenthesis closed a function call, the separators counted
                            // for that call are added to the call's arity.
                            if (operators.Count > 0 && operators.Peek().Type == ExpressionItemType.Operation && operationArity.Count > 0)
                            {
                                operators.Peek().OperationArity += operationArity.Pop();
                            }
                        }
                        break;

                    case ExpressionItemType.None:
                        break;

                    default:
                        throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOrUnrecognizedExpressionItemFound, currentItem.FullCapture.Value, currentItem.FullCapture.Index + 1));
                }

                // Items of type None, such as skipped text, do not change the context passed to
                // the matcher.
                if (currentItem.Type != ExpressionItemType.None)
                {
                    previousItemType = currentItem.Type;
                }

                // The loop advances by the full capture, which can be longer than the captured
                // value.
                index += currentItem.FullCapture.Length;
            }
            while (index < expression.Length);

            // Operators still stacked at the end are reduced in order from the top.
            while (operators.Count > 0)
            {
                PopOperationWithOperands();
            }

            // A well-formed expression leaves exactly one operand. None means nothing was parsed,
            // and more than one means an operand was not joined by any operator.
            switch (operands.Count)
            {
                case 0:
                    throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOrUnrecognizedExpressionItemFound, expression, 1));

                case 1:
                    ExpressionItemMatch operand = operands.Pop();

                    return operand.Operand;

                default:
                    // The error reports the operand second from the top, which is the leftover
                    // operand that no operator consumed.
                    ExpressionItemMatch operand1 = operands.ToArray()[1];

                    throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOrUnrecognizedExpressionItemFound, operand1.FullCapture.Value, operand1.FullCapture.Index + 1));
            }
        }

        /// <summary>
        /// Checks if the operation operator at the top of the stack should be processed before adding the current operator.
        /// </summary>
        /// <param name="item">The current operator.</param>
        /// <returns><c>true</c> if the operator at the top of the stack should be processed before adding the current operator; <c>false</c> otherwise.</returns>
        private bool DoPopOperationWithOperands(ExpressionItem item)
        {
            bool result = false;

            if (operators.Count > 0)
            {
                ExpressionItemMatch match = operators.Peek();

                bool checkOperation = match.Type == ExpressionItemType.Operation;
                bool checkPrecedence = match.Precedence > item.Precedence;
                bool checkAssociativity = match.Precedence == item.Precedence && match.Associativity == ExpressionItemAssociativity.Left;
                bool checkParenthesis = match.Type == ExpressionItemType.OpeningParenthesis;
                bool checkOperationType = match.OperationType == item.OperationType;

                // Pop when the stacked item is a function call, has higher precedence, or has
                // equal precedence and is left-associative. Never pop past an opening parenthesis,
                // and never pop the same operation type, because the caller then raises that
                // operator's arity instead.
                result = (checkOperation || checkPrecedence || checkAssociativity) && !checkParenthesis && !checkOperationType;
            }

            return result;
        }

        /// <summary>
        /// Pops the operator at the top of the stack, gets the operands it operates on and build an operand for the whole operation.
        /// <para>
        /// The operand corresponding to the operation is then pushed on the stack.
        /// </para>
        /// </summary>
        private void PopOperationWithOperands()
        {
            var operandsForOperation = new List<IOperand>();
            ExpressionItemMatch currentOperator = operators.Pop();

            // Operands come off in reverse order and are inserted at the front, which restores
            // left-to-right order. Example: a, b, c pushed gives the list a, b, c.
            for (int i = 0; i < currentOperator.OperationArity; i++)
            {
                ExpressionItemMatch currentOperand = operands.Pop();

                operandsForOperation.Insert(0, currentOperand.Operand);
            }

            IOperand operation = ExpressionFactory.CreateOperation(currentOperator.OperationType, operandsForOperation);

            // If no operation is created, the operands popped above are not pushed back.
            if (operation != null)
            {
                var operationMatch = new ExpressionItemMatch(currentOperator, currentOperator.FullCapture, currentOperator.Capture)
                { Operand = operation };

                operands.Push(operationMatch);
            }
        }

        #endregion Methods
    }
}
