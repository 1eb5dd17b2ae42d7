namespace Studio.Data.Driver
{
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Interface to the 61850 Specific result translator.
    /// </summary>
    [SuppressMessage("Microsoft.NamingConventions", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Operation", Justification = "Name fits to class usage.")]
    public interface IIEC61850OperationResultTranslator
    {
        #region Interface

        /// <summary>
        /// Translate result code into IEC61850OperationResult.
        /// </summary>
        /// <param name="code">Result code.</param>
        [SuppressMessage("Microsoft.NamingConventions", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "too risky to change the public interface")]
        IEC61850OperationResult TranslateResultCode(int code);

        #endregion Interface
    }
}
