/*
 * Describes one IEC103 data-model file. Construction reads a binary header from rootPath combined
 * with FileSource, and ReadHeader fills a device header and a file header from it. ReadDetails
 * then turns these into Language, Version and a single model number of the form
 * DeviceType-Version. WriteXml and ReadXml keep these values as a fixed sequence of elements, so
 * the file can be listed without being reopened. Install moves the file under a folder named in
 * the local machine registry, and Clone builds a detached copy.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Logger;
using TORVATRA.Driver.Properties;
using System.Globalization;

namespace TORVATRA.Driver.ModelFile.IEC103
{
    /// <summary>
    /// XmlInclude registers this type with XmlSerializer. DeviceHeader is excluded from XML, while
    /// FileHeader is not.
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(IEC103))]
    public class IEC103 : AbstractIEC103File
    {
        #region private fields

        /// <summary>
        /// Filled by ReadHeader. It stays null when no rootPath was given, and ReadDetails then
        /// adds no model number.
        /// </summary>
        IEC103DeviceHeader mDeviceHeader;
        /// <summary>
        /// Filled by ReadHeader, or by ReadXml with only Rev and DateTime. WriteXml reads Rev and
        /// DateTime from it, so it must be set before writing.
        /// </summary>
        IEC103FileHeader mFileHeader;
        #endregion

        #region Properties

        public IEC103FileHeader FileHeader
        {
            get { return mFileHeader; }
            set { mFileHeader = value; }
        }

        /// <summary>
        /// GetType().Name yields "IEC103" here, and WriteXml uses it as the wrapping element name.
        /// </summary>
        public override string FileType
        {
            get { return GetType().Name; }
        }

        [XmlIgnore()]
        public IEC103DeviceHeader DeviceHeader
        {
            get { return mDeviceHeader; }
            set { mDeviceHeader = value; }
        }
     
        #endregion



        /// <summary>
        /// Size and FileSource are assigned before ReadDetails because ReadHeader builds its path
        /// from FileSource. Errors from reading the header propagate out of the constructor.
        /// </summary>
        public IEC103(string fileSource,string rootPath,long size)
        {
            Size = size;
            FileSource = fileSource;
            Language = "lang_ind";
            ReadDetails(rootPath);

        }

        /// <summary>
        /// An empty rootPath makes ReadDetails skip the file, leaving an instance without headers
        /// for XML reading and Clone.
        /// </summary>
        public IEC103()
            : this(string.Empty,string.Empty,0)
        {
        }

        /// <summary>
        /// With a rootPath, the headers are read first and their values are then applied. Without
        /// one, only the model number list is reset.
        /// </summary>
        public override void ReadDetails(string rootPath)
        {
            base.ReadDetails(rootPath);
            if (!string.IsNullOrEmpty(rootPath))
            {
                ReadHeader(rootPath);
                if (!string.IsNullOrEmpty(mFileHeader.Language))
                {
                    // The file header resolves a language name only when its code is in its table;
                    // otherwise Language keeps the "lang_ind" set by the constructor or any
                    // earlier value.
                    Language = ISO6391LanguageCodes.GetCodeFromLanguage(mFileHeader.Language);
                }
                if (!string.IsNullOrEmpty(mDeviceHeader.DataRev))
                {
                    // Only the part before the first dot becomes Version. For example, DataRev
                    // "3.10" gives indexOfDot 1 and Version "3". Without a dot, the whole trimmed
                    // value is kept.
                    int indexOfDot = mDeviceHeader.DataRev.IndexOf('.');
                    Version = indexOfDot > -1 ? mDeviceHeader.DataRev.Remove(indexOfDot) : mDeviceHeader.DataRev.Trim();
                }
            }
            // The list is rebuilt on every call, so model numbers from an earlier call are
            // dropped.
            ModelNumbers = new NotRepeatingList<string>();
            if (mDeviceHeader != null)
            {
                // Example: a stored device type " AB X1" reads as "AB1", because the getter drops
                // X, x and spaces. With Version "3" this gives "AB1-3". A null or empty Version
                // gives "AB1-".
                string modelNumber = string.Format("{0}-{1}", mDeviceHeader.DeviceType, Version);
                if (!ModelNumbers.Exists(Predicates.ListHasString(modelNumber)))
                {
                    ModelNumbers.Add(modelNumber);
                }
            }
        }

        /// <summary>
        /// Reads, in order: one byte that gives a number of bytes to skip, one length byte followed
        /// by the device header text, and one length byte followed by the file header text. Each
        /// text lands in a char array one longer than its length, with '\0' in the last slot. For
        /// example, a length byte of 100 gives a 101-char array with the text in indexes 0..99. The
        /// stream is disposed in finally even when parsing throws.
        /// </summary>
        private void ReadHeader(string rootPath)
        {
            String fullFileSource = Path.Combine(rootPath, FileSource);
            Stream stream = null;
            try
            {
                stream = new FileStream(fullFileSource, FileMode.Open, FileAccess.Read);
                // Code page 28591 is Latin-1, which decodes each byte to exactly one char, so the
                // byte and char arrays below line up index for index.
                var asciiEncoding = System.Text.Encoding.GetEncoding(28591);
                var buffer = new byte[1];
                byte[] arrayBytes = null;
                char[] header = null;
                char[] deviceHeader = null;
                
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

                // Because the length is a single byte, each header holds at most 255 chars plus
                // the terminator slot.
                arrayBytes = new byte[buffer[0] + 1];
                deviceHeader = new char[buffer[0] + 1];
                
                stream.Read(arrayBytes, 0, buffer[0]);

                // All length+1 bytes are decoded; the extra trailing byte is zero from allocation,
                // and the next line sets the terminator regardless.
                asciiEncoding.GetChars(arrayBytes, 0, arrayBytes.Length, deviceHeader, 0);
                deviceHeader[buffer[0]] = '\0';
                // IEC103DeviceHeader reads fixed columns and leaves a field null when the array is
                // too short to contain it.
                mDeviceHeader = new IEC103DeviceHeader(deviceHeader);

                // Read the char count of file header
                if (stream.Read(buffer, 0, 1) < 0)
                {
                    throw new SourceDriverException("cannot read header");
                }

                arrayBytes = new byte[buffer[0] + 1];
                header = new char[buffer[0] + 1];
                
                stream.Read(arrayBytes, 0, buffer[0]);
                
                asciiEncoding.GetChars(arrayBytes, 0, arrayBytes.Length, header, 0);
                header[buffer[0]] = '\0';
                // IEC103FileHeader needs at least 44 chars, so a length byte below 43 makes its
                // constructor throw.
                mFileHeader = new IEC103FileHeader(header);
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
        /// RegistryKeyName\IEC103DataModelsRegistryKey. A missing or empty value throws
        /// DataModelPathRegistryNotFound before anything is moved.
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

            // The result of Supplier.RemoveBrandDirecory on FileSource is appended to the folder,
            // and the parent directory of that destination is created before the move.
            string supplierPath = Supplier.RemoveBrandDirecory(FileSource);
            studioSourcePath = Path.Combine(studioSourcePath, supplierPath);

            IOServices.CreateDirectory(Path.GetDirectoryName(studioSourcePath));

            // IsInstall takes the SmartMove result, but InstallPath is switched to the destination
            // and Selected is cleared in either case.
            IsInstall = IOServices.SmartMove(InstallPath,studioSourcePath);
            InstallPath = studioSourcePath;
            Selected = false;
        }

        #region IModelFile Members

        /// <summary>
        /// Writes elements in the order ReadXml expects: Path, Lang, Size, Rev, Date and RefLang,
        /// then the optional MD5, Supplier, Version and ModelNumbers, then ModificationDate and the
        /// optional NonReplaceable. A null SupplierName is omitted but an empty one is written,
        /// whereas an empty MD5 or Version is skipped.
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
            writer.WriteElementString("Rev", mFileHeader.Rev);
            writer.WriteElementString("Date", mFileHeader.DateTime);
            // RefLang is always written as "en", and ReadXml reads past it without keeping it.
            writer.WriteElementString("RefLang", "en");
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

            // The fixed pattern and invariant culture make the text independent of machine
            // settings; ReadXml parses it back with DateTime.TryParse.
            writer.WriteElementString("ModificationDate", ModificationDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));

            if (IsNonReplaceable)
            {
                writer.WriteStartElement("NonReplaceable");
                writer.WriteAttributeString("message", CannotInstallMessage);
                writer.WriteEndElement();
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Reading starts at Lang, so the reader must already be past the wrapping element and the
        /// Path element that WriteXml emits. Lang, Size, Rev and Date are required in that order.
        /// Each later element is read only if it is the next one.
        /// </summary>
        public override void ReadXml(XmlReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Any failure, such as a missing Lang or an unparsable Size, ends reading silently and
            // keeps the values already assigned.
            try
            {
                Language = reader.ReadElementString("Lang");
                Size = long.Parse(reader.ReadElementString("Size"));
                // Only Rev and DateTime are restored, so this header has no Language or
                // ExternalRev.
                FileHeader = new IEC103FileHeader();
                FileHeader.Rev = reader.ReadElementString("Rev");
                FileHeader.DateTime = reader.ReadElementString("Date");
                if (reader.IsStartElement("RefLang"))
                {
                    reader.ReadElementString("RefLang");
                }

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
                    // Read steps inside ModelNumbers, the loop consumes each ModelNumber, and the
                    // final Read moves past the closing tag.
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
                    // Text that fails to parse sets ModificationDate to default(DateTime) instead
                    // of throwing.
                    ModificationDate = DateTime.TryParse(sModificationDate, out dtModificationDate) ? dtModificationDate : default(DateTime);
                }

                if (reader.IsStartElement("NonReplaceable"))
                {
                    IsNonReplaceable = true;
                    // The message comes from the attribute; the reader is not advanced past the
                    // element here.
                    CannotInstallMessage = reader.GetAttribute("message");
                }
            }
            catch//cannot parse date or anything else
            {
                //we can continue without any special treatment
            }
        }
        #endregion

#pragma warning disable 612 //This method in this class is disable because registry doesn't have writting rights.
        /// <summary>
        /// Opens the local machine subkey through AppRegistry, creates IEC103DataModelsRegistryKey
        /// under it, and stores destinationPath as the install-dir value. Any exception is logged
        /// at debug level and swallowed, and both keys are closed in the reverse order of opening.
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
                TORVATRALog.Debug(ex.ToString());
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

        #region Clone
        /// <summary>
        /// Headers are copied through their own Clone, so changing the copy's headers leaves this
        /// instance untouched. The copy comes from the parameterless constructor, which reads no
        /// file, and Parent is null so the copy starts detached.
        /// </summary>
        public override IModelFile Clone()
        {
            var newIEC103 = new IEC103();
            newIEC103.FileSource = FileSource;
            if (mDeviceHeader != null)
            {
                newIEC103.mDeviceHeader = mDeviceHeader.Clone();
            }
            if (mFileHeader != null)
            {
                newIEC103.mFileHeader = mFileHeader.Clone();
            }
            newIEC103.Language = Language;
            newIEC103.Parent = null;
            newIEC103.Selected = Selected;
            newIEC103.Size = Size;
            newIEC103.SupplierName = SupplierName;
            newIEC103.Version = Version;
            newIEC103.ModificationDate = ModificationDate;
            newIEC103.CannotInstallMessage = CannotInstallMessage;
            newIEC103.IsNonReplaceable = IsNonReplaceable;
            newIEC103.ModelNumbers = ModelNumbers;
            newIEC103.MD5 = MD5;
            return newIEC103;
        }
        #endregion
    }
}
