namespace Studio.Data.Facade.Settings.Export.XmlBased.Xml
{
	/// <summary>
	/// Defines the different type of markup that are used within an XML document.
	/// </summary>
    internal enum XmlMarkupType
    {
        /// <summary>
        /// Each member names an element or attribute of the exported XML. Members are grouped by
        /// the settings version that introduced them, and renaming a member changes the format.
        /// </summary>
        XmlSet,
        XmlSchemaNamespace,

        Version,

        #region Program contents

		// Program contents
		Device,
		/// <summary>
		/// Members from here to Protocol describe the device the settings belong to.
		/// </summary>
		Type,
		ModelNumber,
		DataModel,
		Protocol,

		#endregion

		#region Settings version 4.09.2 - 8.0.0

		// Settings contents until 8.0.0
		Settings,
		/// <summary>
		/// These flags record which kinds of parameters the export includes and how addresses are
		/// written.
		/// </summary>
		IncludedReadonly,
		IncludedHidden,
		HexadecimalAddressFormat,

		Group,
		Name,

		Parameter,
		Column,
		Row,
		ValuePresentation,
		Value,
		Min,
		Max,
		Step,
		
		Unit,
		Items,
		Item,
		Index,
		Visible,
		ValueItems,
		ValueItem,
		Operator,
		Class,
		State,
		IsReadonly,
		IsHidden,
		DefaultValue,
		Id,
		RefId,

		#endregion

		#region Settings version > 8.11.0

		// Settings contents from 8.12
		Templates,
		/// <summary>
		/// These template members appear only in settings from 8.12 onwards, so older documents do
		/// not contain them.
		/// </summary>
		ItemsTemplates,
		ItemsConfigTableTemplate,

		#endregion
    }
}
