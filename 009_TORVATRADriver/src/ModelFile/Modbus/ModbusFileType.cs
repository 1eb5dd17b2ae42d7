namespace TORVATRA.Driver.ModelFile.Modbus
{
    /// <summary>
    /// ModbusFileType emueration, whic contains the Modbus file types
    /// </summary>
    public enum ModbusFileType
    {
        /// <summary>
        /// Unknown file type
        /// </summary>
        Unknown,
        /// <summary>
        /// Modbus data file type
        /// </summary>
        Data,
        /// <summary>
        /// Modbus Set file type
        /// </summary>
        Set,
        /// <summary>
        /// ModbusASettings file type
        /// </summary>
        ASettings,
        /// <summary>
        /// ModbusService file type
        /// </summary>
        Service
    }
}
