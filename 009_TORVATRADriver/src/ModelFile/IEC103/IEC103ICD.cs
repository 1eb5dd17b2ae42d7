/*
 * Represents an ICD data-model file, whose content is XML. ReadDetails loads it and collects model
 * numbers from the inner text of elements chosen by tag and attribute names held in Settings.
 * WriteXml and ReadXml store the listing values in a fixed order, and Install moves the file into
 * a folder found through a cached registry lookup. Clone makes a detached copy.
 */
using System;
using System.Globalization;
using System.IO;
using System.Xml;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.IEC103
{
    [Serializable()]
    public class IEC103ICD : AbstractIEC103File
    {
        public IEC103ICD()
            : this(string.Empty, string.Empty, 0)
        {
        }

        /// <summary>
        /// Caches the folder found by GetDataModelsPath; while it is empty, the registry is queried
        /// again.
        /// </summary>
        string mStudioDirectory = string.Empty;
        /// <summary>
        /// Selected, Size and FileSource are assigned before ReadDetails, which opens rootPath
        /// combined with FileSource.
        /// </summary>
        public IEC103ICD(string fileSource, string rootPath, long size)
        {
            Selected = false;
            Size = size;
            FileSource = fileSource;
            Language = "lang_ind";
            ReadDetails(rootPath);
        }

        /// <summary>
        /// Runs only when both FileSource and rootPath are non-empty. For each element named by
        /// ICDFileIEDElementName, it scans the descendant elements named by
        /// ICDFilePrivateElementName. It keeps the InnerText of those whose
        /// ICDFileElementAttributeName attribute equals ICDFileElementAttributeContent, ignoring
        /// case, and adds repeated texts only once.
        /// </summary>
        public override void ReadDetails(string rootPath)
        {
            base.ReadDetails(rootPath);
            if (!string.IsNullOrEmpty(FileSource) && !string.IsNullOrEmpty(rootPath))
            {
                //add typename
                try
                {
                    ModelNumbers = new NotRepeatingList<string>();
                    XmlDocument fileDoc = new XmlDocument();
                    // With a null XmlResolver, Load does not fetch external resources such as a
                    // DTD.
                    fileDoc.XmlResolver = null;
                    fileDoc.Load(Path.Combine(rootPath, FileSource));
                    XmlNodeList modelNotes = fileDoc.GetElementsByTagName(Settings.Default.ICDFileIEDElementName);
                    foreach (XmlElement modelElement in modelNotes)
                    {
                        XmlNodeList privateNodes = modelElement.GetElementsByTagName(Settings.Default.ICDFilePrivateElementName);
                        foreach (XmlElement privateElement in privateNodes)
                        {
                            if (privateElement.HasAttribute(Settings.Default.ICDFileElementAttributeName)
                                && privateElement.GetAttribute(Settings.Default.ICDFileElementAttributeName).Equals(Settings.Default.ICDFileElementAttributeContent, StringComparison.InvariantCultureIgnoreCase))
                            {
                                string tmpModelNumner = privateElement.InnerText;
                                if (!ModelNumbers.Exists(Predicates.ListHasString(tmpModelNumner)))
                                {
                                    ModelNumbers.Add(tmpModelNumner);
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any load or parse error is logged at debug level and swallowed; ModelNumbers
                    // keeps whatever was collected before the failure.
                    TORVATRALog.Debug(ex.Message);
                }
            }
        }

        /// <summary>
        /// Splits on spaces and hyphens, dropping empty pieces. With three or more pieces, the
        /// third is used, so "AB CD-EF12 x.icd" gives "EF12". Otherwise the first four chars are
        /// taken and spaces removed, so "A B.icd" gives "A B." and then "AB.". A name shorter than
        /// four chars makes Substring throw.
        /// </summary>
        string GetTypeNameFromFileName(string fileName)
        {
            string typeName = string.Empty;
            string[] fileNameSplit = fileName.Split(new string[] { " ", "-" }, StringSplitOptions.RemoveEmptyEntries);
            if (fileNameSplit.Length > 2)
            {
                typeName = fileNameSplit[2].Trim();
            }
            else
            {
                typeName = fileName.Substring(0, 4);
            }

            if (typeName.Contains(" "))
            {
                typeName = typeName.Replace(" ", string.Empty);
            }

            return typeName.Trim();

        }

        #region IModelFile Members

        /// <summary>
        /// The fixed "ICD" becomes the wrapping element name in WriteXml.
        /// </summary>
        public override string FileType
        {
            get { return "ICD"; }
        }

        /// <summary>
        /// Reads RegistryKeyName\CourierDataModelsRegistryKey once and caches the result. An empty
        /// result is not kept, so the next call looks it up again.
        /// </summary>
        protected string GetDataModelsPath()
        {
            if (string.IsNullOrEmpty(mStudioDirectory))
            {
                mStudioDirectory = AppRegistry.GetLocMachineSubkeyValueAsString(Settings.Default.RegistryKeyName + "\\" +
                    Settings.Default.CourierDataModelsRegistryKey,
                    Settings.Default.InstallDirKeyValueName);
            }

            return mStudioDirectory;
        }

        /// <summary>
        /// Unlike the two binary types, the destination comes from the Courier key through
        /// GetDataModelsPath. An empty path throws DataModelPathRegistryNotFound before any
        /// directory is created.
        /// </summary>
        public override void Install()
        {
            string supplierPath = Supplier.RemoveBrandDirecory(FileSource);
            string studioSourcePath = GetDataModelsPath();

            if (string.IsNullOrEmpty(studioSourcePath))
            {
                throw new DataModelPathRegistryNotFound(
                    "Unable to find data models destination folder.");
            }

            studioSourcePath = Path.Combine(studioSourcePath, supplierPath);

            IOServices.CreateDirectory(Path.GetDirectoryName(studioSourcePath));

            // IsInstall holds the SmartMove result, while InstallPath and Selected change
            // regardless of it.
            IsInstall = IOServices.SmartMove(InstallPath, studioSourcePath);
            InstallPath = studioSourcePath;
            Selected = false;
        }

        #endregion

        #region IXmlSerializer Members

        /// <summary>
        /// Expects the reader to be past the wrapping element and Path. Lang and Size must come
        /// first, and any failure propagates to the caller.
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
                // Steps inside ModelNumbers, reads each ModelNumber, then passes the end tag.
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
                CannotInstallMessage = reader.GetAttribute("message");
            }
        }

        /// <summary>
        /// Writes an "ICD" element whose children follow the order ReadXml reads: Path, Lang, Size,
        /// then the optional MD5, Supplier, Version and ModelNumbers, then ModificationDate and the
        /// optional NonReplaceable.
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
            writer.WriteElementString("ModificationDate", ModificationDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));

            if (IsNonReplaceable)
            {
                writer.WriteStartElement("NonReplaceable");
                writer.WriteAttributeString("message", CannotInstallMessage);
                writer.WriteEndElement();
            }

            writer.WriteEndElement();
        }

        #endregion

        /// <summary>
        /// The copy is built by the parameterless constructor, which reads no file. Parent null
        /// detaches it, the listed values carry over, and mStudioDirectory starts empty again.
        /// </summary>
        public override IModelFile Clone()
        {
            var newIEC103 = new IEC103ICD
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
    }
}
