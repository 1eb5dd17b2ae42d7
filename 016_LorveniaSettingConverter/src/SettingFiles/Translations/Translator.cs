/*
 * Holds a process-wide set of translation exclusion tables and returns the one that matches a
 * device's family. Initialize runs under a lock and loads Exceptions.xml from the device-labels
 * directory on its first successful call, recording read failures in the shared Errors collection.
 * Each child element of the root Exceptions element becomes one table, keyed by the element name,
 * filled from its Item entries and their Label, Description and Enumeration flags. GetExclusions
 * returns null until a matching table has been loaded.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.SettingFiles;

namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public static class Translator
    {
        #region Public static methods

        public static bool Initialize(IConverterSettings settings)
        {
            lock (synchronizationObject)
            {
                // The flag is set before loading and then replaced by the load result. A failed
                // load leaves it false, so the next call clears Errors and tries again.
                if (Initialized == false)
                {
                    Initialized = true;
                    // Errors reflects only the latest initialization attempt.
                    Errors.ClearErrors();

                    if (settings.VelraBexInstalled == true)
                    {
                        // With no VelraBex installed, initialization succeeds with an empty
                        // exclusion table.
                        Initialized = LoadExclusions(Path.Combine(settings.VelraBexDeviceLabelsDir,
                            "Exceptions.xml"));
                    }
                }

                // Read inside the lock so concurrent callers see the finished result.
                return Initialized;
            }
        }

        public static ITranslationExclusions GetExclusions(IDevice device)
        {
            string tag = string.Empty;

            // P3 maps to "P3". P5 is split by IsP5Wave4 into "P5-old-dts" or "P5-new-dts". Other
            // families match no tag set here.
            switch (device.Family)
            {
                case "P3":
                    tag = "P3";
                    break;

                case "P5":
                    tag = (Device.IsP5Wave4(device) == false) ? "P5-old-dts" : "P5-new-dts";
                    break;
            }

            // When no table has the tag, exclusions is left null and null is returned.
            TranslationExclusions.TryGetValue(tag, out var exclusions);
            return exclusions;
        }

        #endregion

        #region Private static methods

        private static bool LoadExclusions(string filePath)
        {
            // Stays true when the file is missing, so initialization still succeeds with no
            // tables.
            bool result = true;

            // Create error collection
            var errors = new ErrorCollection();
            try
            {
                if (File.Exists(filePath))
                {
                    XDocument doc = XDocument.Load(filePath);

                    // Goto Exceptions element
                    XElement elExceptions = doc?.Element("Exceptions");

                    foreach (XElement el in elExceptions.Elements())
                    {
                        string tableId = el.Name.LocalName;

                        VampsetDictionaryExclusions curEclusions = new VampsetDictionaryExclusions(tableId);
                        foreach (XElement elParam in el.Elements("Item"))
                        {
                            // A missing Name, Label, Description or Enumeration attribute throws
                            // and fails the whole load. Tables added before that point remain.
                            string name = elParam.Attribute("Name").Value;

                            // "Yes" in any letter case counts as true. Any other text counts as
                            // false.
                            bool label = string.Compare(elParam.Attribute("Label").Value, "Yes",
                                             StringComparison.OrdinalIgnoreCase) == 0;
                            bool description = string.Compare(elParam.Attribute("Description").Value, "Yes",
                                                   StringComparison.OrdinalIgnoreCase) == 0;
                            bool enumeration = string.Compare(elParam.Attribute("Enumeration").Value, "Yes",
                                                   StringComparison.OrdinalIgnoreCase) == 0;
                            curEclusions.Add(name, label, description, enumeration);
                        }

                        // A repeated table element name makes Add throw, which also fails the
                        // load.
                        TranslationExclusions.Add(tableId, curEclusions);
                    }
                }
                else
                {
                    Loggers.Info(string.Format(Globals.ErrorMessageFormatProvider,
                        Resources.FileDoesNotExist, filePath));
                }
            }
            catch (Exception ex)
            {
                errors.AddException(
                    Resources.AnExceptionOccurredWhileReadingTheFile,
                    new object[] { filePath, ex.Message });
                result = false;
            }

            // Stage error collection
            Translator.Errors.AddErrors(errors);

            return result;
        }
        #endregion

        #region Fields
        private static readonly object synchronizationObject = new object();

        private static bool Initialized = false;

        /// <summary>
        /// Filled only by LoadExclusions while Initialize holds the lock.
        /// </summary>
        private static readonly Dictionary<string, ITranslationExclusions> TranslationExclusions =
            new Dictionary<string, ITranslationExclusions>();

        public static readonly IErrorCollection Errors = new ErrorCollection();

        #endregion
    }
}
