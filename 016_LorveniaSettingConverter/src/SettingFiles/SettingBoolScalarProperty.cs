namespace Lorvenia.SettingConverter.SettingFiles
{
    using Lorvenia.SettingConverter.Rules.Operands;

    #region SettingBoolScalarProperty Class

    /// <summary>
    ///     Represent a setting bool scalar property.
    /// </summary>
    public class SettingBoolScalarProperty : SettingProperty, Interface.Rules.Operands.IBoolScalarOperand
    {
        #region Properties

        /// <summary>
        ///     Gets the bool scalar value of the property.
        /// </summary>
        /// <value>The bool scalar.</value>
        public BoolScalarValueOperand BoolScalar { get; protected set; }

        /// <summary>
        ///     Gets the value of the property.
        /// </summary>
        /// <value>The value of the property.</value>
        public bool Value => BoolScalar.Value;

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingBoolScalarProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="value">The value of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingBoolScalarProperty(Setting setting, string name, string nameIndent, string value, bool native)
            : base(Interface.Rules.Operands.OperandResultType.BoolScalar, Interface.Rules.Operands.OperandType.BoolScalarVariable, setting, name, nameIndent, native)
        {
            BoolScalar = new BoolScalarValueOperand(value);
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingBoolScalarProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="value">The value of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingBoolScalarProperty(Setting setting, string name, string value, bool native)
            : this(setting, name, string.Empty, value, native)
        {
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Gets the value of the property.
        /// </summary>
        /// <returns>The value of the property.</returns>
        public string GetValue()
        {
            return BoolScalar.GetValue();
        }

        /// <summary>
        ///     Sets the value of the property.
        /// </summary>
        /// <param name="value">The value to be set.</param>
        /// <returns><c>true</c> if succeeded; otherwise, <c>false</c>. If failed, the property value is set with the default value.</returns>
        public bool SetValue(string value)
        {
            // The setting is refreshed even when parsing fails, because the value then falls back
            // to the default and that change must still be reflected.
            bool success = BoolScalar.SetValue(value);

            UpdateSettingProperties();

            return success;
        }

        /// <summary>
        ///     Gets the value of the property as <see cref="bool"/>.
        /// </summary>
        /// <returns>The value of the property.</returns>
        /// <remarks>
        ///     The <see cref="GetBoolValue"/> is better than the generic <see cref="GetValue"/> method returning a string as it is
        ///     type safe (the compiler will queal the errors at compile time instead of discovering them at execution).
        /// </remarks>
        public bool GetBoolValue()
        {
            // Typed read of the same stored value returned as text by GetValue.
            return BoolScalar.GetBoolValue();
        }

        /// <summary>
        ///     Gets the value string to be used in file output or for display.
        /// </summary>
        /// <returns>The value string.</returns>
        protected override string GetValueString()
        {
            return BoolScalar.GetValueString();
        }

        #endregion
    }

    #endregion
}
