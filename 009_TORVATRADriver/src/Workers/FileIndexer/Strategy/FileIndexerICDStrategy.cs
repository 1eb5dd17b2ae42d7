/*
 * Indexes ICD files anywhere under the root into device-type elements. Each .icd file is loaded as
 * XML to read the device type name and version from its first IED element. A digit taken from the
 * folder name then decides whether the file becomes an IEC870-5-103 or a Courier model file. The
 * found or created DeviceType receives the file with its checksum, supplier and write time, and
 * its supplier text and language sizes are updated. An exception for one file is traced, and the
 * walk goes on.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Schema;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.ModelFile.Courier;
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.Workers.Interface.Strategy;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using Melrovex.Globalization;
using TORVATRA.Driver.ModelFile.IEC103;
using TORVATRA.Logger;
using System.Xml;

namespace TORVATRA.Driver.Workers.FileIndexer.Strategy
{
    internal sealed class FileIndexerICDStrategy : AbstractFileIndexerStrategy, IListStrategy
    {
        public FileIndexerICDStrategy(string rootDirectory, BackgroundOperation owner)
        {
            Owner = owner;
            RootDirectory = rootDirectory;
        }

        public FileIndexerICDStrategy(BackgroundOperation owner)
            : this(string.Empty, owner) { }

        protected override void GetListRecurent(FileInfo file, List<IElement> elementList)
        {
            if (file == null || string.IsNullOrEmpty(file.Extension))
                return;

            if (Owner.CancellationPending)
                return;

            try
            {
                // The extension test ignores case, so ".ICD" is accepted too.
                if (!file.Extension.EndsWith(".icd", StringComparison.InvariantCultureIgnoreCase))
                    return;

                var relativeDirectory = RootDirectory.EndsWith(Path.DirectorySeparatorChar.ToString()) ? string.Empty : Path.DirectorySeparatorChar.ToString();                
                var IEDFileSource = file.FullName.Replace(RootDirectory + relativeDirectory, string.Empty);

                int subStrIndex;
                string directoryName;
                
                // The protocol digit is the second-to-last character of the folder name, taken
                // from the parent folder for brand directories. For example, "Relay_30" has length
                // 8, so index 6 gives "3".
                if (Supplier.IsInBrandDirectory(file))
				{
					subStrIndex = file.Directory.Parent.Name.Length - 2;
					directoryName = file.Directory.Parent.Name.Substring(subStrIndex, 1);
				}
				else
				{
					subStrIndex = file.DirectoryName.Length - 2;
					directoryName = file.DirectoryName.Substring(subStrIndex, 1);
				}

                string deviceTypeName = null;
                string version = null;

                // The whole file is parsed here; a file without a usable IED type yields no name
                // and is skipped.
                getDeviceTypeName(file, out deviceTypeName, out version);

                if (string.IsNullOrEmpty(deviceTypeName))
                    return;

                // "3" files the ICD under protocol "IEC870-5-103" and "4" files it under
                // "Courier"; any other character logs an error with the file's directory and adds
                // nothing.
                if (directoryName.Equals("3", StringComparison.InvariantCultureIgnoreCase))
                {
                    IEC103ICD icdFile = new IEC103ICD(IEDFileSource, RootDirectory, file.Length);
                    icdFile.Version = version;

			        // The lookup runs outside the lock; only adding a new type to the shared list
			        // is locked.
			        DeviceType nType = elementList.Find(Predicates.ElementHasNameProtocol(deviceTypeName, "IEC870-5-103")) as DeviceType;

			        if (nType == null)
			        {
				        nType = new DeviceType(deviceTypeName, "IEC870-5-103");

				        lock (thisLock)
					        elementList.Add(nType);
			        }

                    icdFile.MD5 = ChecksumUtils.GetMD5HashFromFile(file.FullName);
                    icdFile.SupplierName = Supplier.GetSupplierName(file, RootDirectory);
                    icdFile.ModificationDate = file.LastWriteTimeUtc;

			        // Same supplier rule as the Courier strategy: comma-separated, and appended
			        // only when not already contained as a substring.
			        lock (thisLock)
                    {
				        nType.ModelFiles.Add(icdFile);

                        if (string.IsNullOrEmpty(icdFile.SupplierName))
                            ;
                        else if (string.IsNullOrEmpty(nType.Suppliers))
                            nType.Suppliers = icdFile.SupplierName;
                        else if (!nType.Suppliers.Contains(icdFile.SupplierName))
                            nType.Suppliers += ", " + icdFile.SupplierName;
                    }

			        // The first file in a language creates its size entry; later files add their
			        // Size to it.
			        var language = nType.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(icdFile.Language));

			        if (language == null)
				        nType.AvalibleLanguages.Add(new Language(icdFile.Language, icdFile.Size));
			        else
				        language.Size += icdFile.Size;
                }
                else if (directoryName.Equals("4", StringComparison.InvariantCultureIgnoreCase))
                {
                    CourierICD icdFile = new CourierICD(IEDFileSource, RootDirectory, file.Length);
                    icdFile.Version = version;

                    DeviceType nType = elementList.Find(Predicates.ElementHasNameProtocol(deviceTypeName, "Courier")) as DeviceType;

                    if (nType == null)
                    {
                        nType = new DeviceType(deviceTypeName, "Courier");

                        lock (thisLock)
                            elementList.Add(nType);
                    }

                    icdFile.SupplierName = Supplier.GetSupplierName(file, RootDirectory);
                    icdFile.MD5 = ChecksumUtils.GetMD5HashFromFile(file.FullName);
                    icdFile.ModificationDate = file.LastWriteTimeUtc;

                    lock (thisLock)
                    {
                        nType.ModelFiles.Add(icdFile);

                        if (string.IsNullOrEmpty(icdFile.SupplierName))
                            ;
                        else if (string.IsNullOrEmpty(nType.Suppliers))
                            nType.Suppliers = icdFile.SupplierName;
                        else if (!nType.Suppliers.Contains(icdFile.SupplierName))
                            nType.Suppliers += ", " + icdFile.SupplierName;
                    }

                    var language = nType.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(icdFile.Language));

                    if (language == null)
                        nType.AvalibleLanguages.Add(new Language(icdFile.Language, icdFile.Size));
                    else
                        language.Size += icdFile.Size;
                }
                else
                    TORVATRALog.Error(string.Format("{0}: {1}", LanguageResources.GetString("Unknown"), file.DirectoryName));
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("Exception happen when try list Modbus files. Exception message {0}", ex.Message));
            }
        }

        /// <summary>
        /// Reads the device type name and version from the ICD XML. Both stay null when there is no
        /// IED child of the root element or no "type" attribute; the version also stays null
        /// without a "configVersion" attribute.
        /// </summary>
        private void getDeviceTypeName(FileInfo file, out string deviceTypeName, out string deviceTypeVersion)
        {
            deviceTypeName = deviceTypeVersion = null;

            if (string.IsNullOrEmpty(file.FullName))
                return;

            var xmlDoc = new XmlDocument();
            // With a null resolver, external resources referenced by the XML are not fetched while
            // it loads.
            xmlDoc.XmlResolver = null;

            if (File.Exists(file.FullName))
            {
                using (FileStream fs = new FileStream(file.FullName, FileMode.Open, FileAccess.Read))
                    xmlDoc.Load(fs);
            }

            XmlNodeList xmlNodeList = xmlDoc.DocumentElement.ChildNodes;
            XmlNode iedNode = null;

            // Only direct children of the root element are checked; the first one named "IED",
            // ignoring case, is used.
            foreach (XmlNode nd in xmlNodeList)
            {
                if (nd.Name.Equals("IED", StringComparison.InvariantCultureIgnoreCase))
                {
                    iedNode = nd;
                    break;
                }
            }

            if (iedNode == null)
                return;
          
            var typeNode = iedNode.Attributes.GetNamedItem("type");

            if (typeNode == null)
                return;

            // Removes the first "x " (two characters, any case) from the type; for example, "ABx
            // 1" becomes "AB1".
            int xReplaceIndex = typeNode.Value.IndexOf("x ", StringComparison.InvariantCultureIgnoreCase);

            if (xReplaceIndex == -1)
                deviceTypeName = typeNode.Value;
            else
                deviceTypeName = typeNode.Value.Remove(xReplaceIndex, 2);

            var versionNode = iedNode.Attributes.GetNamedItem("configVersion");

            if (versionNode == null)
                return;

            // The version is the two characters after the first "v" or "V"; for example, "v12.3"
            // gives "12". Without a "v", the whole value is used.
            int vReplaceIndex = versionNode.Value.IndexOf("v", StringComparison.InvariantCultureIgnoreCase);

            if (vReplaceIndex == -1)
                deviceTypeVersion = versionNode.Value;
            else
                deviceTypeVersion = versionNode.Value.Substring(vReplaceIndex + 1, 2);
        }

        public void List(List<IElement> elementList, GroupContainer mGroup, out string indexVersion, out string indexId, string validationSchema)
        {
            // The whole root is walked rather than a subfolder, only when it exists; the out
            // values are always returned empty.
            if (elementList == null)
                throw new ArgumentNullException("elementList");

            indexId = string.Empty;
            indexVersion = string.Empty;

            if (Directory.Exists(RootDirectory))
                GetListRecurent(new DirectoryInfo(RootDirectory), elementList);
        }
    }
}
