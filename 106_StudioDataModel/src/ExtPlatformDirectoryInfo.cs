/*
 * Sealed holder describing one remote entry by name, path and type, with size and time kept as
 * text and IsFile marking files.
 */
namespace Studio.Data.Model
{
    public sealed class ExtPlatformDirectoryInfo
    {
        #region Public properties

        public string Name { get; set; }

        public string Size { get; set; }

        public string Type { get; set; }

        public string Time { get; set; }

        public string RemotePath { get; set; }

        public bool IsFile { get; set; }
        #endregion
    }
}
