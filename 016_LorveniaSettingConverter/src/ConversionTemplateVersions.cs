/*
 * Builds two version-keyed lookup tables that are shared across the process. Schemas maps each
 * conversion template schema version to its XSD file, and Transformations maps a version to the
 * stylesheet paths listed for it. Initialize is the entry point: under a lock it clears the tables
 * and errors, loads the schemas and, only if that succeeds, loads the transformation list. All
 * methods report into one shared error collection, which is exposed through Errors. A failed run
 * leaves Initialized false, so the next call clears everything and tries again.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Tools;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Represents the list of conversion template versions and schema files.
    /// </summary>
    public static class ConversionTemplateVersions
    {
        #region Public members

        /// <summary>
        /// Gets the current version of conversion template schema file.
        /// </summary>
        public static Version CurrentVersion;

        /// <summary>
        /// Gets the errors of this instance.
        /// </summary>
        public static IErrorCollection Errors { get { return InternalErrors; } }

        /// <summary>
        /// Initializes this class.
        /// </summary>
        /// <param name="settings">A IConverterSettings interface.</param>
        /// <returns>True if this instance is successfully initialized.</returns>
        public static bool Initialize(IConverterSettings settings)
        {
            // The lock makes concurrent first calls load only once; later calls return the stored
            // result without reloading.
            lock (SynchronizationObject)
            {
                if (!Initialized)
                {
                    // Errors and tables are emptied before each attempt, so a retry after a
                    // failure neither keeps stale messages nor hits duplicate keys.
                    InternalErrors.ClearErrors();
                    Clear();
                    // Because of &&, the transformations file is read only when the schemas loaded
                    // successfully.
                    Initialized = LoadSchemas(settings.ConversionTemplateSchemasDir, settings.ConversionTemplateSchemaFilePath) &&
                                  LoadTransformationInfo(settings.ConversionTemplateTransformationsDir,
                            settings.ConversionTemplateTransformationsFilePath,
                            settings.ConversionTemplateTransformationsSchemaFilePath);
                }
                return Initialized;
            }
        }
        #endregion

        #region Private methods

        private static void Clear()
        {
            // new Version() is 0.0; LoadSchemas then replaces it with the main schema's version,
            // or with null if that cannot be read.
            CurrentVersion = new Version();
            Schemas.Clear();
            Transformations.Clear();
        }

        private static bool LoadSchemas(string schemasDir, string schemaFilePath)
        {
            Loggers.MethodStartedDebug(nameof(ConversionTemplateVersions), nameof(LoadSchemas));
            var stopWatch = new Stopwatch();
            stopWatch.Start();
            var result = true;
            // The main schema file's version becomes CurrentVersion and is registered first. If it
            // cannot be read, the directory scan below is skipped.
            CurrentVersion = GetSchemaVersion(schemaFilePath);
            if (CurrentVersion != null)
            {
                Schemas.Add(CurrentVersion, schemaFilePath);
            }
            else
            {
                InternalErrors.AddError(Resources.ConversionTemplateSchemaErrorVersionIsUndefined);
                result = false;
            }
            if (result)
            {
                try
                {
                    // Scans the directory and all its subdirectories for versioned schema files. A
                    // version already present, including the main schema's own, is an error, but
                    // the scan goes on so every problem is reported. Files without a readable
                    // version are reported too. A missing or unreadable directory surfaces as an
                    // exception and is caught below.
                    foreach (var filePath in Directory.GetFiles(schemasDir, "ConversionTemplate_V*.xsd", SearchOption.AllDirectories))
                    {
                        var version = GetSchemaVersion(filePath);
                        if (version != null)
                        {
                            if (!Schemas.ContainsKey(version))
                            {
                                Schemas.Add(version, filePath);
                            }
                            else
                            {
                                InternalErrors.AddError(Resources.ConversionTemplateSchemaErrorVersionAlreadyExists, filePath, version.ToString());
                                result = false;
                            }
                        }
                        else
                        {
                            InternalErrors.AddError(Resources.ConversionTemplateSchemaErrorVersionIsUndefined, filePath);
                            result = false;
                        }
                    }
                }
                catch (Exception e)
                {
                    InternalErrors.AddException(Resources.AnExceptionOccurredWhileReadingTheDirectory, schemasDir, e.Message);
                    result = false;
                }
            }
            stopWatch.Stop();
            Loggers.MethodErrorsDebug(nameof(ConversionTemplateVersions), nameof(LoadSchemas), InternalErrors);
            Loggers.MethodCompletedDebug(nameof(ConversionTemplateVersions), nameof(LoadSchemas), result);
            Loggers.MethodExecutionTimeDebug(nameof(ConversionTemplateVersions), nameof(LoadSchemas), stopWatch.Elapsed);
            return result;
        }

        private static Version GetSchemaVersion(string filePath)
        {
            Loggers.MethodStartedDebug(nameof(ConversionTemplateVersions), nameof(GetSchemaVersion));
            Loggers.MethodArgumentDebug(nameof(ConversionTemplateVersions), nameof(GetSchemaVersion), nameof(filePath), filePath);
            // Stays null when the file cannot be read, has no XSD schema element, or its schema
            // element has no version attribute. Only the first case records an error here; the
            // callers record the others.
            Version result = null;
            try
            {
                XNamespace ns = "http://www.w3.org/2001/XMLSchema";
                using (var reader = XmlReader.Create(filePath))
                {
                    // ReadToFollowing stops at the first element named schema in the XML Schema
                    // namespace, so only that element's version attribute is read, without
                    // building a whole document.
                    if (reader.ReadToFollowing("schema", ns.NamespaceName))
                    {
                        var versionString = reader.GetAttribute("version");
                        if (versionString != null)
                            result = VersionHelper.Parse(versionString);
                    }
                }
            }
            catch (Exception e)
            {
                InternalErrors.AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, e.Message);
            }
            Loggers.Info(Resources.ConversionTemplateSchemaProperty, Resources.PropertyFilePath, filePath);
            Loggers.Info(Resources.ConversionTemplateSchemaProperty, Resources.PropertySchemaVersion, result?.ToString() ?? string.Empty);
            Loggers.MethodErrorsDebug(nameof(ConversionTemplateVersions), nameof(GetSchemaVersion), InternalErrors);
            Loggers.MethodCompletedDebug(nameof(ConversionTemplateVersions), nameof(GetSchemaVersion), (IErrorCollection)InternalErrors);
            return result;
        }

        private static bool LoadTransformationInfo(string transformationsDir, string transformationsFilePath, string transformationsSchemaFilePath)
        {
            Loggers.MethodStartedDebug(nameof(ConversionTemplateVersions), nameof(LoadTransformationInfo));
            var stopWatch = new Stopwatch();
            stopWatch.Start();
            var result = true;
            try
            {
                XNamespace ns = "http://www.zallanex-electric.com/LORVENIA/SettingConverter/ConversionTemplate/Transformations";
                var schemaSet = new XmlSchemaSet();
                // The transformations file is validated against its schema while it is read.
                // Validation problems do not throw; they go to ValidationEventHandler, which adds
                // them to the shared errors.
                schemaSet.Add(ns.NamespaceName, transformationsSchemaFilePath);
                XDocument transformationsDocument;
                using (var reader = XmlValidatedReader.GetReader(transformationsFilePath, schemaSet, ValidationEventHandler))
                {
                    transformationsDocument = XDocument.Load(reader);
                }
                // Success means no error has been collected so far, which includes every
                // validation message raised during the load above.
                result = InternalErrors.Errors.Count == 0;
                if (result)
                {
                    // A missing template, transformations or version element causes a null
                    // reference, and a repeated version makes Dictionary.Add throw. Both cases
                    // land in the catch below and fail the load.
                    foreach (var transformation in transformationsDocument.Element(ns + "template").Element(ns + "transformations").Elements(ns + "transformation"))
                    {
                        var version = VersionHelper.Parse(transformation.Element(ns + "version").Value);
                        // Each stylesheet name is resolved against the transformations directory.
                        // The result is a deferred query, so the paths are recomputed each time it
                        // is enumerated, including by later users of Transformations.
                        var stylesheetsList = transformation.Elements(ns + "stylesheet").Select(x => x.Value).Select(x => Path.Combine(transformationsDir, x));
                        // A version is registered only when all its stylesheets exist. Otherwise
                        // each missing path is recorded and the version is left out, while result
                        // keeps its current value.
                        if (stylesheetsList.All(x => File.Exists(x)))
                        {
                            Transformations.Add(version, stylesheetsList);
                        }
                        else
                        {
                            foreach (var item in stylesheetsList.Where(x => !File.Exists(x)))
                            {
                                InternalErrors.AddError(Resources.FileDoesNotExist, item);
                            }
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                InternalErrors.AddException(Resources.AnExceptionOccurredWhileReadingTheFile, transformationsFilePath, exception.Message);
                result = false;
            }
            stopWatch.Stop();
            Loggers.MethodErrorsDebug(nameof(ConversionTemplateVersions), nameof(LoadTransformationInfo), InternalErrors);
            Loggers.MethodCompletedDebug(nameof(ConversionTemplateVersions), nameof(LoadTransformationInfo), result);
            Loggers.MethodExecutionTimeDebug(nameof(ConversionTemplateVersions), nameof(LoadTransformationInfo), stopWatch.Elapsed);
            return result;
        }

        private static void ValidationEventHandler(object sender, ValidationEventArgs e)
        {
            // Every validation message becomes an error entry, whatever its severity.
            InternalErrors.AddError(e.Message);
        }
        #endregion

        #region Private constants and fields

        /// <summary>
        /// Guards Initialize so that checking Initialized and loading happen as one step.
        /// </summary>
        private static readonly object SynchronizationObject = new object();

        /// <summary>
        /// Set only from the outcome of a full load; it stays false after a failure so the next
        /// Initialize call retries.
        /// </summary>
        private static bool Initialized = false;

        /// <summary>
        /// Shared by every method of the class and cleared at the start of each Initialize attempt.
        /// </summary>
        private static readonly ErrorCollection InternalErrors = new ErrorCollection();

        /// <summary>
        /// Gets the list of known conversion template schema files.
        /// </summary>
        public static readonly Dictionary<Version, string> Schemas = new Dictionary<Version, string>();

        /// <summary>
        /// Gets the list of known conversion template transformations.
        /// </summary>
        public static readonly Dictionary<Version, IEnumerable<string>> Transformations = new Dictionary<Version, IEnumerable<string>>();
        #endregion
    }
}
