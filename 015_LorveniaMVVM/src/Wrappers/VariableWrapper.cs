/*
 * Exposes a ConversionTemplateVariable held in Bag to data binding, reading and writing its name,
 * notes and value through Bag and raising change notifications for each. Bag can only be assigned
 * from this class or a subclass, and every property dereferences it.
 */
using Lorvenia.MVVM.Base;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.MVVM.Wrappers
{
    /// <summary>
    /// Wraps <see cref="ConversionTemplateVariable"/>
    /// </summary>
    public class VariableWrapper : ObservableObject
    {
        public VariableWrapper() { }

        private IOperand _value;

        public string ValueString
        {
            get
            {
                return Value?.ToFormattedString(OperandFormat.Generic);
            }
        }

        public ConversionTemplateVariable Bag { get; protected set; }

        public string Name
        {
            get
            {
                return Bag.Name;
            }
            set
            {
                Bag.SetName(value);
                OnPropertyChanged(nameof(Name));
            }
        }

        public IOperand Value
        {
            get
            {
                return Bag.GetProperty("Value");
            }
            // A null value is stored in _value and announced but not written to Bag, so the
            // getter, which reads from Bag, keeps returning the previous value.
            set
            {
                _value = value;
                OnPropertyChanged(nameof(Value));
                if (_value != null)
                {
                    Bag.SetValue(_value);
                    OnPropertyChanged(nameof(ValueString));
                }
            }
        }

        public string Notes
        {
            get { return Bag.Notes; }
            set { Bag.Notes = value; OnPropertyChanged(nameof(Notes)); }
        }
    }
}
