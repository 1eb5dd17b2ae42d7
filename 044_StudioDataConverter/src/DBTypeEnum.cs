namespace Studio.Data.Converter
{
    /// <summary>
    /// DBTypeEnum is the enum of data type, it has four types: number,text,logical and date.
    /// </summary>
    public enum DBTypeEnum
    {
        /// <summary>
        /// Numeric type
        /// </summary>
        number,
        /// <summary>
        /// Character type
        /// </summary>
        text,
        /// <summary>
        /// Logical type
        /// </summary>
        logical,
        /// <summary>
        /// Date type
        /// </summary>
        date
    }
}
