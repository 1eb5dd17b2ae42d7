/*
 * Checks whether a file is a Sepam text setting file by its extension and first line, and, after
 * the shared Sepam parsing, sets the device model from the file extension. IsValid is a static
 * check that needs no instance. LoadSettingsInternally leaves all line parsing to SepamFile and
 * only sets Device when that parsing reports success.
 */
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class S40File : SepamFile
    {
        /// <summary>
        /// Lookup table for the file extension, matched without the leading dot and ignoring case.
        /// </summary>
        private static readonly string[] Models = { "Reserved", "S40", "S41", "S42", "S43", "S44", "T40", "T42", "M40", "M41", "G40", "S50", "S51", "S52", "S53", "S54", "T50", "T52" };

        public S40File(string filePath)
			: base(filePath)
		{
        }

        public static bool IsValid(string filePath, ErrorCollection errors)
        {
            // A ".rpg" extension, in any case, rejects the file at once; every other extension
            // goes on to the content check.
            var isValidFile = string.Compare(Path.GetExtension(filePath), ".rpg", StringComparison.OrdinalIgnoreCase) != 0;
            if (isValidFile)
            {
                try
                {
                    using (var streamReader = new StreamReader(filePath, Encoding.UTF8))
                    {
                        // An empty file or a blank first line leaves the result true, so only a
                        // non-blank first line is tested against the bracketed-header pattern.
                        if (streamReader.Peek() != -1)
                        {
                            var line = streamReader.ReadLine();
                            if (!string.IsNullOrEmpty(line.Trim()))
                            {
                                isValidFile = Regex.Match(line, @"^\[(.*)\]$", RegexOptions.CultureInvariant).Groups.Count > 1;
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    // Read failures are recorded in the caller's error collection and turn into a
                    // false result instead of propagating.
                    errors.AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, e.Message);
                    isValidFile = false;
                }
            }

            if (isValidFile)
            {
                Loggers.Info(Resources.FileIsAValidFile, filePath, Resources.S40FileType);
            }

            return isValidFile;
        }

        protected override bool LoadSettingsInternally()
        {
            var result = base.LoadSettingsInternally();
            if (result)
            {
                var extension = Path.GetExtension(FilePath);
                if (!string.IsNullOrEmpty(extension))
                {
                    // Substring(1) drops the dot, so "setup.s42" gives "s42", which matches "S42".
                    // An extension not in Models leaves Device as it was.
                    extension = extension.Substring(1);
                    var model = Models.FirstOrDefault(x => string.Compare(x, extension, StringComparison.OrdinalIgnoreCase) == 0);
                    if (model != null)
                    {
                        Device = new Device(model);
                    }
                }
            }

            return result;
        }
    }
}
