/*
 * Kinds of location a source can be; None is zero, the default.
 */
namespace TORVATRA.Driver.Common
{
    public enum SourceTypeEnum
    {
        None,
        Folder,
        Ftp,
        Http,
        Https,
        Box
    };
}
