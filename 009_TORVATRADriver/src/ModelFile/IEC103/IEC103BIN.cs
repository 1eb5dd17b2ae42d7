/*
 * Handles the BIN form of an IEC103 data-model file. Construction reads only a device header from
 * the binary file. ReadDetails takes its DataRev whole as Version and builds one
 * DeviceType-Version model number. WriteXml and ReadXml keep the listing values in a fixed element
 * order, Install moves the file under the folder named in the local machine registry, and Clone
 * makes a detached copy. FileSource must be set before ReadDetails runs, since the header path is
 * built from it.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;

namespace TORVATRA.Driver.ModelFile.IEC103
{
    [Serializable()]
    public class IEC103BIN : AbstractIEC103File
    {
        /// <summary>
        /// Set only by ReadHeader. It stays null without a rootPath, and Clone does not carry it
        /// over.
        /// </summary>
        private BINDeviceHeader mDeviceHeader;

        [XmlIgnore()]
        public BINDeviceHeader DeviceHeader
        {
            get { return mDeviceHeader; }
            set { mDeviceHeader = value; }
        }

        /// <summary>
        /// FileSource is assigned before ReadDetails because ReadHeader combines it with rootPath.
        /// Errors from reading the header leave the constructor as exceptions.
        /// </summary>
        public IEC103BIN(string fileSource, string rootPath, long size)
        {
            Size = size;
            FileSource = fileSource;
            Language = "lang_ind";
            ReadDetails(rootPath);
        }

        /// <summary>
        /// An empty rootPath means no file is opened, which leaves an instance for ReadXml and
        /// Clone.
        /// </summary>
        public IEC103BIN()
            : this(string.Empty, string.Empty, 0)
        {
        }

        /// <summary>
        /// With a rootPath, the device header is read and then mined; without one, only the model
        /// number list is reset.
        /// </summary>
        public override void ReadDetails(string rootPath)
        {
            base.ReadDetails(rootPath);
            if (!string.IsNullOrEmpty(rootPath))
            {
                ReadHeader(rootPath);

                // Unlike IEC103, DataRev is kept whole, so "3.10" becomes Version "3.10" and the
                // model number ends in "-3.10".
                if (!string.IsNullOrEmpty(mDeviceHeader.DataRev))
                {
                    Version = mDeviceHeader.DataRev;
                }
            }

            // The list is rebuilt on every call; with no device header it stays empty.
            ModelNumbers = new NotRepeatingList<string>();
            if (mDeviceHeader != null)
            {
                string modelNumber = string.Format("{0}-{1}", mDeviceHeader.DeviceType, Version);
                if (!ModelNumbers.Exists(Predicates.ListHasString(modelNumber)))
                {
                    ModelNumbers.Add(modelNumber);
                }
            }
        }

        /// <summary>
        /// Reads one byte giving a number of bytes to skip and skips them, then reads a length byte
        /// and that many bytes of device header text; nothing after that is read. The text goes
        /// into an array one longer than the length, so a length of 60 gives 61 chars with '\0' at
        /// index 60.
        /// </summary>
        private void ReadHeader(string rootPath)
        {
            String fullFileSource = Path.Combine(rootPath, FileSource);
            Stream stream = null;
            try
            {
                stream = new FileStream(fullFileSource, FileMode.Open, FileAccess.Read);
                var asciiEncoding = Encoding.GetEncoding(28591);
                var buffer = new byte[1];
                byte[] arrayBytes = null;
                char[] header = null;

                // Read the char count of file header
                if (stream.Read(buffer, 0, 1) < 0)
                {
                    throw new SourceDriverException("cannot read header");
                }

                // Bypass the next 4 char
                // int16 classification number [2 Octet]
                // int16 rev index [2 Octet]
                stream.Seek(buffer[0], SeekOrigin.Current);

                // Read the char count of device header
                if (stream.Read(buffer, 0, 1) < 0)
                {
                    throw new SourceDriverException("cannot read header");
                }

                // Because the length is one byte, the device header is at most 255 chars plus the
                // terminator slot.
                arrayBytes = new byte[buffer[0] + 1];
                header = new char[buffer[0] + 1];

                stream.Read(arrayBytes, 0, buffer[0]);

                // Latin-1 decoding maps each byte to one char, so the array keeps its length and the
                // index below stays in range.
                header = asciiEncoding.GetChars(arrayBytes);
                header[buffer[0]] = '\0';
                // BINDeviceHeader receives the terminated array, and the stream is disposed in
                // finally even if that constructor throws.
                mDeviceHeader = new BINDeviceHeader(header);
            }
            finally
            {
                if (stream != null)
                {
                    stream.Dispose();
                }
            }
        }

        /// <summary>
        /// The destination folder is the registry value under
        /// RegistryKeyName\IEC103DataModelsRegistryKey, the same key IEC103 uses. A missing or
        /// empty value throws DataModelPathRegistryNotFound before any move.
        /// </summary>
        public override void Install()
        {
            string studioSourcePath = string.Empty;
            studioSourcePath = AppRegistry.GetLocMachineSubkeyValueAsString(Settings.Default.RegistryKeyName + "\\" +
                    Settings.Default.IEC103DataModelsRegistryKey,
                    Settings.Default.InstallDirKeyValueName);

            if (string.IsNullOrEmpty(studioSourcePath))
            {
                throw new DataModelPathRegistryNotFound("Unable to find data models destination folder.");
            }

            // The result of Supplier.RemoveBrandDirecory on FileSource becomes the relative part
            // of the destination, and its parent directory is created first.
            string supplierPath = Supplier.RemoveBrandDirecory(FileSource);
            studioSourcePath = Path.Combine(studioSourcePath, supplierPath);

            IOServices.CreateDirectory(Path.GetDirectoryName(studioSourcePath));

            // IsInstall records the SmartMove result, while InstallPath and Selected are updated
            // whatever that result was.
            IsInstall = IOServices.SmartMove(InstallPath, studioSourcePath);
            InstallPath = studioSourcePath;
            Selected = false;
        }

#pragma warning disable 612 //This method in this class is disable because registry doesn't have writting rights.
        /// <summary>
        /// Creates IEC103DataModelsRegistryKey under the local machine subkey and stores
        /// destinationPath as the install-dir value. Exceptions are logged at debug level and
        /// swallowed, and both keys are closed in finally.
        /// </summary>
        [ObsoleteAttribute("Creating entries in HKLM is behaviour that is not compatible with Windows 7", true)]
        private void RecreateRegistryKey(string destinationPath)
        {
            Microsoft.Win32.RegistryKey hklm = null;
            Microsoft.Win32.RegistryKey ourSubKey = null;

            try
            {
                // Open the HKLM registry subkey
                hklm = AppRegistry.OpenLocMachineSubKey();

                // If it's not available, stop creating the Installs registry key.
                if (hklm != null)
                {
                    ourSubKey = hklm.CreateSubKey(Settings.Default.IEC103DataModelsRegistryKey);
                }
                if (ourSubKey != null)
                {
                    // Record the installation path in the registry
                    ourSubKey.SetValue(Settings.Default.InstallDirKeyValueName, destinationPath, Microsoft.Win32.RegistryValueKind.String);
                }
            }
            catch (Exception ex)
            {
                Logger.TORVATRALog.Debug(ex.ToString());
            }
            finally
            {
                // Close the registry keys
                if (ourSubKey != null)
                    ourSubKey.Close();
                if (hklm != null)
                    hklm.Close();
            }
        }
#pragma warning restore 612

        #region IModelFile Members

        /// <summary>
        /// The fixed "BIN" becomes the wrapping element name in WriteXml.
        /// </summary>
        public override string FileType
        {
            get { return "BIN"; }
        }

        /// <summary>
        /// Expects the reader to be past the wrapping element and Path. Lang and Size must come
        /// first, and unlike IEC103.ReadXml any failure propagates to the caller. This layout has
        /// no Rev, Date or RefLang elements.
        /// </summary>
        public override void ReadXml(XmlReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            Language = reader.ReadElementString("Lang");
            Size = long.Parse(reader.ReadElementString("Size"));
            if (reader.IsStartElement("MD5"))
            {
                MD5 = reader.ReadElementString("MD5");
            }
            if (reader.IsStartElement("Supplier"))
            {
                SupplierName = reader.ReadElementString("Supplier");
            }
            if (reader.IsStartElement("Version"))
            {
                Version = reader.ReadElementString("Version");
            }
            if (reader.IsStartElement("ModelNumbers"))
            {
                // Steps into ModelNumbers; the loop reads each ModelNumber, and the trailing Read
                // passes the end tag.
                reader.Read();
                ModelNumbers = new NotRepeatingList<string>();
                while (reader.IsStartElement("ModelNumber"))
                {
                    ModelNumbers.Add(reader.ReadElementString("ModelNumber"));
                }
                reader.Read();
            }

            if (reader.IsStartElement("ModificationDate"))
            {
                string sModificationDate = reader.ReadElementString("ModificationDate");
                DateTime dtModificationDate;
                // Text that fails DateTime.TryParse gives default(DateTime).
                ModificationDate = DateTime.TryParse(sModificationDate, out dtModificationDate) ? dtModificationDate : default(DateTime);
            }

            if (reader.IsStartElement("NonReplaceable"))
            {
                IsNonReplaceable = true;
                // Only the attribute is taken; the reader stays on the NonReplaceable element.
                CannotInstallMessage = reader.GetAttribute("message");
            }
        }

        /// <summary>
        /// Writes in the order ReadXml reads: Path, Lang, Size, then the optional MD5, Supplier,
        /// Version and ModelNumbers, then ModificationDate and the optional NonReplaceable. A null
        /// SupplierName is omitted, but an empty one is written. ModelNumbers appears only when the
        /// list has entries.
        /// </summary>
        public override void WriteXml(XmlWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.WriteStartElement(FileType);
            writer.WriteElementString("Path", FileSource);
            writer.WriteElementString("Lang", Language);
            writer.WriteElementString("Size", Convert.ToString(Size));
            if (string.IsNullOrEmpty(MD5) == false)
            {
                writer.WriteElementString("MD5", MD5);
            }
            if (SupplierName != null)
            {
                writer.WriteElementString("Supplier", SupplierName);
            }

            if (string.IsNullOrEmpty(Version) == false)
            {
                writer.WriteElementString("Version", Version);
            }

            if (ModelNumbers != null && ModelNumbers.Count > 0)
            {
                writer.WriteStartElement("ModelNumbers");
                foreach (string item in ModelNumbers)
                {
                    writer.WriteElementString("ModelNumber", item);
                }
                writer.WriteEndElement();
            }

            // A fixed pattern with invariant culture keeps the text independent of machine
            // settings.
            writer.WriteElementString("ModificationDate", ModificationDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture));

            if (IsNonReplaceable)
            {
                writer.WriteStartElement("NonReplaceable");
                writer.WriteAttributeString("message", CannotInstallMessage);
                writer.WriteEndElement();
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// The copy comes from the parameterless constructor, so it opens no file and its
        /// DeviceHeader stays null. Parent null detaches it, and only the listed values carry over.
        /// </summary>
        public override IModelFile Clone()
        {
            var newIEC103 = new IEC103BIN
                                {
                                    FileSource = FileSource,
                                    Language = Language,
                                    Parent = null,
                                    Selected = Selected,
                                    Size = Size,
                                    SupplierName = SupplierName,
                                    Version = Version,
                                    ModificationDate = ModificationDate,
                                    CannotInstallMessage = CannotInstallMessage,
                                    IsNonReplaceable = IsNonReplaceable,
                                    ModelNumbers = ModelNumbers,
                                    MD5 = MD5
                                };

            return newIEC103;
        }

        #endregion
    }
}
