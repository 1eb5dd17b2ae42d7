namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio
{
    /// <summary>
    /// Defines the different type of objects that are accepted within an Xrio document.
    /// </summary>
    internal enum XrioDataType
    {
        /// <summary>
        /// The value types a parameter may declare in an XRIO document.
        /// </summary>
        String,
        Real,
        Integer,
        Enumeration,
        Boolean
    }
}
