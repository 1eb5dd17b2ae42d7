/*
 * Base for the Modbus model-file kinds: it writes a file's metadata to XML and reads it back,
 * finds the data-models install folder in the local-machine registry, and installs a file by
 * moving it there. WriteXml and ReadXml must agree on element order, because ReadXml tests each
 * optional element in the sequence WriteXml emits them. Install depends on each subclass's
 * GetDestinationFile, which uses GetDataModelsPath. A null or empty destination stops the install
 * with an exception.
 */
using System;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using Melrovex.Globalization;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.Modbus
{
    [Serializable]
    public abstract class AbstractModbusFile : Abstract.AbstractModelFile
    {
        public abstract string GetDestinationFile();

        /// <summary>
        /// The root element carries the concrete type's name, the same string
        /// ModbusFileFactory.CreateByFileType matches. MD5, Supplier, ModelNumbers and
        /// NonReplaceable are written only when set.
        /// </summary>
        public override void WriteXml(XmlWriter writer)
        {
            // Root element named after the file type
            writer.WriteStartElement(this.GetType().Name);
            // File source
            writer.WriteElementString("Path", this.FileSource);

            // Language
            writer.WriteElementString("Lang", this.Language);
            // File size
            writer.WriteElementString("Size", this.Size.ToString());

            // File's MD5 codes
            if (this.MD5 != null)
            {
                writer.WriteElementString("MD5", this.MD5);
            }

            if (this.SupplierName != null)
            {
                writer.WriteElementString("Supplier", this.SupplierName);
            }

            writer.WriteElementString("Version", this.Version);

            // Model numbers
            if (this.ModelNumbers != null && this.ModelNumbers.Count > 0)
            {
                writer.WriteStartElement("ModelNumbers");
                foreach (var modelnumber in this.ModelNumbers)
                {
                    writer.WriteElementString("ModelNumber", modelnumber);
                }
                writer.WriteEndElement();
            }

            // Modification date
            writer.WriteElementString("ModificationDate", this.ModificationDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));

            // Non-replaceable
            if (this.IsNonReplaceable)
            {
                writer.WriteStartElement("NonReplaceable");
                writer.WriteAttributeString("message", this.CannotInstallMessage);
                writer.WriteEndElement();
            }

            // End element
            writer.WriteEndElement();
        }

        /// <summary>
        /// The reader must be positioned on the Lang element. Lang and Size are required, and
        /// ReadElementString throws if either is missing. Later elements are optional and are read
        /// only when they appear in the order WriteXml writes them.
        /// </summary>
        public override void ReadXml(XmlReader reader)
        {
            this.Language = reader.ReadElementString("Lang");
            // long.Parse throws on a non-numeric Size, which ends the read.
            this.Size = long.Parse(reader.ReadElementString("Size"));
            if (reader.IsStartElement("MD5")) { this.MD5 = reader.ReadElementString("MD5"); }
            if (reader.IsStartElement("Supplier")) { this.SupplierName = reader.ReadElementString("Supplier"); }
            if (reader.IsStartElement("Version")) { this.Version = reader.ReadElementString("Version"); }
            // Model numbers
            if (reader.IsStartElement("ModelNumbers"))
            {
                // Steps inside ModelNumbers so the loop sees the ModelNumber children; the second
                // Read moves past the closing tag.
                reader.Read(); // ModelNumbers
                this.ModelNumbers = new NotRepeatingList<string>();
                while (reader.IsStartElement("ModelNumber"))
                {
                    this.ModelNumbers.Add(reader.ReadElementString("ModelNumber"));
                }
                reader.Read(); // /ModelNumbers
            }
            if (reader.IsStartElement("ModificationDate"))
            {
                var rawdate = reader.ReadElementString("ModificationDate");
                DateTime date;
                // When TryParse fails it leaves date at DateTime.MinValue, so ModificationDate
                // takes that value and no exception is raised. TryParse uses the current culture,
                // while WriteXml writes invariant text.
                this.ModificationDate = DateTime.TryParse(rawdate, out date) ? date : date;
            }
            if (reader.IsStartElement("NonReplaceable"))
            {
                this.IsNonReplaceable = true;
                // The message attribute is read before the NonReplaceable element is consumed.
                this.CannotInstallMessage = reader.GetAttribute("message");
                // Skip moves past the whole NonReplaceable element, leaving the reader after this
                // file's last field.
                reader.Skip();
            }
           
        }

        /// <summary>
        /// Reads the install-directory value under the Modbus data-models key of the local-machine
        /// registry. Subclasses treat a null or empty result as having no destination.
        /// </summary>
        protected string GetDataModelsPath()
        {
            return AppRegistry.GetLocMachineSubkeyValueAsString(
              Settings.Default.RegistryKeyName + @"\" + Settings.Default.ModbusDataModelsRegistryKey,
              Settings.Default.InstallDirKeyValueName);
        }

        /// <summary>
        /// Order matters here: the destination is worked out from the current InstallPath before
        /// InstallPath is overwritten with it. IsInstall takes SmartMove's result, but InstallPath
        /// and Selected are updated whatever that result is.
        /// </summary>
        public override void Install()
        {
            string modbusDir = this.GetDestinationFile();
            if (string.IsNullOrEmpty(modbusDir))
            {
                throw new DataModelPathRegistryNotFound("Unable to find data models destination folder." );
            }

            // Creates the destination's parent folder so the move has a folder to land in.
            IOServices.CreateDirectory(Path.GetDirectoryName(modbusDir));

            this.IsInstall = IOServices.SmartMove(this.InstallPath, modbusDir);
            this.InstallPath = modbusDir;
            this.Selected = false;
        }

        /// <summary>
        /// A non-empty language name is stored as its ISO 639-1 code; an empty one leaves Language
        /// unset.
        /// </summary>
        protected AbstractModbusFile(string fileSource, long size, string languageName)
        {
            this.Size = size;
            this.FileSource = fileSource;
            if (!string.IsNullOrEmpty(languageName))
            {
                this.Language = ISO6391LanguageCodes.GetCodeFromLanguage(languageName);
            }
        }

        /// <summary>
        /// Chains with an empty source, zero size and no language, for objects whose fields are
        /// filled afterwards, as the factories do.
        /// </summary>
        protected AbstractModbusFile()
          : this(string.Empty, 0, string.Empty)
        {
        }
    }
}
