/*
 * Stands in for a variable that has no backing item: Id is null, Exists is false, and every value
 * read, write or lookup throws an ExpressionException with type InvalidOperationException, whether
 * it is scalar, indexed or keyed. Its only usable state is a Name, derived from the operand type
 * at construction and replaceable later, which ToFormattedString shows in parentheses. Callers can
 * therefore format or rename a placeholder, but cannot evaluate it.
 */
using System;
using System.Collections.Generic;

using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    using Consts = Lorvenia.SettingConverter.Consts;

    // Object representation of a variable
    public class PlaceholderOperand : Operand, IPlaceholderOperand
    {
        /// <summary>
        /// A null Id and a false Exists mark the operand as unbound, so callers can tell it apart
        /// from a real variable before asking it for a value.
        /// </summary>
        public IItemId Id => null;
        public string Name { get; set; }
        public bool Exists => false;


        public PlaceholderOperand(OperandResultType resultType, OperandType type) : base(OperandArity.Nullary, resultType, type)
        {
            // Name comes from the operand type, e.g. VectorVariable gives "VECTOR"; the result
            // type is taken as given and is not checked against it.
            Name = GetDefaultName(type);
            unit = new Unit();
        }


        public string GetValue()
        {
            // The error text fills the InvalidOperation resource format with the class name and
            // the method name.
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// The unit is ignored; this delegates to the throwing overload, so the error also names
        /// GetValue.
        /// </summary>
        public string GetValue(IUnit unit)
        {
            return GetValue();
        }


        /// <summary>
        /// Throws instead of returning false, so the boolean result is never produced for a
        /// placeholder.
        /// </summary>
        public bool SetValue(string value)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "SetValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// There is no boolean to return, so even a placeholder built with a bool operand type
        /// throws here.
        /// </summary>
        public bool GetBoolValue()
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetBoolValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public int GetIntValue()
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetIntValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// The unit-aware numeric reads all forward to their unit-free counterparts and throw the
        /// same way; the exception message carries the unit-free method name.
        /// </summary>
        public int GetIntValue(IUnit unit)
        {
            return GetIntValue();
        }


        public uint GetUIntValue()
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetUIntValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public uint GetUIntValue(IUnit unit)
        {
            return GetUIntValue();
        }


        public double GetDoubleValue()
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetDoubleValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public double GetDoubleValue(IUnit unit)
        {
            return GetDoubleValue();
        }


        /// <summary>
        /// Vector-style access also throws, including reading the whole collection, so a VECTOR
        /// placeholder cannot be iterated as if it were empty.
        /// </summary>
        public IReadOnlyCollection<string> GetValues()
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetValues");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// No bounds check happens; the exception is thrown for every index.
        /// </summary>
        public string GetValue(int index)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// Indexed writes also throw, so padding or per-element updates need a real vector operand.
        /// </summary>
        public bool SetValue(int index, string value)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "SetValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public int GetIntValue(int index)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetIntValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public uint GetUIntValue(int index)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetUIntValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public double GetDoubleValue(int index)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetDoubleValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// Membership tests throw instead of answering false, so callers get an error rather than a
        /// silent miss.
        /// </summary>
        public bool Contains(string value)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "Contains");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// Map-style keyed access follows the same pattern: any key, including null, leads to the
        /// exception before the key is looked at.
        /// </summary>
        public string GetValue(string key)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public bool SetValue(string key, string value)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "SetValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public int GetIntValue(string key)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetIntValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public uint GetUIntValue(string key)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetUIntValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public double GetDoubleValue(string key)
        {
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "PlaceholderOperand", "GetDoubleValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        /// <summary>
        /// Wraps the name in parentheses with the internal format provider, e.g. "(empty)" for a
        /// scalar placeholder or "(MAP)" for a map; the format argument is ignored.
        /// </summary>
        public override string ToFormattedString(OperandFormat format)
        {
            return String.Format(Consts.Globals.InternalFormatProvider, "({0})", Name);
        }


        /// <summary>
        /// Maps each operand type to a display name; the scalar and bool kinds, whether variable or
        /// value, share "empty", while vector and map variables get upper-case labels.
        /// </summary>
        private string GetDefaultName(OperandType type)
        {
            switch (type)
            {
                case OperandType.ScalarVariable:
                {
                    return "empty";
                }
                case OperandType.Value:
                {
                    return "empty";
                }
                case OperandType.BoolScalarVariable:
                {
                    return "empty";
                }
                case OperandType.BoolValue:
                {
                    return "empty";
                }
                case OperandType.VectorVariable:
                {
                    return "VECTOR";
                }
                case OperandType.MapVariable:
                {
                    return "MAP";
                }
            }

            // Any other operand type falls through to an empty name, which ToFormattedString then
            // renders as "()".
            return String.Empty;
        }
    }
}
