/*
 * Declares three int-backed options for a file-name format setting.
 */
namespace Studio.Settings
{
    public enum ComtradeFileNameFormat : int
    {
        /// <summary>
        /// Values are implicit (0, 1, 2 in order), so reordering members changes them.
        /// </summary>
        DDMMYY,
        YYMMDD,
        YYYYMMDD
    }
}
