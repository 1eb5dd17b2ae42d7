/*
 * Represents one parameter of a setting file as a name-keyed set of typed properties, together
 * with a value type, unit and numeric format. Callers add properties by name and fetch them
 * through typed getters that return null when the name is missing or the kind differs. Validate
 * checks candidate text against the Value, Min, Max and ValueItems properties according to
 * ValueType. SetUnit passes a unit down to the Value, Min, Max and Step properties. Dependency
 * rules are kept in order and applied per value index.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.Tools;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class Setting : SettingItem
    {

        public IItemId Id { get; protected set; }
        /// <summary>
        /// Built fresh on each read from Id with property part "Value", so it follows any later
        /// change to Id.
        /// </summary>
        public IItemId ValueId
        {
            get { return new ItemId(Id.ItemSource, Id.ItemFullName, Id.ItemName, "Value"); }
        }
        public string FilePrefix { get; }
        public bool Convertible { get; set; }
        public bool Hidden { get; set; }
        public SettingValueType ValueType { get; set; }
        public IUnit Unit { get; protected set; }
        public string NumericFormat { get; set; }

        /// <summary>
        /// Keyed by property name with the default case-sensitive comparer, so each name holds at
        /// most one property.
        /// </summary>
        protected readonly Dictionary<string, SettingProperty> properties = new Dictionary<string, SettingProperty>();
        public IEnumerable<SettingProperty> Properties { get { return properties.Values; } }
        public bool UpdatePropertiesInProgress { get; set; }
        /// <summary>
        /// Kept in the order added; ApplyDependencyRules runs them in that order.
        /// </summary>
        protected readonly List<SettingDependencyRule> dependencyRules = new List<SettingDependencyRule>();

        public Setting(IItemId id, string prefix, string name, bool convertible)
            : base(name)
        {
            Id = id;
            FilePrefix = prefix;
            Convertible = convertible;
            ValueType = SettingValueType.Unknown;
            Unit = new Unit();
            // "F0" is the standard fixed-point format with no decimals, so 2.6 is shown as "3".
            NumericFormat = "F0";
        }

        /// <summary>
        /// Resets properties, rules, Hidden, ValueType, Unit and NumericFormat to their constructor
        /// defaults. Id, FilePrefix, Convertible and the flag UpdatePropertiesInProgress are left
        /// untouched.
        /// </summary>
        public void Clear()
        {
            properties.Clear();
            dependencyRules.Clear();
            Hidden = false;
            ValueType = SettingValueType.Unknown;
            Unit = new Unit();
            NumericFormat = "F0";
        }

        /// <summary>
        /// The base ignores index and returns the same name for every value index.
        /// </summary>
        public virtual string GetFullDisplayName(int index)
        {
            return FullDisplayName;
        }

        /// <summary>
        /// A vector Value takes precedence and gives its entry count, so three entries give 3. A
        /// scalar Value gives 1, and no Value property gives 0.
        /// </summary>
        public int GetValueCount()
        {
            var valueVectorProperty = GetVectorProperty("Value");
            if (valueVectorProperty != null)
            {
                return valueVectorProperty.Values.Count;
            }

            var valueScalarProperty = GetScalarProperty("Value");
            if (valueScalarProperty != null)
            {
                return 1;
            }

            return 0;
        }

        /// <summary>
        /// The base class accepts no operand values, so calling this on a plain Setting always
        /// throws.
        /// </summary>
        public virtual void SetValue(IOperand value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(
                Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, "Setting", "SetValue"));
        }

        /// <summary>
        /// Unit is stored first. Then each of Value, Min, Max and Step that exists gets the same
        /// unit; other properties such as ValueItems are not touched.
        /// </summary>
        public virtual void SetUnit(IUnit unit)
        {
            Unit = unit;

            var valueProperty = GetProperty("Value");
            if (valueProperty != null)
            {
                valueProperty.SetUnit(unit);
            }

            var minProperty = GetProperty("Min");
            if (minProperty != null)
            {
                minProperty.SetUnit(unit);
            }

            var maxProperty = GetProperty("Max");
            if (maxProperty != null)
            {
                maxProperty.SetUnit(unit);
            }

            var stepProperty = GetProperty("Step");
            if (stepProperty != null)
            {
                stepProperty.SetUnit(unit);
            }
        }

        /// <summary>
        /// The first property stored under a name is kept; a later one with the same name returns
        /// false and replaces nothing. Selectable is true only for the names listed in the switch.
        /// </summary>
        public virtual bool AddProperty(SettingProperty property)
        {
            var result = !properties.ContainsKey(property.Name);
            if (result)
            {
                properties.Add(property.Name, property);

                switch (property.Name)
                {
                    case "Value":
                    case "Min":
                    case "Max":
                    case "Step":
                    case "ValueItems":
                    case "ValuePresentation":
                    case "IsHidden":
                        property.Selectable = true;
                        break;
                    default:
                        property.Selectable = false;
                        break;
                }
            }

            return result;
        }

        /// <summary>
        /// Removing a name that is not present does nothing.
        /// </summary>
        public void RemoveProperty(string name)
        {
            if (properties.ContainsKey(name))
            {
                properties.Remove(name);
            }
        }

        public SettingProperty GetProperty(string name)
        {
            if (!properties.ContainsKey(name))
            {
                return null;
            }

            return properties[name];
        }

        /// <summary>
        /// Returns null when the name is missing or its ResultType differs. The same rule holds for
        /// the scalar, vector and map getters below.
        /// </summary>
        public SettingBoolScalarProperty GetBoolScalarProperty(string name)
        {
            var item = properties.ContainsKey(name) ? properties[name] : null;
            if (item == null || item.ResultType != OperandResultType.BoolScalar)
            {
                return null;
            }

            return item as SettingBoolScalarProperty;
        }

        public SettingScalarProperty GetScalarProperty(string name)
        {
            var item = properties.ContainsKey(name) ? properties[name] : null;
            if (item == null || item.ResultType != OperandResultType.Scalar)
            {
                return null;
            }

            return item as SettingScalarProperty;
        }

        public SettingVectorProperty GetVectorProperty(string name)
        {
            var item = properties.ContainsKey(name) ? properties[name] : null;
            if (item == null || item.ResultType != OperandResultType.Vector)
            {
                return null;
            }

            return item as SettingVectorProperty;
        }

        public SettingMapProperty GetMapProperty(string name)
        {
            var item = properties.ContainsKey(name) ? properties[name] : null;
            if (item == null || item.ResultType != OperandResultType.Map)
            {
                return null;
            }

            return item as SettingMapProperty;
        }

        public void AddDependencyRule(SettingDependencyRule rule)
        {
            dependencyRules.Add(rule);
        }

        /// <summary>
        /// The same valueIndex is passed to every rule in the order the rules were added.
        /// </summary>
        public void ApplyDependencyRules(int valueIndex)
        {
            foreach (var item in dependencyRules)
            {
                item.Apply(valueIndex);
            }
        }

        /// <summary>
        /// Checks only a scalar Value. A setting whose Value is a vector reports Value as not
        /// found, because GetScalarProperty returns null for it. An empty scalar text reports the
        /// value as undefined.
        /// </summary>
        public IErrorCollection Validate()
        {
            var errors = new ErrorCollection();

            var valueScalarProperty = GetScalarProperty("Value");
            if (valueScalarProperty != null)
            {
                if (string.IsNullOrEmpty(valueScalarProperty.Value))
                {
                    var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValueIsUndefined, ToFormattedString(OperandFormat.Generic));
                    errors.AddError(error);
                }
            }
            else
            {
                var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingPropertyNotFound, ToFormattedString(OperandFormat.Generic), "Value");
                errors.AddError(exception);
            }

            return errors;
        }

        /// <summary>
        /// Only an id whose ItemProperty is "Value" (ignoring case) is checked; any other id
        /// returns an empty collection. value is passed by ref, so the Enum case can write back the
        /// stored spelling of the matched item.
        /// </summary>
        public IErrorCollection Validate(IItemId id, int valueIndex, ref string value)
        {
            var errors = new ErrorCollection();

            if (string.Compare(id.ItemProperty, "Value", StringComparison.OrdinalIgnoreCase) == 0)
            {
                var valueVectorProperty = GetVectorProperty("Value");
                if (valueVectorProperty != null)
                {
                    // The index is checked only when Value is a vector. An out-of-range index adds
                    // an error, but the type checks below still run.
                    if (valueIndex < 0 || valueIndex >= valueVectorProperty.Values.Count)
                    {
                        var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValueIndexOutOfRange, ToFormattedString(OperandFormat.Generic), valueIndex);
                        errors.AddError(exception);
                    }
                }

                var minScalarProperty = GetScalarProperty("Min");
                var maxScalarProperty = GetScalarProperty("Max");
                var valueItemsVectorProperty = GetVectorProperty("ValueItems");

                // With a Dependency, the ValueItems list used is the one registered for the
                // primary property's value at valueIndex. No entry gives null, which leads to the
                // ValueItems-not-found error below.
                if (valueItemsVectorProperty != null && valueItemsVectorProperty.Dependency != null)
                {
                    valueItemsVectorProperty = valueItemsVectorProperty.Dependency.GetProperty(valueIndex);
                }

                try
                {
                    // A ValueType with no case here passes with no checks.
                    switch (ValueType)
                    {
                        case SettingValueType.Int:
                            if (ExpressionFactory.IsInt(value))
                            {
                                var i = ExpressionFactory.ConvertToInt(value);
                                // A missing bound falls back to the full int range. The
                                // comparisons are inclusive, so with Min "0" and Max "10", "10"
                                // passes and "11" fails.
                                var minValue = (minScalarProperty != null) ? minScalarProperty.GetIntValue() : int.MinValue;
                                var maxValue = (maxScalarProperty != null) ? maxScalarProperty.GetIntValue() : int.MaxValue;
                                if (i < minValue || i > maxValue)
                                {
                                    var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValueIsOutOfRangeFormat, ToFormattedString(OperandFormat.Generic), value, minScalarProperty?.GetValue(), maxScalarProperty?.GetValue());
                                    errors.AddError(exception);
                                }
                            }
                            else
                            {
                                var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToInt, value);
                                var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValue, ToFormattedString(OperandFormat.Generic), exception);
                                errors.AddError(error);
                            }
                            break;
                        case SettingValueType.UInt:
                            if (ExpressionFactory.IsUInt(value))
                            {
                                // The text is converted to double and compared with uint bounds: 0
                                // when Min is missing and uint.MaxValue when Max is missing.
                                var i = ExpressionFactory.ConvertToDouble(value);
                                var minValue = (uint)((minScalarProperty != null) ? minScalarProperty.GetUIntValue() : 0);
                                var maxValue = (maxScalarProperty != null) ? maxScalarProperty.GetUIntValue() : uint.MaxValue;
                                if (i < minValue || i > maxValue)
                                {
                                    var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValueIsOutOfRangeFormat, ToFormattedString(OperandFormat.Generic), value, minScalarProperty?.GetValue(), maxScalarProperty?.GetValue());
                                    errors.AddError(exception);
                                }
                            }
                            else
                            {
                                var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToUInt, value);
                                var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValue, ToFormattedString(OperandFormat.Generic), exception);
                                errors.AddError(error);
                            }
                            break;
                        case SettingValueType.Double:
                            if (ExpressionFactory.IsDouble(value))
                            {
                                var d = ExpressionFactory.ConvertToDouble(value);
                                var minValue = (minScalarProperty != null) ? minScalarProperty.GetDoubleValue() : double.MinValue;
                                var maxValue = (maxScalarProperty != null) ? maxScalarProperty.GetDoubleValue() : double.MaxValue;
                                if (d < minValue || d > maxValue)
                                {
                                    var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValueIsOutOfRangeFormat, ToFormattedString(OperandFormat.Generic), value, minScalarProperty?.GetValue(), maxScalarProperty?.GetValue());
                                    errors.AddError(exception);
                                }
                            }
                            else if (string.Compare(value, "-", StringComparison.OrdinalIgnoreCase) != 0)
                            {
                                var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToDouble, value);
                                var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValue, ToFormattedString(OperandFormat.Generic), exception);
                                errors.AddError(error);
                            }
                            break;
                        case SettingValueType.Enum:
                            // Numeric text is replaced by the item with the same number, so "1.0"
                            // with items "0", "1", "2" becomes "1" before the lookup below.
                            if (valueItemsVectorProperty != null && ExpressionFactory.IsDouble(value))
                            {
                                var d = ExpressionFactory.ConvertToDouble(value);
                                foreach (string item in valueItemsVectorProperty.Values)
                                {
                                    if (ExpressionFactory.IsDouble(item) && ExpressionFactory.ConvertToDouble(item) == d)
                                    {
                                        value = item;
                                        break;
                                    }
                                }
                            }

                            if (valueItemsVectorProperty != null)
                            {
                                var comparer = new StringTrimEndEqualityComparer();
                                var valueToFind = value;
                                // Matching uses StringTrimEndEqualityComparer. On a hit, value
                                // becomes the stored item text, which the caller sees through ref.
                                var valueFound = valueItemsVectorProperty.GetValues().FirstOrDefault(x => comparer.Equals(x, valueToFind));
                                if (valueFound != null)
                                {
                                    value = valueFound;
                                }
                                else
                                {
                                    var items = string.Join(", ", valueItemsVectorProperty.Values);
                                    var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValueIsOutOfEnumRangeFormat, ToFormattedString(OperandFormat.Generic), value, items);
                                    errors.AddError(exception);
                                }
                            }
                            else
                            {
                                var exceptionPropertyNotFound = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingPropertyNotFound, ToFormattedString(OperandFormat.Generic), "ValueItems");
                                var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValue, ToFormattedString(OperandFormat.Generic), exceptionPropertyNotFound);
                                errors.AddError(error);
                            }
                            break;
                        case SettingValueType.MultipleSelectionEnum:
                            if (valueItemsVectorProperty != null)
                            {
                                // The text is split on ';' and empty pieces are dropped, and each
                                // unknown piece gets its own error. For example, "A;;X" with items
                                // A and B gives one error, for "X".
                                foreach (var item in value.Split(';').Where(x => !string.IsNullOrEmpty(x)).ToList())
                                {
                                    if (!valueItemsVectorProperty.Contains(item))
                                    {
                                        var items = string.Join(", ", valueItemsVectorProperty.Values);
                                        var exception = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValueIsOutOfEnumRangeFormat, ToFormattedString(OperandFormat.Generic), item, items);
                                        errors.AddError(exception);
                                    }
                                }
                            }
                            else
                            {
                                var exceptionPropertyNotFound = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingPropertyNotFound, ToFormattedString(OperandFormat.Generic), "ValueItems");
                                var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValue, ToFormattedString(OperandFormat.Generic), exceptionPropertyNotFound);
                                errors.AddError(error);
                            }
                            break;
                    }
                }
                catch (Exception ex)
                {
                    var error = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorValue, ToFormattedString(OperandFormat.Generic), ex.Message);
                    errors.AddError(error);
                }
            }

            return errors;
        }

        /// <summary>
        /// Hook for derived types; the base does nothing with the changed property name.
        /// </summary>
        public virtual void UpdateProperties(string changedProperty)
        {
            // Nothing to do
        }

        /// <summary>
        /// Generic and Preview both give FilePrefix + FullDisplayName. ReportIdentifiers and any
        /// other format give the Id text.
        /// </summary>
        public string ToFormattedString(OperandFormat format)
        {
            switch (format)
            {
                case OperandFormat.Generic:
                    return this.FilePrefix + FullDisplayName;
                case OperandFormat.Preview:
                    return this.FilePrefix + FullDisplayName;
                case OperandFormat.ReportIdentifiers:
                    return string.Format(Globals.InternalFormatProvider, this.Id.ToString());
                default:
                    return string.Format(Globals.InternalFormatProvider, this.Id.ToString());
            }
        }
    }
}
