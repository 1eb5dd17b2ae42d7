using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Represents a conversion template variable.
    /// </summary>
    public class ConversionTemplateVariable : Setting
    {
        /// <summary>
        /// Gets and sets the Notes property (from variable).
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// Initializes an instance of ConversionTemplateVariable class.
        /// </summary>
        /// <param name="id">Setting identifier.</param>
        /// <param name="prefix">Variable prefix.</param>
        /// <param name="name">Variable name.</param>
        /// <param name="notes">Variable notes.</param>
        public ConversionTemplateVariable(IItemId id, string prefix, string name, string notes) : base(id, prefix, name, true)
        {
            // Null notes are stored as an empty string, so Notes is never null after construction.
            Notes = !string.IsNullOrEmpty(notes) ? notes : string.Empty;
            // Every variable gets a "Value" property and a "ValueBefore" property, both starting
            // from a null scalar operand. SetValue relies on these names.
            AddProperty(new SettingScalarProperty(this, "Value", string.Empty, new ScalarValueOperand(null), true));
            AddProperty(new SettingScalarProperty(this, "ValueBefore", string.Empty, new ScalarValueOperand(null), false));
        }

        /// <summary>
        /// Creates an identifier from a variable name.
        /// </summary>
        /// <param name="itemName">String instance.</param>
        /// <returns>An IItemId instance or null.</returns>
        public static IItemId CreateIdentifier(string itemName)
        {
            IItemId result = null;
            if (!string.IsNullOrEmpty(itemName))
            {
                // The name is prefixed with a slash, so "Gain" becomes the identifier text "/Gain"
                // in the conversion template file type. A null or empty name gives a null
                // identifier.
                var itemText = $"/{itemName}";
                result = new ItemId(SettingFileType.Variable, itemText);
            }
            return result;
        }

        /// <summary>
        /// Sets the variable name.
        /// </summary>
        /// <param name="name">String instance.</param>
        public void SetName(string name)
        {
            // The identifier is replaced first; each property then re-derives its own identifier
            // from it through SetId, so this order must be kept.
            Id = CreateIdentifier(name);
            Name = name;
            DisplayName = name;
            foreach (var property in Properties)
            {
                property.SetId();
            }
        }

        /// <summary>
        /// Sets the value of this instance.
        /// </summary>
        /// <param name="value">Value to assign.</param>
        public override void SetValue(IOperand value)
        {
            if (value is ScalarValueOperand scalarOperand)
            {
                // Double values are formatted with "G17", which keeps enough digits for a double
                // to round-trip; other values use "F0", which prints no decimals.
                NumericFormat = ExpressionFactory.IsDouble(scalarOperand.Value) ? "G17" : "F0";
                var valueProperty = GetScalarProperty("Value");
                valueProperty?.SetValue(scalarOperand.Value);
                valueProperty?.SetUnit(scalarOperand.Unit);
                var valueBeforeProperty = GetScalarProperty("ValueBefore");
                // ValueBefore is overwritten along with Value, so both hold the same value and
                // unit after every assignment.
                valueBeforeProperty?.SetValue(scalarOperand.Value);
                valueBeforeProperty?.SetUnit(scalarOperand.Unit);
                SetUnit(scalarOperand.Unit);
            }
            else
            {
                // Any operand that is not a ScalarValueOperand, including null, is rejected with
                // an invalid-expression exception.
                var errorMessage = string.Format(Globals.ErrorMessageFormatProvider, "{0} {1}", Lorvenia.SettingConverter.Properties.Resources.ExpressionIsInvalid, Lorvenia.SettingConverter.Properties.Resources.ExpectingAConstantValue);
                throw new ExpressionException(ExpressionExceptionType.InvalidExpression, errorMessage);
            }
        }
    }
}
