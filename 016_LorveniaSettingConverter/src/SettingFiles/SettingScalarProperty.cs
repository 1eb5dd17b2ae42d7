namespace Lorvenia.SettingConverter.SettingFiles
{
    using Lorvenia.SettingConverter.Consts;
    using Lorvenia.SettingConverter.Rules.Operands;
    using Properties;

    #region SettingScalarProperty Class

    /// <summary>
    ///     Represent a setting scalar property.
    /// </summary>
    public class SettingScalarProperty : SettingProperty, Interface.Rules.Operands.IScalarOperand
    {
        #region Properties

        /// <summary>
        ///     Gets the scalar value of the property.
        /// </summary>
        /// <value>The scalar.</value>
        public ScalarValueOperand Scalar { get; protected set; }

        /// <summary>
        ///     Gets the value of the property.
        /// </summary>
        /// <value>The value of the property.</value>
        public string Value => Scalar.Value;

        /// <summary>
        ///     Gets the unit of the property.
        /// </summary>
        /// <value>The unit.</value>
        public override Interface.Rules.Units.IUnit Unit => Scalar.Unit;

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingScalarProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="value">The value of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingScalarProperty(Setting setting, string name, string nameIndent, ScalarValueOperand value, bool native)
            : base(Interface.Rules.Operands.OperandResultType.Scalar, Interface.Rules.Operands.OperandType.ScalarVariable, setting, name, nameIndent, native)
        {
            // The given operand is stored as is, not copied, so later changes through it show in
            // this property.
            Scalar = value;
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingScalarProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="value">The value of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingScalarProperty(Setting setting, string name, string nameIndent, string value, bool native)
            : base(Interface.Rules.Operands.OperandResultType.Scalar, Interface.Rules.Operands.OperandType.ScalarVariable, setting, name, nameIndent, native)
        {
            // The scalar takes the owning setting's unit; a null setting gives a null unit.
            Scalar = new ScalarValueOperand(value, setting?.Unit);
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingScalarProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="value">The value of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingScalarProperty(Setting setting, string name, string value, bool native)
            : this(setting, name, string.Empty, value, native)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingScalarProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="value">The value of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingScalarProperty(Setting setting, string name, string nameIndent, int value, bool native)
            : this(setting, name, nameIndent, value.ToString(Globals.InternalFormatProvider), native)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingScalarProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="value">The value of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingScalarProperty(Setting setting, string name, int value, bool native)
            : this(setting, name, string.Empty, value, native)
        {
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Sets the unit of the property.
        /// </summary>
        /// <param name="unit">The unit.</param>
        /// <remarks>
        ///     Used to set the unit when the linked setting is different than the one stored in the property.
        /// </remarks>
        public override void SetUnit(Interface.Rules.Units.IUnit unit)
        {
            // Only the unit changes; the stored value string is left as it is, and the setting is
            // not refreshed.
            Scalar.SetUnit(unit);
        }

        /// <summary>
        ///     Gets the value string stored in the property.
        /// </summary>
        /// <returns>The value string.</returns>
        public string GetValue()
        {
            return Scalar.GetValue();
        }

        /// <summary>
        ///     Gets the value string stored in the property.
        /// </summary>
        /// <param name="unit">The unit in which you need the string in.</param>
        /// <returns>The value string.</returns>
        public string GetValue(Interface.Rules.Units.IUnit unit)
        {
            // Converts the stored value into the requested unit for reading; the stored value
            // itself is not changed.
            return Scalar.GetValue(unit);
        }

        /// <summary>
        ///     Sets the value string stored in the property.
        /// </summary>
        /// <param name="value">The value to be set.</param>
        /// <returns><c>true</c> if succeeded, <c>false</c> otherwise and then the default value is set.</returns>
        public bool SetValue(string value)
        {
            // On failure the scalar falls back to its default value, and the setting is refreshed
            // anyway so it reflects that value.
            bool success = Scalar.SetValue(value);

            UpdateSettingProperties();

            return success;
        }

        /// <summary>
        ///     Gets the value of the scalar as an <see cref="int" />.
        /// </summary>
        /// <returns>The integer value of the scalar.</returns>
        public int GetIntValue()
        {
            return Scalar.GetIntValue();
        }

        /// <summary>
        ///     Gets the value of the scalar as an <see cref="int"/> in the expected unit.
        /// </summary>
        /// <param name="unit">The unit in which you need the value in.</param>
        /// <returns>The integer value of the scalar in the specified unit.</returns>
        public int GetIntValue(Interface.Rules.Units.IUnit unit)
        {
            // Typed reads convert the stored string, optionally into another unit; conversion
            // rules belong to ScalarValueOperand.
            return Scalar.GetIntValue(unit);
        }

        /// <summary>
        ///     Gets the value of the scalar.
        /// </summary>
        /// <returns>The unsigned integer value of the scalar.</returns>
        public uint GetUIntValue()
        {
            return Scalar.GetUIntValue();
        }

        /// <summary>
        ///     Gets the value of the scalar in the expected unit.
        /// </summary>
        /// <param name="unit">The unit in which you need the value in.</param>
        /// <returns>The unsigned integer value of the scalar in the specified <paramref name="unit"/>.</returns>
        public uint GetUIntValue(Interface.Rules.Units.IUnit unit)
        {
            return Scalar.GetUIntValue(unit);
        }

        /// <summary>
        ///     Gets the value of the scalar.
        /// </summary>
        /// <returns>The double value of the scalar.</returns>
        public double GetDoubleValue()
        {
            return Scalar.GetDoubleValue();
        }

        /// <summary>
        ///     Gets the value of the scalar in the expected unit.
        /// </summary>
        /// <param name="unit">The unit in which you need the value in.</param>
        /// <returns>The double value of the scalar in the specified <paramref name="unit"/>.</returns>
        public double GetDoubleValue(Interface.Rules.Units.IUnit unit)
        {
            return Scalar.GetDoubleValue(unit);
        }

        /// <summary>
        ///     Gets the value string to be used in file output or for display.
        /// </summary>
        /// <returns>The value string.</returns>
        protected override string GetValueString()
        {
            return Scalar.GetValueString();
        }

        /// <summary>
        ///     Formats the value of the operand with the required format.
        /// </summary>
        /// <param name="format">The format.</param>
        /// <returns>The formatted value.</returns>
        public override string ToFormattedString(Interface.Rules.Operands.OperandFormat format)
        {
            // Only the IedScdCastedValue format is handled by the scalar itself; every other
            // format goes to the base class.
            return format == Interface.Rules.Operands.OperandFormat.ValueAndUnit ? Scalar.ToFormattedString(format) : base.ToFormattedString(format);
        }

        #endregion
    }

    #endregion
}
