namespace Lorvenia.SettingConverter.SettingFiles
{
    using Lorvenia.SettingConverter.Rules.Operands;
    using System.Collections.Generic;

    #region SettingMapProperty Class

    /// <summary>
    ///     Represent a setting map property.
    /// </summary>
    public class SettingMapProperty : SettingProperty, Interface.Rules.Operands.IMapOperand
    {
        #region Properties

        /// <summary>
        ///     Gets the map value of the property.
        /// </summary>
        /// <value>The map.</value>
        public MapValueOperand Map { get; protected set; }

        /// <summary>
        ///     Gets the values stored in the property.
        /// </summary>
        /// <value>The values stored in the property.</value>
        public Dictionary<string, string> Values => Map.Values;

        /// <summary>
        ///     Gets the unit of the property.
        /// </summary>
        /// <value>The unit.</value>
        public override Interface.Rules.Units.IUnit Unit => Map.Unit;

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingMapProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="nameIndent">The name indent.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingMapProperty(Setting setting, string name, string nameIndent, bool native)
            : base(Interface.Rules.Operands.OperandResultType.Map, Interface.Rules.Operands.OperandType.MapVariable, setting, name, nameIndent, native)
        {
            Map = new MapValueOperand();
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingMapProperty"/> class.
        /// </summary>
        /// <param name="setting">The setting to whom this property belong.</param>
        /// <param name="name">The name of the property.</param>
        /// <param name="native">true if the property is a native setting property; otherwise, false (= user defined).</param>
        public SettingMapProperty(Setting setting, string name, bool native)
            : this(setting, name, string.Empty, native)
        {
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Gets the value of the property associated to the <paramref name="key"/>.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>The value corresponding to the <paramref name="key"/>.</returns>
        public string GetValue(string key)
        {
            // The key is passed through to the map; what a missing key returns is decided by
            // MapValueOperand.
            return Map.GetValue(key);
        }

        /// <summary>
        ///     Sets the <paramref name="value"/> associated to the stored <paramref name="key"/>.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="value">The value to be set.</param>
        /// <returns><c>true</c> if both <paramref name="key"/> and <paramref name="value"/> could be added; otherwise, <c>false</c>.</returns>
        public bool SetValue(string key, string value)
        {
            // The setting is refreshed after every write, whether or not the key and value were
            // accepted.
            bool success = Map.SetValue(key, value);

            UpdateSettingProperties();

            return success;
        }

        /// <summary>
        ///     Gets the value of the property associated to the <paramref name="key" /> as an <see cref="int" />.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>The integer value of the scalar.</returns>
        public int GetIntValue(string key)
        {
            // Numeric reads convert the stored string for one key; conversion rules belong to
            // MapValueOperand.
            return Map.GetIntValue(key);
        }

        /// <summary>
        ///     Gets the value of the property associated to the <paramref name="key"/> as an <see cref="uint"/>.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>The unsigned integer value of the scalar.</returns>
        public uint GetUIntValue(string key)
        {
            return Map.GetUIntValue(key);
        }

        /// <summary>
        ///     Gets the value of the property associated to the <paramref name="key"/>as an <see cref="double"/>.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>The double value of the scalar.</returns>
        public double GetDoubleValue(string key)
        {
            return Map.GetDoubleValue(key);
        }

        /// <summary>
        ///     Gets the value string to be used in file output or for display.
        /// </summary>
        /// <returns>The value string.</returns>
        protected override string GetValueString()
        {
            // The whole map is rendered at once for file output or display.
            return Map.GetValueString();
        }

        #endregion
    }

    #endregion
}
