/*
 * Finds and loads font files. One member builds a path inside the system Fonts folder, and the
 * other reads a font file's bytes, by default from a Fonts folder next to the entry assembly.
 * LoadFontData checks existence and readability through FileHelper.CanReadFile, then reads the
 * whole file, logging and returning null on any failure.
 */
using System;
using System.IO;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;

namespace VelraBex.Common.Common.Utils
{
    public static class FontHelper
    {
        public const string ArialUnicodeMSFileName = "arialunicodems.ttf";
        public const string ArialUnicodeMSBoldFileName = "arialunicodems_bold.ttf";

        public static string GetFontAbsolutePath(string fileName)
        {
            // The name is only appended to the system Fonts folder; whether the file exists is not
            // checked.
            var fontsPath = Environment.GetFolderPath(Environment.SpecialFolder.Fonts);
            return Path.Combine(fontsPath, fileName);
        }

        public static byte[] LoadFontData(string name, string pathUri = null)
        {
            byte[] result = null;
            var assembly = IoC.EntryAssembly;
            var path = string.Empty;
            // Without pathUri the file is looked up as the entry assembly folder, then Fonts, then
            // name; CodeBase is a URI, so its path is unescaped (%20 becomes a space) first. With
            // pathUri that full path is used and name only appears in logs.
            if (string.IsNullOrWhiteSpace(pathUri))
            {
                var uri = new UriBuilder(assembly.CodeBase);
                path = Path.Combine(Path.GetDirectoryName(Uri.UnescapeDataString(uri.Path)), "Fonts", name);
            }
            else
            {
                path = pathUri;
            }

            if (!File.Exists(path) || !FileHelper.CanReadFile(path))
            {
                EPLogger.Current.Warn(LogPrefix.ET, "FontHelper.LoadFontData  File with '" + name + "' font does not exists!",
                    null, name, pathUri);
                return null;
            }

            try
            {
                using (var stream = File.OpenRead(path))
                {
                    int length = (int)stream.Length;
                    byte[] data = new byte[length];
                    int offset = 0;
                    // Read may return fewer bytes than asked, so the loop advances until the
                    // file's length is filled; if the stream ends early, the tail of data stays
                    // zero.
                    while (length > 0)
                    {
                        int read = stream.Read(data, offset, length);
                        if (read == 0)
                        {
                            break;
                        }

                        offset += read;
                        length -= read;
                    }

                    result = data;
                }
            }
            catch (Exception ex)
            {
                EPLogger.Current.Error(LogPrefix.ET, $"FontHelper.LoadFontData  Font '{name}' could not be read from external file!", ex, name, pathUri);
            }

            return result;
        }
    }
}
