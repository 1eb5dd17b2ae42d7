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
        None,

        // The names the data-model driver reads for the same outcomes: content errors are XmlError,
        // unreadable or missing files GenralError, an empty folder XmlError.
        NoError = None,
        ContentError = XmlError,
        ReadError = XmlError,
        SchemaError = XmlError,
        NoDataInFile = XmlError,
        MissingCompulsoryField = XmlError,
        WrongCompulsoryField = XmlError,
        FileNotFound = GenralError,
        FileNotExist = GenralError,
        CannotAccessToFile = GenralError,
        FolderIsEmpty = XmlError
    }
}
