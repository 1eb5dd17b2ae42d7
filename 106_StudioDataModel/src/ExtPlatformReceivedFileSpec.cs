/*
 * Sealed holder pairing a local path with a flag marking data model files.
 */
namespace Studio.Data.Model
{
    public sealed class ExtPlatformReceivedFileSpec
    {
        public bool IsDatamodel { get; set; }

        public string LocalPath { get; set; }
    }
}
