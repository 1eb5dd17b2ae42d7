namespace Lorvenia.SettingConverter.SettingFiles
{
    using System.Collections.Generic;
    using Lorvenia.SettingConverter.Rules.Operands;

    #region SettingVectorProperty Class

    /// <summary>
    ///     Represent a setting vector property.
    /// </summary>
    public class SettingVectorProperty : SettingProperty, Interface.Rules.Operands.IVectorOperand
    {
        #region Properties

        /// <summary>
        ///     Gets the vector of the property values.
        /// </summary>
        /// <value>The vector.</value>
        public VectorValueOperand Vector { get; protected set; }

        /// <summary>
        ///     Gets the value list.
        /// </summary>
        /// <value>The value list.</value>
        public List<string> Values => Vector.Values;

        /// <summary>
        ///     Gets the unit of the property.
        /// </summary>
        /// <value>The unit.</value>
        public override Interface.Rules.Units.IUnit Unit => Vector.Unit;

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingVectorProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="value">The value.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingVectorProperty(Setting setting, string name, string nameIndent, VectorValueOperand value, bool native)
           : base(Interface.Rules.Operands.OperandResultType.Vector, Interface.Rules.Operands.OperandType.VectorVariable, setting, name, nameIndent, native)
        {
            // The given operand is stored as is, not copied, so later changes through it show in
            // this property.
            Vector = value;
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingVectorProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="values">The values vector.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingVectorProperty(Setting setting, string name, string nameIndent, IEnumerable<string> values, bool native)
           : base(Interface.Rules.Operands.OperandResultType.Vector, Interface.Rules.Operands.OperandType.VectorVariable, setting, name, nameIndent, native)
        {
            // The unit comes from the owning setting; a null setting gives a null unit.
            Vector = new VectorValueOperand(values, setting?.Unit);
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingVectorProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingVectorProperty(Setting setting, string name, string nameIndent, bool native)
           : base(Interface.Rules.Operands.OperandResultType.Vector, Interface.Rules.Operands.OperandType.VectorVariable, setting, name, nameIndent, native)
        {
            Vector = new VectorValueOperand();
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingVectorProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingVectorProperty(Setting setting, string name, bool native)
        : this(setting, name, string.Empty, native)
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
            // Only the vector's unit changes; the stored value strings are left as they are.
            Vector.SetUnit(unit);
        }

        /// <summary>
        ///     Resizes the vector with the specified size.
        /// </summary>
        /// <param name="count">The size.</param>
        /// <param name="value">The value to be set in the new allocated cells.</param>
        public void Resize(int count, string value)
        {
            // Cells added by growing the vector are filled with the given value.
            Vector.Resize(count, value);
        }

        /// <summary>
        ///     Sets the values of the vector with a bit string: "01110010001" means the vector will lets say 11 cells
        /// </summary>
        /// <param name="value">The bit array value: 1: set, 0: clear.</param>
        /// <returns><c>true</c> if success; <c>false</c> otherwise. On failure all values are set to 0.</returns>
        public bool SetValues(string value)
        {
            // One cell per character, so "0111" gives four cells; on failure every cell becomes 0.
            return Vector.SetValues(value);
        }

        /// <summary>
        ///     Sets the values of the vector.
        /// </summary>
        /// <param name="values">The values.</param>
        /// <returns><c>true</c> if success; <c>false</c> otherwise. On failure all values are set to 0.</returns>
        public bool SetValues(IEnumerable<string> values)
        {
            // On failure every cell is reset to 0 rather than left partly written.
            return Vector.SetValues(values);
        }

        /// <summary>
        ///     Sets the bit value at the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="bit">The bit.</param>
        /// <returns><c>true</c> if succeeded; <c>false</c> otherwise.</returns>
        public bool SetValueBit(int index, int bit)
        {
            // Unlike SetValue, the bit helpers and SetValues do not refresh the setting
            // properties.
            return Vector.SetValueBit(index, bit);
        }

        /// <summary>
        ///     Clears the bit value at the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="bit">The bit.</param>
        /// <returns><c>true</c> if succeeded; <c>false</c> otherwise.</returns>
        public bool ClearValueBit(int index, int bit)
        {
            return Vector.ClearValueBit(index, bit);
        }

        /// <summary>
        ///     Determines whether the specified bit is set.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="bit">The bit.</param>
        /// <returns><c>true</c> if the specified bit is set; otherwise, <c>false</c> .</returns>
        public bool TestValueBit(int index, int bit)
        {
            // Reads one bit of the cell at the given index without changing it.
            return Vector.TestValueBit(index, bit);
        }

        /// <summary>
        ///     Gets the strings values.
        /// </summary>
        /// <returns>The values.</returns>
        public IReadOnlyCollection<string> GetValues()
        {
            return Vector.GetValues();
        }

        /// <summary>
        ///     Gets the value of the vector at the specified <paramref name="index" />.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The read value.</returns>
        public string GetValue(int index)
        {
            return Vector.GetValue(index);
        }

        /// <summary>
        ///     Sets the value of the vector at the specified <paramref name="index" />.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="value">The value to be set.</param>
        /// <returns><c>true</c> if succeeded; <c>false</c> otherwise.</returns>
        public bool SetValue(int index, string value)
        {
            // The setting is refreshed even when the write fails.
            bool success = Vector.SetValue(index, value);

            UpdateSettingProperties();

            return success;
        }

        /// <summary>
        ///     Gets the value of the vector at the specified <paramref name="index"/> as an <see cref="int"/>.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The integer value.</returns>
        public int GetIntValue(int index)
        {
            return Vector.GetIntValue(index);
        }

        /// <summary>
        ///     Gets the value of the vector at the specified <paramref name="index" /> as an <see cref="uint" />.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The unsigned integer value.</returns>
        public uint GetUIntValue(int index)
        {
            return Vector.GetUIntValue(index);
        }

        /// <summary>
        ///     Gets the value of the vector at the specified <paramref name="index" /> as a <see cref="double" />.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The double value.</returns>
        public double GetDoubleValue(int index)
        {
            return Vector.GetDoubleValue(index);
        }

        /// <summary>
        ///     Determines whether the vector contains the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns><c>true</c> if the vector contains the specified value; otherwise, <c>false</c>.</returns>
        public bool Contains(string value)
        {
            // Matching is done by VectorValueOperand on the stored value strings.
            return Vector.Contains(value);
        }

        /// <summary>
        ///     Builds the value string from all stored values.
        /// </summary>
        /// <returns>The value string.</returns>
        protected override string GetValueString()
        {
            return Vector.GetValueString();
        }

        #endregion
    }

    #endregion
}
