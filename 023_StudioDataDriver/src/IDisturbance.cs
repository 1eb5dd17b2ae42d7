namespace Studio.Data.Driver
{
	using System.Diagnostics.CodeAnalysis;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Interface that describes a Disturbance file type
    /// </summary>
    public interface IDisturbance
    {
        #region Interface

        /// <summary>
        /// Public interface member to hold the CB index.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId="Operation", Justification="Name fits to class usage.")]
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId="int", Justification="Maintaining the type")]
        int Idx { get; set; }
        
        /// <summary>
        /// Public interface member to retrieve the COMTRADE ID
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "Maintaining the type")]
        [SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays", Justification = "Interfaces cannot return other types that classes.")]
        int ID { get; set; }

        /// <summary>
        /// Public inteface member to retrieve the COMTRADE Title
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId="Operation", Justification=""), 
        SuppressMessage("Microsoft.Naming", "CA1713:EventsShouldHaveBeforeOrAfterPrefix", Justification="Public member of the framework.")]
        string Title { get; set; }

        /// <summary>
        /// Returns the state of the Communications State Machine
        /// </summary>
        ushort Status { get; }
        
        /// <summary>
        /// Identifies whether the disturbance file is compressed or not
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays", Justification = "Interfaces cannot return other types that classes.")]
        bool IsCompressed { [return: MarshalAs(UnmanagedType.U1)] get; }

        #endregion Interface
    }
}
