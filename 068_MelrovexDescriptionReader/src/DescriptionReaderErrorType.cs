namespace Melrovex.DescriptionReader
{
    public enum DescriptionReaderErrorType
    {
        InvalidOperation,
        XmlError,
        GenralError,
        /// <summary>
        /// None is the last member, not zero, so a default-initialized LastError reads as
        /// InvalidOperation until a method sets it.
        /// </summary>
        None
    }
}
