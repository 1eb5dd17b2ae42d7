/*
 * Installs and serializes Courier data model files. CreateCourierFile maps a three-letter type
 * code to the matching subclass, and ReadXml and ReadHeader fill in the metadata. Install then
 * moves the file from its current InstallPath to a place under the data models root read from the
 * local machine registry, chosen from its FileSource. WriteXml emits an element named after the
 * subclass with only the fields that carry a value, and ReadXml reads the child elements from Lang
 * to NonReplaceable in the order WriteXml writes them. The registry root is looked up lazily and
 * cached in a static field shared by every instance.
 */
using System;
using System.Xml.Serialization;
using System.Xml;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using Melrovex.Common;
using System.Globalization;
using Microsoft.Win32;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Abstract;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.Courier
{
    /// <summary>
    /// Represent Courier data model file.
    /// </summary>
    [Serializable]
    public abstract class AbstractCourierModelFile : AbstractModelFile
    {
        /// <summary>
        /// Static cache of the registry data models root, shared by all instances; an empty result
        /// is not kept, so the next call queries the registry again.
        /// </summary>
        private static string mStartDestinationPath;
        private CourierHeader mHeader;

        /// <summary>
        /// Header.
        /// </summary>
        public CourierHeader Header
        {
            get
            {
                return mHeader;
            }
            set
            {
                mHeader = value;
            }
        }

        #region IModelFile Members

        /// <summary>
        /// Install file.
        /// </summary>
        public override void Install()
        {
            // A missing or empty registry value stops the install with
            // DataModelPathRegistryNotFound before any file is touched.
            string destinationPath = GetDestinationPath();
            if (string.IsNullOrEmpty(destinationPath))
                throw new DataModelPathRegistryNotFound(@"Unable to find data models destination folder.");

            // The target is the registry root joined with FileSource after
            // Supplier.RemoveBrandDirecory strips its brand directory.
            string rootCoutierPath = Supplier.RemoveBrandDirecory(FileSource);
            destinationPath = Path.Combine(destinationPath, rootCoutierPath);

            // The source is the file's current InstallPath, which is updated only if the move
            // succeeds.
            InstallOneFile(InstallPath, destinationPath);
        }

        /// <summary>
        /// Gets the install folder.
        /// </summary>
        /// <param name="modelFile">The model file.</param>
        /// <param name="destinationPath">The destination path.</param>
        protected virtual string GetInstallFolder(AbstractCourierModelFile modelFile, string destinationPath)
        {
            // Builds destination\Courier\type folder\Parent.Name\file name. With destination
            // "D:\Models", a CourierCEL whose Parent.Name is "X" and whose InstallPath is
            // "C:\tmp\a.cel" gives "D:\Models\Courier\" plus the CEL folder setting plus
            // "\X\a.cel". Parent must be set, and an empty type folder adds no segment.
            return Path.Combine(
                    Path.Combine(Path.Combine(Path.Combine(destinationPath, "Courier"), GetSpecificFolder(modelFile)),
                        modelFile.Parent.Name), Path.GetFileName(modelFile.InstallPath));
        }

        private void InstallOneFile(string sourcePath, string destinationPath)
        {
            // The parent folder is created first so the move has a target directory.
            IOServices.CreateDirectory(Path.GetDirectoryName(destinationPath));
			// IsInstall takes the move result whether it succeeded or not.
			IsInstall = IOServices.SmartMove(sourcePath, destinationPath);

            if (IsInstall)
            {
                // After a successful move, InstallPath names the new location and the file is no
                // longer selected; after a failure both keep their old values.
                InstallPath = destinationPath;
                Selected = false;
            }
        }

        /// <summary>
        /// Gets specific dmove folder.
        /// </summary>
        protected string GetSpecificFolder(AbstractCourierModelFile modelFile)
        {
            #region order: CEL DBF GDL LNG PSL RDF SET

            // The type tests run in order and the first match wins; because they use "is", a
            // subclass of a listed type gets that type's folder. DBF and SET share one folder, and
            // any unlisted type gets an empty string.
            if (modelFile is CourierCEL)
                return Settings.Default.CourierMonitorInstallPath;

            if (modelFile is CourierDBF || modelFile is CourierSET)
                return Settings.Default.CourierSettingsInstallPath;

            if (modelFile is CourierDNP)
                return Settings.Default.CourierDNPInstallPath;

            if (modelFile is CourierGSL)
                return Settings.Default.CourierGooseIstallPath;

            if (modelFile is CourierLNG)
                return Settings.Default.CourierMenuInstallPath;

            if (modelFile is CourierPSL)
                return Settings.Default.CourierPSLInstallPath;

            if (modelFile is CourierRDF)
                return Settings.Default.CourierRDFInstallPath;
            if (modelFile is CourierICD)
                return Settings.Default.ICDInstallPath;
            #endregion

            return string.Empty;
        }

        #endregion



        #region IXmlSerializable Members

        /// <summary>
        /// Write courier xml file.
        /// </summary>
        /// <param name="writer"></param>
        public override void WriteXml(XmlWriter writer)
        {
            // Drops the first seven characters, the "Courier" prefix, so CourierCEL is written as
            // "CEL", the same code CreateCourierFile accepts; a type name shorter than seven
            // characters would throw ArgumentOutOfRangeException.
            writer.WriteStartElement(GetType().Name.Substring(7));

            if (!string.IsNullOrEmpty(base.FileSource))
                writer.WriteElementString(@"Path", base.FileSource);

            if (!string.IsNullOrEmpty(base.Language))
                writer.WriteElementString(@"Lang", base.Language);

            // Size is always written, even when it is zero.
            writer.WriteElementString(@"Size", base.Size.ToString());

            // Version is written only when it is set and is not the "*" default.
            if (!string.IsNullOrEmpty(base.Version) && !base.Version.Equals("*", StringComparison.InvariantCultureIgnoreCase))
                writer.WriteElementString(@"Version", base.Version);

            if (!string.IsNullOrEmpty(MD5))
                writer.WriteElementString(@"MD5", MD5);

            // The SupplierName getter falls back to "Legacy", so this test always passes and the
            // Supplier element is always written.
            if (SupplierName != null)
                writer.WriteElementString(@"Supplier", SupplierName);

            if (ModelNumbers != null && ModelNumbers.Count > 0)
            {
                writer.WriteStartElement(@"ModelNumbers");
                foreach (string modelNumber in ModelNumbers)
                    writer.WriteElementString(@"ModelNumber", modelNumber);
                writer.WriteEndElement();
            }

			// Uses a fixed 24-hour pattern in the invariant culture, so the text does not depend
			// on the writer's locale; fractions of a second are dropped.
			writer.WriteElementString(@"ModificationDate", (base.ModificationDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)));
            if (IsNonReplaceable)
            {
                writer.WriteStartElement(@"NonReplaceable");
                // Written as an empty element that carries the message as an attribute.
                writer.WriteAttributeString(@"message", CannotInstallMessage);
                writer.WriteEndElement();
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Read courier file from xml.
        /// </summary>
        /// <param name="reader"></param>
        public override void ReadXml(XmlReader reader)
        {

            // Every element is optional but must come in this order, because a failed
            // IsStartElement check does not move the reader past the current node.
            if (reader.IsStartElement(@"Lang"))
                base.Language = reader.ReadElementString(@"Lang");

            if (reader.IsStartElement(@"Size"))
                base.Size = long.Parse(reader.ReadElementString(@"Size"));

            if (reader.IsStartElement(@"Version"))
                base.Version = reader.ReadElementString(@"Version");

            if (reader.IsStartElement(@"MD5"))
                MD5 = reader.ReadElementString(@"MD5");

            if (reader.IsStartElement(@"Supplier"))
                SupplierName = reader.ReadElementString(@"Supplier");

            // The header is reset to an empty one on every read; only ReadHeader loads real header
            // data.
            mHeader = new CourierHeader();

            if (reader.IsStartElement(@"ModelNumbers"))
            {
                // The first Read steps past the ModelNumbers start tag, the loop consumes each
                // ModelNumber, and the closing Read moves past the end tag; the list is replaced,
                // not merged.
                reader.Read();
                ModelNumbers = new NotRepeatingList<string>();

                while (reader.IsStartElement(@"ModelNumber"))
                    ModelNumbers.Add(reader.ReadElementString(@"ModelNumber"));
                reader.Read();
            }

            if (reader.IsStartElement(@"ModificationDate"))
            {
                string modificationDate = reader.ReadElementString(@"ModificationDate");

                DateTime date;
                // TryParse uses the current culture, and text it cannot parse leaves the date at
                // the default DateTime value instead of throwing.
                ModificationDate = DateTime.TryParse(modificationDate, out date) ? date : new DateTime();
            }

            if (reader.IsStartElement(@"NonReplaceable"))
            {
                IsNonReplaceable = true;
                // GetAttribute returns null when the message attribute is missing, and the reader
                // stays on the NonReplaceable element.
                CannotInstallMessage = reader.GetAttribute(@"message");
            }
        }

        #endregion

        private string GetDestinationPath()
        {
            if (string.IsNullOrEmpty(mStartDestinationPath))
            {
                // The value is read from the key formed by RegistryKeyName, a backslash and
                // CourierDataModelsRegistryKey, under the value name InstallDirKeyValueName.
                mStartDestinationPath = AppRegistry.GetLocMachineSubkeyValueAsString(
                        Settings.Default.RegistryKeyName + @"\" + Settings.Default.CourierDataModelsRegistryKey,
                            Settings.Default.InstallDirKeyValueName
                    );
            }

            return mStartDestinationPath;
        }

        /// <summary>
        /// Recreate registry key as mandatory.
        /// </summary>
        /// <param name="destinationPath"></param>
        [Obsolete(@"Creating entries in HKLM is behaviour that is not compatible with Windows 7", true)]
        private static void RecreateRegistryKey(string destinationPath)
        {
            // Obsolete with the error flag set, so any call fails to compile. The body writes the
            // path under the local machine key, logs failures at debug level, and closes both keys
            // in finally.
            RegistryKey localMachineKey = null, dataModelSubKey = null;
            try
            {
                localMachineKey = AppRegistry.OpenLocMachineSubKey();
                if (localMachineKey == null)
                    return;

                dataModelSubKey = localMachineKey.CreateSubKey(Settings.Default.CourierDataModelsRegistryKey);
                if (dataModelSubKey == null)
                    return;

                dataModelSubKey.SetValue(Settings.Default.InstallDirKeyValueName,
                    destinationPath, RegistryValueKind.String);
            }
            catch (Exception exc)
            {
                TORVATRALog.Debug(exc.ToString());
            }
            finally
            {
                if (dataModelSubKey != null)
                    dataModelSubKey.Close();
                if (localMachineKey != null)
                    localMachineKey.Close();
            }
        }

        /// <summary>
        /// Recreate registry key as mandatory.
        /// </summary>
        [Obsolete(@"Creating entries in HKLM is behaviour that is not compatible with Windows 7", true)]
        private string RecreateRegistryAndDestinationPath()
        {
            // Also an error-level obsolete member; it throws when no root path is found, and only
            // logs a failure to rewrite the registry key.
            string destinationPath = GetDestinationPath();
            if (string.IsNullOrEmpty(destinationPath))
                throw new DataModelDriverException(
                    @"Application fatal error. Unable to find data models destination folder." +
                    @" To solve this problem reinstall application.");

            try
            {
                RecreateRegistryKey(destinationPath);
            }
            catch (Exception exc)
            {
                TORVATRALog.Debug(@"Unable to recreate registry key due to problem: " + exc.Message);
            }

            return destinationPath;
        }

        /// <summary>
        /// Created config modelfile. 
        /// </summary>
        /// <param name="fileType"></param>
        public static IModelFile CreateCourierFile(string fileType)
        {
            #region order: CEL DBF GDL LNG PSL RDF SET

            // Codes are case-sensitive; "cel", an unknown code or null all fall to the default
            // branch and give null, so callers must check the result.
            IModelFile toReturn;
            switch (fileType)
            {
                case "DNP":
                    toReturn = new CourierDNP();
                    break;
                case "GSL":
                    toReturn = new CourierGSL();
                    break;
                case "LNG":
                    toReturn = new CourierLNG();
                    break;
                case "CEL":
                    toReturn = new CourierCEL();
                    break;
                case "PSL":
                    toReturn = new CourierPSL();
                    break;
                case "SET":
                    toReturn = new CourierSET();
                    break;
                case "DBF":
                    toReturn = new CourierDBF();
                    break;
                case "RDF":
                    toReturn = new CourierRDF();
                    break;
                case "ICD":
                    toReturn = new CourierICD();
                    break;
                default:
                    toReturn = null;
                    break;
            }
            #endregion

            return toReturn;
        }

        /// <summary>
        /// Read header.
        /// </summary>
        protected void ReadHeader(string rootPath)
        {
            // Opens rootPath joined with FileSource for reading; FileMode.Open throws if that file
            // does not exist.
            using (FileStream fs = new FileStream(Path.Combine(rootPath, FileSource), FileMode.Open, FileAccess.Read))
            {
                using (StreamReader reader = new StreamReader(fs))
                    Header = new CourierHeader(reader);
            }

            // Model numbers come from S1Models when the header has any, otherwise from the single
            // Model value, and stay as they were when both are empty.
            if (Header.S1Models != null && Header.S1Models.Count > 0)
            {
                ModelNumbers = new NotRepeatingList<string>();
                ModelNumbers.AddRange(Header.S1Models);
            }
            else
                if (!string.IsNullOrEmpty(Header.Model))
                {
                    ModelNumbers = new NotRepeatingList<string>();
                    ModelNumbers.Add(Header.Model);
                }
        }
    }
}
