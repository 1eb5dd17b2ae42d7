using System;

namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// P20 specific constants.
    /// </summary>
    internal static class P20Consts
    {
        /// <summary>
        /// General id prefix: "<c>Px20</c>".
        /// </summary>
        public const string SettingIdPrefix = @"Px20";

        /// <summary>
        /// Product: "<c>Px20</c>".
        /// </summary>
        public const string Product = @"Px20";

        #region XML element and attributes

        /// <summary>
        /// Schema element name: "<c>Device</c>".
        /// </summary>
        public const string DeviceElement = "Device";

        /// <summary>
        /// Schema element name: "<c>ModelNumber</c>".
        /// </summary>
        public const string DeviceModelNumberElement = "ModelNumber";

        /// <summary>
        /// Schema element name: "<c>Protocol</c>".
        /// </summary>
        public const string DeviceProtocolElement = "Protocol";

        /// <summary>
        /// Schema element name: "<c>MODBUS</c>".
        /// </summary>
        public const string DeviceProtocolElementValue = "MODBUS";

        /// <summary>
        /// Schema element name: "<c>Settings</c>".
        /// </summary>
        public const string SettingsElement = "Settings";

        /// <summary>
        /// Schema element name: "<c>Group</c>".
        /// </summary>
        public const string GroupElement = "Group";

        /// <summary>
        /// Schema attribute name: "<c>Name</c>".
        /// </summary>
        public const string GroupNameAttribute = "Name";

        /// <summary>
        /// Schema element name: "<c>Parameter</c>".
        /// </summary>
        public const string ParameterElement = "Parameter";

        /// <summary>
        /// Schema attribute name: "<c>Name</c>".
        /// </summary>
        public const string ParameterNameAttribute = "Name";

        /// <summary>
        /// Schema attribute name: "<c>Type</c>".
        /// </summary>
        public const string ParameterTypeAttribute = "Type";

        /// <summary>
        /// Schema attribute name: "<c>IsHidden</c>".
        /// </summary>
        public const string ParameterIsHiddenAttribute = "IsHidden";

        /// <summary>
        /// Schema element name: "<c>Column</c>".
        /// </summary>
        public const string ParameterColumnElement = "Column";

        /// <summary>
        /// Schema element name: "<c>Row</c>".
        /// </summary>
        public const string ParameterRowElement = "Row";

        /// <summary>
        /// Schema element name: "<c>ValuePresentation</c>".
        /// </summary>
        public const string ParameterValuePresentationElement = "ValuePresentation";

        /// <summary>
        /// Schema element name: "<c>Value</c>".
        /// </summary>
        public const string ParameterValueElement = "Value";

        /// <summary>
        /// Schema element name: "<c>ValueItem</c>".
        /// </summary>
        public const string ParameterValueItemElement = "ValueItem";

        /// <summary>
        /// Schema element name: "<c>Min</c>".
        /// </summary>
        public const string ParameterMinElement = "Min";

        /// <summary>
        /// Schema element name: "<c>Max</c>".
        /// </summary>
        public const string ParameterMaxElement = "Max";

        /// <summary>
        /// Schema element name: "<c>Step</c>".
        /// </summary>
        public const string ParameterStepElement = "Step";

        /// <summary>
        /// Schema element name: "<c>Unit</c>".
        /// </summary>
        public const string ParameterUnitElement = "Unit";

        /// <summary>
        /// Schema element name: "<c>Item</c>".
        /// </summary>
        public const string ParameterItemElement = "Item";

        /// <summary>
        /// Schema attribute name: "<c>Index</c>".
        /// </summary>
        public const string ParameterItemIndexAttribute = "Index";

        /// <summary>
        /// Schema attribute name: "<c>Name</c>".
        /// </summary>
        public const string ParameterItemNameAttribute = "Name";

        /// <summary>
        /// Parameter type "<c>text</c>".
        /// </summary>
        public const string ParameterTypeText = @"text";

        /// <summary>
        /// Parameter type "<c>analogueInteger</c>".
        /// </summary>
        public const string ParameterTypeAnalogueInteger = @"analogueInteger";

        /// <summary>
        /// Parameter type "<c>analogueFloatingPoint</c>".
        /// </summary>
        public const string ParameterTypeAnalogueFloatingPoint = @"analogueFloatingPoint";

        /// <summary>
        /// Parameter type "<c>selectionTable</c>".
        /// </summary>
        public const string ParameterTypeSelectionTable = @"selectionTable";

        /// <summary>
        /// Parameter type "<c>binaryFlags</c>".
        /// </summary>
        public const string ParameterTypeBinaryFlags = @"binaryFlags";

        #endregion XML element and attributes
    }
}
