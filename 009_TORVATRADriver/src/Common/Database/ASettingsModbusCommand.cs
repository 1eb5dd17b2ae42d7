namespace TORVATRA.Driver.Common.Database
{
    /// <summary>
    /// A Service class
    /// </summary>
    public static class ASettingsModbusCommand
    {
        public const string DEVICE_ID_COLUMN = "DeviceId";
        public const string DEVICE_MODEL_NUMBER = "ModelNumber";

        /// <summary>
        /// The aliases must match the DEVICE_ID_COLUMN and DEVICE_MODEL_NUMBER column names that
        /// callers read.
        /// </summary>
        private const string SELECT_ALL_EQUIPENTS_QUERY = "SELECT EQUIPMENTS.Id AS DeviceId, EQUIPMENTS.Name AS ModelNumber FROM EQUIPMENTS;";

        /// <summary>
        /// Creates the select equipments.
        /// </summary>
        /// <param name="connection">The connection.</param>
        /// <returns>Returns the <code>OleDbDataAdapter</code>.</returns>
        public static OleDbDataAdapter CreateSelectEquipmentsAdapter(OleDbConnection connection)
        {
            return new OleDbDataAdapter(
                new OleDbCommand(SELECT_ALL_EQUIPENTS_QUERY, connection));
        }
    }
}
