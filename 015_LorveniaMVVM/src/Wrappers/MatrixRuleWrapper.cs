/*
 * Presents a MatrixRule to data binding. Connection fields, comment and rule type pass straight
 * through to Current, while the condition tree is read and rebuilt through ExpressionFactory. The
 * tree is expected in the shape Condition(X), where X is either a multary operation or Not
 * wrapping one, and that operation's Subcondition operands are the editable items. Negation,
 * Operand and GetSplitConditionExpression all read this shape from Current. Each editing method
 * builds a new tree instead of changing the old one, and reads what it needs from the old tree
 * before assigning the new ConditionExpression. Refresh lets the view re-read display properties
 * after Current is changed elsewhere.
 */
using Lorvenia.Data.Extensions;
using Lorvenia.MVVM.Base;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Operations;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using System;
using System.Collections.ObjectModel;
using System.Windows;

namespace Lorvenia.MVVM.Wrappers
{
    public class MatrixRuleWrapper : ObservableObject
    {
        public MatrixRuleWrapper()
        {
        }

        /// <summary>
        /// Prefix and suffix that ParseSubcondition strips from a formatted sub-condition so only
        /// its inner expression is shown.
        /// </summary>
        private string subconditionPatternStart = "subcondition(";
        private string subconditionPatternEnd = ")";
        /// <summary>
        /// Indicates whether the operations (AND, OR) are enabled
        /// </summary>
        public bool OperationsEnabled
        {
            get
            {
                // This value is constant, so the OperationsEnabled notifications raised after
                // adding or removing sub-conditions never change what the view sees.
                return true;
            }
        }

        /// <summary>
        /// Every member below dereferences Current without a null check, so it must be assigned
        /// before the wrapper is bound or any member is used.
        /// </summary>
        public MatrixRule Current { get; set; }

        /// <summary>
        /// A wrapper for Current.Connection, which allows for easier setting of values
        /// </summary>
        public MatrixConnection MatrixConnection
        {
            get
            {
                return Current.Connection;
            }
            set
            {
                Current.Connection = value;
                // Input, Output and ConnectionType all read through Current.Connection, so they
                // are announced again whenever the whole connection is replaced.
                OnPropertyChanged(nameof(MatrixConnection));
                OnPropertyChanged(nameof(Input));
                OnPropertyChanged(nameof(Output));
                OnPropertyChanged(nameof(ConnectionType));
            }
        }

        /// <summary>
        /// Wrapper for this.Current.Comment
        /// </summary>
        public string Comment
        {
            // No change notification is raised here; Refresh announces Comment together with the
            // other display properties.
            get { return Current.Comment; }
            set { Current.Comment = value; }
        }

        /// <summary>
        /// Wrapper for this.Current.Connection.Input
        /// </summary>
        public string Input
        {
            get
            {
                // A rule with no connection yet reads as an empty string instead of throwing.
                if (Current.Connection != null)
                {
                    return Current.Connection.Input;
                }
                return string.Empty;
            }
            set
            {
                if (Current.Connection != null)
                {
                    Current.Connection.Input = value;
                }
                else
                {
                    // Writing to a rule without a connection creates one with this input, an empty
                    // output and type Unknown; like Output and ConnectionType, this setter raises
                    // no notification.
                    Current.Connection = new MatrixConnection(value, string.Empty, MatrixConnectionType.Unknown);
                }
            }
        }

        /// <summary>
        /// Wrapper for this.Current.Connection.Output
        /// </summary>
        public string Output
        {
            get
            {
                // Mirrors Input: an absent connection reads as empty and is created on the first
                // write, with Input empty and type Unknown.
                if (Current.Connection != null)
                {
                    return Current.Connection.Output;
                }
                return string.Empty;
            }
            set
            {
                if (Current.Connection != null)
                {
                    Current.Connection.Output = value;
                }
                else
                {
                    Current.Connection = new MatrixConnection(string.Empty, value, MatrixConnectionType.Unknown);
                }
            }
        }

        /// <summary>
        /// There is no access point to the private constructor of the class Lorvenia.SettingConverter.Rules.Expressions.MultaryOperation,
        /// This can use an operator only if there are at least 2 operands. Otherwise it will throw an exception.
        /// Those cases are fixed with an And operator.
        /// </summary>
        public void FixOperands()
        {
            // if the Type is not And or Or, rebuild the operation with an And operator
            if (!Negation && (Operand != OperandType.And && Operand != OperandType.Or))
            {
                // The body runs only for a rule that is not negated. The operands copied are the
                // direct operands of the top-level Condition operation, in order; they are wrapped
                // in an And, and the result is wrapped in Condition again.
                IOperation operationList = Current.ConditionExpression as IOperation;
                int operandCount = operationList.GetOperandCount();
                ObservableCollection<IOperand> resultlist = new ObservableCollection<IOperand>();
                IBoolScalarOperand condition;

                for (int i = 0; i < operandCount; i++)
                {
                    IOperand currentOperand = operationList.GetOperand(i);
                    resultlist.Add(currentOperand);
                }
                condition = ExpressionFactory.CreateMultaryOperation(OperandType.And, resultlist) as IBoolScalarOperand;
                Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, condition) as IBoolScalarOperand;
            }
        }

        /// <summary>
        /// Adds an empty sub-condition to the rule
        /// </summary>
        public void AddEmptySubcondition(int variablesCount)
        {
            ObservableCollection<IOperand> splitCondition = new ObservableCollection<IOperand>();
            // When variablesCount is 0 the existing sub-conditions are not read, so the rebuilt
            // rule holds only the new one; for any other count they are kept and the new one is
            // appended.
            if (variablesCount != 0)
            {
                splitCondition = GetSplitConditionExpression(Current.ConditionExpression as IOperation);
            }
            // New sub-conditions start as the constant false.
            splitCondition.Add(ExpressionFactory.CreateUnaryOperation(OperandType.Subcondition, ExpressionFactory.CreateBoolValue("false")));
            // As in RemoveSubcondition, the NOT wrapper is restored so that a negated rule keeps
            // its negation.
            IBoolScalarOperand s = ExpressionFactory.CreateMultaryOperation(Operand, splitCondition) as IBoolScalarOperand;

            // Negation, like Operand just above, is still evaluated on the old tree here, because
            // ConditionExpression is replaced only afterwards.
            if (Negation)
            {
                s = ExpressionFactory.CreateUnaryOperation(OperandType.Not, s) as IBoolScalarOperand;
            }
            // Condition stays the outermost node, which Negation and Operand rely on when they
            // read its operand 0.
            Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, s) as IBoolScalarOperand;

            OnPropertyChanged(nameof(OperationsEnabled));
        }

        /// <summary>
        /// Reads give the type's description through GetDescription. Writes parse the value with
        /// Enum.TryParse, which accepts member names or numeric strings; a value that does not
        /// parse leaves the rule unchanged.
        /// </summary>
        public string ConnectionType
        {
            get
            {
                if (Current.Connection != null)
                {
                    return Current.Connection.Type.GetDescription();
                }
                return string.Empty;
            }
            set
            {
                if (Current.Connection != null)
                {
                    MatrixConnectionType res;
                    if (Enum.TryParse(value, out res))
                    {
                        Current.Connection.Type = res;
                    }
                }
                else
                {
                    MatrixConnectionType res;
                    if (Enum.TryParse(value, out res))
                    {
                        // Without an existing connection, a parsable type creates a connection
                        // with empty input and output.
                        Current.Connection = new MatrixConnection(string.Empty, string.Empty, res);
                    }
                }
            }
        }

        /// <summary>
        /// Plain pass-through to Current.Type that raises no notification.
        /// </summary>
        public RuleType Type
        {
            get { return Current.Type; }
            set { Current.Type = value; }
        }

        /// <summary>
        /// Indicates whether the rule's primary operand contains a NOT operator
        /// </summary>
        public bool Negation
        {
            get
            {
                // True only when the node directly under Condition is Not; a bare multary
                // operation reads as not negated.
                return (Current.ConditionExpression as IOperation).GetOperand(0).Type == OperandType.Not;
            }
            set
            {
                IOperand operand = (Current.ConditionExpression as IOperation).GetOperand(0);
                if (value)
                {
                    // Wraps whatever is under Condition in Not, so Condition(And(a,b)) becomes
                    // Condition(Not(And(a,b))).
                    IBoolScalarOperand s = ExpressionFactory.CreateUnaryOperation(OperandType.Not, operand) as IBoolScalarOperand;
                    Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, s) as IBoolScalarOperand;
                }
                else
                {
                    // Clearing takes the child of operand 0, turning Condition(Not(And(a,b))) back
                    // into Condition(And(a,b)); operand 0 must be an IOperation for this cast to
                    // work.
                    operand = (operand as IOperation).GetOperand(0);
                    Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, operand) as IBoolScalarOperand;
                }
                // Operand's getter skips the Not node, so its path depends on Negation and it is
                // announced again.
                OnPropertyChanged(nameof(Operand));
            }
        }

        /// <summary>
        /// Gets/Sets the primary operand type
        /// </summary>
        public OperandType Operand
        {
            get
            {
                // Looks past an optional Not node to report the multary operator, so both
                // Condition(And(a,b)) and Condition(Not(And(a,b))) give And.
                IOperand operand = (Current.ConditionExpression as IOperation).GetOperand(0);
                if (Negation)
                {
                    operand = (operand as IOperation).GetOperand(0);
                }
                return operand.Type;
            }
            set
            {
                IOperand operand = (Current.ConditionExpression as IOperation).GetOperand(0);
                if (Negation)
                {
                    operand = (operand as IOperation).GetOperand(0);
                }

                int operandCount = (operand as IOperation).GetOperandCount();
                ObservableCollection<IOperand> resultlist = new ObservableCollection<IOperand>();
                IBoolScalarOperand condition;

                for (int i = 0; i < operandCount; i++)
                {
                    IOperand currentOperand = (operand as IOperation).GetOperand(i);
                    resultlist.Add(currentOperand);
                }

                // The copied operands are rebuilt under the new operator, so setting Or on
                // Condition(Not(And(a,b))) yields Condition(Not(Or(a,b))). Negation still reflects
                // the old tree at this point because ConditionExpression is assigned last.
                condition = ExpressionFactory.CreateMultaryOperation(value, resultlist) as IBoolScalarOperand;

                if (Negation)
                {
                    condition = ExpressionFactory.CreateUnaryOperation(OperandType.Not, condition) as IBoolScalarOperand;
                }

                Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, condition) as IBoolScalarOperand;
            }
        }

        public ObservableCollection<string> ConditionExpressionStringList
        {
            get
            {
                // Built anew on every read from ConditionExpressionList, with each sub-condition's
                // Generic form passed through ParseSubcondition; Refresh is what tells the view to
                // read it again.
                ObservableCollection<string> stringList = new ObservableCollection<string>();
                foreach (IOperand item in ConditionExpressionList)
                {
                    string s = ParseSubcondition(item.ToFormattedString(OperandFormat.Generic));
                    stringList.Add(s);
                }
                return stringList;
            }
        }

        /// <summary>
        /// Removes a sub-condition
        /// </summary>
        /// <param name="index">the index of the subcondition to remove</param>
        public void RemoveSubcondition(int index)
        {
            ObservableCollection<IOperand> splitCondition = GetSplitConditionExpression(Current.ConditionExpression as IOperation);
            // RemoveAt throws ArgumentOutOfRangeException for an index outside the list. The list
            // is a copy, so the rule is unchanged until the new tree is assigned below.
            splitCondition.RemoveAt(index);

            // Removing the last sub-condition puts a constant-false one back, so the rebuilt
            // operation is never left with zero operands.
            if (splitCondition.Count == 0)
            {
                splitCondition.Add(ExpressionFactory.CreateUnaryOperation(OperandType.Subcondition, ExpressionFactory.CreateBoolValue("false")));
            }
            // Operand and Negation are read from the old tree, which keeps the operator and the
            // NOT wrapper.
            IBoolScalarOperand s = ExpressionFactory.CreateMultaryOperation(Operand, splitCondition) as IBoolScalarOperand;

            if (Negation)
            {
                s = ExpressionFactory.CreateUnaryOperation(OperandType.Not, s) as IBoolScalarOperand;
            }
            Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, s) as IBoolScalarOperand;

            OnPropertyChanged(nameof(OperationsEnabled));
        }

        public string ParseSubcondition(string subcondition)
        {
            string outputString = subcondition;
            // For "subcondition(true)" (length 18, prefix length 13), start is 0 and the substring
            // begins at 13 with length 18 - 1 - 13 = 4, giving "true". A string lacking the prefix
            // or the closing parenthesis is returned unchanged.
            int start = outputString.IndexOf(subconditionPatternStart);
            if (start >= 0 && outputString.EndsWith(subconditionPatternEnd)) //if the command starts and ends with subcondition
            {
                // remove the processing command - for example "subcondition(3==3)" will output 3==3, "subcondition(true)" will return true
                outputString = outputString.Substring(start + subconditionPatternStart.Length, subcondition.Length - 1 - subconditionPatternStart.Length);
            }

            return outputString;
        }

        public ObservableCollection<IOperand> ConditionExpressionList
        {
            get
            {
                // Returns a fresh collection on each read, so adding to it or removing from it
                // does not alter the rule.
                return GetSplitConditionExpression(Current.ConditionExpression as IOperation);
            }
        }

        public ObservableCollection<IOperand> GetSplitConditionExpression(IOperation condition)
        {
            ObservableCollection<IOperand> returnList = new ObservableCollection<IOperand>();
            int operandCount = condition.GetOperandCount();

            // Negation is read from Current, not from the parameter, so the argument is expected
            // to be Current's own expression; every caller here passes exactly that.
            IOperation conditionOperation = condition.GetOperand(0) as IOperation;

            if (Negation)
            {
                conditionOperation = conditionOperation.GetOperand(0) as IOperation;
            }

            operandCount = conditionOperation.GetOperandCount();

            if (operandCount > 0)
            {
                for (int i = 0; i < operandCount; i++)
                {
                    // Only Subcondition operands are collected. Operands of any other type are
                    // left out, and so are dropped when AddEmptySubcondition or RemoveSubcondition
                    // rebuilds the tree from this list.
                    if (conditionOperation.GetOperand(i).Type == OperandType.Subcondition)
                    {
                        IOperand expression = conditionOperation.GetOperand(i);
                        returnList.Add(expression);
                    }
                }
            }
            return returnList;
        }

        /// <summary>
        /// Announces the display properties again after Current or its connection has changed
        /// outside these setters; Negation, Operand and Type are not included.
        /// </summary>
        public void Refresh()
        {
            OnPropertyChanged(nameof(ConditionExpressionStringList));
            OnPropertyChanged(nameof(MatrixConnection));
            OnPropertyChanged(nameof(Input));
            OnPropertyChanged(nameof(Output));
            OnPropertyChanged(nameof(ConnectionType));
            OnPropertyChanged(nameof(Comment));
        }
    }
}
