/*
 * Holds an ordered list of string values that share one unit, with index-based reads, writes, bit
 * operations and resizing. Out-of-range indexes are reported differently by method: plain reads
 * return null, writes and bit operations return false, and numeric reads throw an
 * ExpressionException. The text form lists the values inside "(VECTOR (...))" and wraps that in
 * the rule value format.
 */
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Rules.Consts;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.Tools;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    using Consts = Lorvenia.SettingConverter.Consts;

    // Object representation of a vector value (array of values)
    public class VectorValueOperand : Operand, IVectorOperand
    {
        public List<string> Values { get; protected set; }


        public VectorValueOperand(IEnumerable<string> values, IUnit unit) : base(OperandArity.Nullary, OperandResultType.Vector, OperandType.Value)
        {
            // The incoming sequence is copied, so later changes to the caller's collection do not
            // reach this operand.
            Values = new List<string>(values);
            this.unit = unit;
        }


        public VectorValueOperand() : base(OperandArity.Nullary, OperandResultType.Vector, OperandType.Value)
        {
            Values = new List<string>();
            unit = new Unit();
        }


        // All values will have the same unit
        public override void SetUnit(IUnit unit)
        {
            this.unit = unit;
        }


        /// <summary>
        /// Trims from the end or pads with the given value until the count matches, e.g. ["1"]
        /// resized to 3 with "0" becomes ["1", "0", "0"]; a count of zero or less empties the list.
        /// </summary>
        public void Resize(int count, string value)
        {
            while (Values.Count > count && Values.Count > 0)
            {
                // Remove the last values
                Values.RemoveAt(Values.Count - 1);
            }

            while (Values.Count < count)
            {
                // Add the values
                Values.Add(value);
            }
        }


        public IReadOnlyCollection<string> GetValues()
        {
            // This returns the live list behind a read-only view, so later changes to the vector
            // show through.
            return Values;
        }


        public string GetValue(int index)
        {
            // Only the upper bound is checked; a negative index reaches the List indexer, which
            // throws ArgumentOutOfRangeException.
            if (index >= Values.Count) return null;

            return Values[index];
        }


        public bool SetValue(int index, string value)
        {
            bool resultCode = index < Values.Count;

            if (resultCode == true)
            {
                Values[index] = value;
            }

            return resultCode;
        }


        /// <summary>
        /// Overwrites every existing element without changing the count, so an empty vector stays
        /// empty; Resize sets the length first when needed.
        /// </summary>
        public bool SetValues(string value)
        {
            bool resultCode = true;

            for (int index = 0; index < Values.Count; index++)
            {
                Values[index] = value;
            }

            return resultCode;
        }


        public bool SetValues(IEnumerable<string> values)
        {
            bool resultCode = true;

            // Clearing first makes this a full replacement: the new count equals the number of
            // supplied values.
            Values.Clear();

            foreach (string value in values)
            {
                Values.Add(value);
            }

            return resultCode;
        }


        /// <summary>
        /// Bit edits go through ExpressionFactory and store the returned text in place of the old
        /// value.
        /// </summary>
        public bool SetValueBit(int index, int bit)
        {
            bool resultCode = index < Values.Count;

            if (resultCode == true)
            {
                Values[index] = ExpressionFactory.SetBit(Values[index], bit);
            }

            return resultCode;
        }


        public bool ClearValueBit(int index, int bit)
        {
            bool resultCode = index < Values.Count;

            if (resultCode == true)
            {
                Values[index] = ExpressionFactory.ClearBit(Values[index], bit);
            }

            return resultCode;
        }


        public bool TestValueBit(int index, int bit)
        {
            bool resultCode = index < Values.Count;

            if (resultCode == true)
            {
                // False means either that the index is past the end or that the bit is clear;
                // callers cannot tell which.
                resultCode = ExpressionFactory.TestBit(Values[index], bit);
            }

            return resultCode;
        }


        public int GetIntValue(int index)
        {
            // Unlike GetValue, a missing index is an error here, reported with the index and the
            // current count in the message.
            if (index >= Values.Count)
            {
                string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.IndexOutOfRange, index, Values.Count);
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, message);
            }

            return ExpressionFactory.ConvertToInt(Values[index]);
        }


        public uint GetUIntValue(int index)
        {
            if (index >= Values.Count)
            {
                string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.IndexOutOfRange, index, Values.Count);
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, message);
            }

            return ExpressionFactory.ConvertToUInt(Values[index]);
        }


        public double GetDoubleValue(int index)
        {
            if (index >= Values.Count)
            {
                string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.IndexOutOfRange, index, Values.Count);
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, message);
            }

            return ExpressionFactory.ConvertToDouble(Values[index]);
        }


        public bool Contains(string value)
        {
            // Matching uses StringTrimEndEqualityComparer instead of default string equality.
            StringTrimEndEqualityComparer stringTrimEndEqualityComparer = new StringTrimEndEqualityComparer();
            return Values.Contains(value, stringTrimEndEqualityComparer);
        }


        public string GetValueString()
        {
            // Values are joined with ", ", e.g. ["1", "2"] gives "(VECTOR (1, 2))" and an empty
            // vector gives "(VECTOR ())".
            return String.Format(Consts.Globals.InternalFormatProvider, "(VECTOR ({0}))", String.Join(", ", Values));
        }


        public override string ToFormattedString(OperandFormat format)
        {
            string valueString = GetValueString();
            return String.Format(Consts.Globals.InternalFormatProvider, RuleConsts.ValueStringFormat, valueString);
        }
    }
}
