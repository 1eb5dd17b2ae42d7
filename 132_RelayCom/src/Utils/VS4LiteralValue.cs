namespace RelayCom.Utils
{
    /// <summary>
    /// Kinds of literal rows in a view.
    /// </summary>
    public enum VS4LiteralValue
    {
        TEXT = 0,
        IF = 1,
        ENDIF = 2,
        TITLE = 3,
        CUSTOM_DEFINED_VALUES = 9
    }
}
