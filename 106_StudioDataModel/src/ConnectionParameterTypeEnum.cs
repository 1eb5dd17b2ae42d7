namespace Studio.Data.Model
{
	/// <summary>
	/// Values are separate bits, so several kinds can be combined in one value.
	/// </summary>
	public enum ConnectionParameterTypeEnum
	{
		None = 0x00,						// Dieser Parameter ist nicht in der Connection Params enthalten

		Setable = 0x01,					// Connectionparameter wird im Schema definiert
		SetableFixed = 0x02,		// Connectionparameter wird im Schema definiert, ist fix und kann nicht verändert werden
		Editable = 0x04,				// Geräteparameter wird im Boot definiert
		EditableFixed = 0x08,		// Geräteparameter wird im Boot definiert, ist fix und kann nicht verändert werden
		QEditable = 0x10,				// Queryparameter wird im Boot definiert
		QEditableFixed = 0x20,	// Queryparameter wird im Boot definiert, ist fixund kann nicht verändert werden


		Normal = 0x40,					// Normale Connectionparameter
		/// <summary>
		/// Normal and Fixed use the upper bits, apart from the schema, boot and query bits.
		/// </summary>
		Fixed = 0x80,		// Nur im Studio änderbar

	}
}
