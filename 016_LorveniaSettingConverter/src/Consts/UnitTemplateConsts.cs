/*
 * XML names for unit template files, laid out like the setting template constants with their own
 * namespace and schema path. A units list holds unit elements, each with a symbol, base-unit
 * children and an allowsPrefix flag.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Consts
{
    public static class UnitTemplateConsts
    {
        #region TEMPLATE FILE - XML ELEMENTS AND ATTRIBUTES
        public const string TargetNamespace = "http://www.vendor.example/LORVENIA/SettingConverter/Units";

        public const string XmlSchemaInstancePrefix = "xsi";
        public const string XmlSchemaInstanceNamespace = "http://www.w3.org/2001/XMLSchema-instance";
        public const string XmlSchemaLocationPrefix = "schemaLocation";
        /// <summary>
        /// Verbatim string, so the backslash is a literal Windows-style path separator.
        /// </summary>
        public const string XmlSchemaLocation = @"Schemas\Units.xsd";

        public const string TemplateElement = "template";

        public const string UnitsElement = "units";
        public const string UnitElement = "unit";
        public const string UnitSymbolElement = "symbol";
        /// <summary>
        /// The base unit's children are symbol, symbolHash and power, and its "symbol" reuses the
        /// unit's own symbol name, so the two differ only by parent.
        /// </summary>
        public const string UnitBaseUnitElement = "baseUnit";
        public const string UnitBaseUnitSymbolElement = "symbol";
        public const string UnitBaseUnitSymbolHashElement = "symbolHash";
        public const string UnitBaseUnitPowerElement = "power";
        public const string UnitAllowsPrefixElement = "allowsPrefix";
        #endregion
    }
}
