/*
 * Sealed holder for a file's name, date and time, all kept as plain strings.
 */
namespace Studio.Data.Model
{
    public sealed class S30FileInfo
    {
        #region Public Properties

        public string Name { get; set; }

        public string Date { get; set; }

        public string Time { get; set; }
        #endregion
    }
}
