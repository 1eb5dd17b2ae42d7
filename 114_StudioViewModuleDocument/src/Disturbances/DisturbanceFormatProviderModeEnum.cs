
namespace Studio.View.Module.Document.Disturbances
{
    /// <summary>
    /// NotSet is the default value, so a provider whose mode was never assigned reports NotSet.
    /// </summary>
    public enum DisturbanceFormatProviderModeEnum
    {
        NotSet,
        Compressed,
        UnCompressed,
        InternalModule,
        // The IEC 103 records: every format can be read and written, whatever the record's compression
        READ_WRITE
    }

}
