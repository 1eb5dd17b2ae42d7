using System.Data;

namespace TORVATRA.Driver.Common.Database
{
    /// <summary>
    /// A Service class
    /// </summary>
    public static class ModbusMdbFileCommand
    {
        public const string DEVICE_ID_COLUMN = "DeviceId";
        
        public const string EQUIPMENT_TABLE = "EQUIPMENT";

        /// <summary>
        /// The table name here must match EQUIPMENT_TABLE, which is checked before querying.
        /// </summary>
        private const string SELECT_ALL_EQUIPENTS_QUERY = "SELECT EQUIPMENT.Id AS DeviceId FROM EQUIPMENT;";
        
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

        /// <summary>
        /// Checks if the equipment table exist in connection
        /// </summary>
        /// <param name="connection">the connection</param>
        /// <returns>Returns true if exist</returns>
        public static bool CheckIfEquipmentTableExist(OleDbConnection connection)
        {
            return CheckIfTableExist(connection, EQUIPMENT_TABLE);
        }

        /// <summary>
        /// Checks if the specified table exist in connection
        /// </summary>
        /// <param name="connection">the connection</param>
        /// <param name="tableName">name of the table</param>
        /// <returns>Returns true if exist</returns>
        public static bool CheckIfTableExist(OleDbConnection connection, string tableName)
        {
            // The restriction array is catalog, schema, table name and table type, so only user
            // tables with this exact name count and views do not.
            DataTable schema = connection.GetSchema("Tables", new string[] { null, null, tableName, "TABLE" });
            return schema.Rows.Count > 0;
        }
    }
}
