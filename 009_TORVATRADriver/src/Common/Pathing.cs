using System;
using System.Globalization;
using System.IO;

namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// Kinds and forms of the source paths: URLs, local folders and UNC shares.
    /// </summary>
    public static class Pathing
    {
        /// <summary>
        /// The kind of source a path names, by its scheme; anything without one is a folder.
        /// </summary>
        public static SourceTypeEnum GetSourceType(string path)
        {
            CompareInfo cmp = CultureInfo.InvariantCulture.CompareInfo;
            if (cmp.IsPrefix(path, "ftp://", CompareOptions.IgnoreCase))
                return SourceTypeEnum.Ftp;
            if (cmp.IsPrefix(path, "http://", CompareOptions.IgnoreCase))
                return SourceTypeEnum.Http;
            if (cmp.IsPrefix(path, "https://", CompareOptions.IgnoreCase))
                return SourceTypeEnum.Https;
            if (cmp.IsPrefix(path, "box://", CompareOptions.IgnoreCase))
                return SourceTypeEnum.Box;
            return SourceTypeEnum.Folder;
        }

        /// <summary>
        /// True for a UNC path (\\server\share\...).
        /// </summary>
        public static bool CheckIfRemotePath(string path)
        {
            return !string.IsNullOrEmpty(path) && path.StartsWith(@"\\", StringComparison.Ordinal);
        }

        /// <summary>
        /// The share a UNC path lies on: \\server\share\models\v2 gives \\server\share.
        /// </summary>
        public static string GetRootUNCPath(string path)
        {
            if (!CheckIfRemotePath(path))
                return path;

            string[] parts = path.Substring(2).Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries);
            return parts.Length < 2 ? path : string.Format(@"\\{0}\{1}", parts[0], parts[1]);
        }

        /// <summary>
        /// The UNC form of a path on a mapped network drive; other paths as they are.
        /// </summary>
        public static string GetUNCPath(string path)
        {
            if (string.IsNullOrEmpty(path) || GetSourceType(path) != SourceTypeEnum.Folder || path.Length < 2 || path[1] != ':')
                return path;

            string share = PinvokeWindowsNetworking.GetMappedShare(path.Substring(0, 2));
            return string.IsNullOrEmpty(share) ? path : share + path.Substring(2);
        }
    }
}
