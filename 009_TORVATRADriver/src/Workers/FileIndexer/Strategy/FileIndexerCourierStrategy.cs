/*
 * Indexes the files found under the configured Courier folder of the root into device-type
 * elements with protocol "Courier". For each file, the type name is taken from its folder, a
 * matching DeviceType is found in the list or created, and a model-file object chosen by extension
 * is filled with its checksum, supplier and write time before being added. SET files also bring in
 * the RDF files they reference. An exception for one file is traced and swallowed, so the walk
 * continues with the next file.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Schema;
using System.Xml.Serialization;
using TORVATRA.Driver.Abstract;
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

namespace TORVATRA.Driver.Workers.FileIndexer.Strategy
{
    internal sealed class FileIndexerCourierStrategy : AbstractFileIndexerStrategy, IListStrategy
    {
        public FileIndexerCourierStrategy(string rootDirectory, BackgroundOperation owner)
        {
            // Owner is set before RootDirectory because the RootDirectory setter reports progress
            // through Owner.
            Owner = owner;
            RootDirectory = rootDirectory;
        }

        protected override void GetListRecurent(FileInfo file, List<IElement> elementList)
        {
            if (file == null || string.IsNullOrEmpty(file.Extension))
                return;

            if (Owner.CancellationPending)
                return;

            try
            {
                AbstractModelFile nFile = null;
                string deviceTypeIndex;

                // The type name is the file's folder, or that folder's parent when the file sits
                // in a brand directory. A name starting with a digit is replaced by the parent
                // folder name; for example, a file in "Dev\1\" is filed under "Dev".
                if (!Supplier.IsInBrandDirectory(file))
                    deviceTypeIndex = file.Directory.Name;
                else
                    deviceTypeIndex = file.Directory.Parent.Name;

                if (char.IsDigit(deviceTypeIndex, 0))
                    deviceTypeIndex = file.Directory.Parent.Name;

                // The type is added to the list before it is known whether any file qualifies; the
                // check at the end removes it again if it stays empty.
                DeviceType nType = elementList.Find(Predicates.ElementHasNameProtocol(deviceTypeIndex, "Courier")) as DeviceType;

                if (nType == null)
                {
                    nType = new DeviceType(deviceTypeIndex, "Courier");
                    elementList.Add(nType);
                }

                // The prefix to strip is the root plus a separator, unless the root already ends
                // in one. Either way, root "C:\idx" and file "C:\idx\A\b.dnp" give the relative
                // source "A\b.dnp".
                var relativeDirectory = RootDirectory.EndsWith(Path.DirectorySeparatorChar.ToString()) ? string.Empty : Path.DirectorySeparatorChar.ToString();
                var fileSource = file.FullName.Replace(RootDirectory + relativeDirectory, string.Empty);

                // A file already recorded under this type by its relative source leaves nFile null
                // and is not added twice.
                if (!nType.ModelFiles.Exists(Predicates.ModelFileHasName(fileSource)))
                {
                    // The extension is matched without its dot and upper-cased; an extension with
                    // no case leaves nFile null.
                    switch (file.Extension.Substring(1).ToUpper())
                    {
                        case "DNP":
                            nFile = new CourierDNP(fileSource, RootDirectory, file.Length);
                            break;

                        case "GSL":
                            nFile = new CourierGSL(fileSource, RootDirectory, file.Length);
                            break;

                        case "LNG":
                            nFile = new CourierLNG(fileSource, RootDirectory, file.Length);
                            break;

                        case "CEL":
                            nFile = new CourierCEL(fileSource, RootDirectory, file.Length);
                            break;

                        case "PSL":
                            nFile = new CourierPSL(fileSource, RootDirectory, file.Length);
                            break;

                        case "SET":
                            nFile = new CourierSET(fileSource, RootDirectory, file.Length);

                            // RDF files referenced by the SET file are added to the type before
                            // the SET file itself.
                            AddRDFFiles(nFile as CourierSET, nType);

                            break;

                        case "DBF":
                            nFile = new CourierDBF(fileSource, RootDirectory, file.Length);
                            break;
                    }
                }


                if (nFile != null)
                {
                    nFile.MD5 = ChecksumUtils.GetMD5HashFromFile(file.FullName);
                    nFile.SupplierName = Supplier.GetSupplierName(file, RootDirectory);
                    nFile.ModificationDate = file.LastWriteTimeUtc;

                    // The lock guards ModelFiles and the comma-separated Suppliers text. A
                    // supplier is appended only when the text does not already contain it as a
                    // substring.
                    lock (thisLock)
                    {
                        nType.ModelFiles.Add(nFile);

                        if (string.IsNullOrEmpty(nFile.SupplierName))
                            ;
                        else if (string.IsNullOrEmpty(nType.Suppliers))
                            nType.Suppliers = nFile.SupplierName;
                        else if (!nType.Suppliers.Contains(nFile.SupplierName))
                            nType.Suppliers += ", " + nFile.SupplierName;
                    }

                    // Sizes are totalled per language: the first file in a language creates the
                    // entry, and later files add their Size to it.
                    var language = nType.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(nFile.Language));

                    if (language == null)
                        nType.AvalibleLanguages.Add(new Language(nFile.Language, nFile.Size));
                    else
                        language.Size += nFile.Size;

                }

                // Drops a type left with no model files, for example one created for a file whose
                // extension matched no case.
                if (nType.ModelFiles.Count == 0)
                    elementList.Remove(nType);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("Exception happen when try list Modbus files. Exception message {0}", ex.Message));
            }
        }

        /// <summary>
        /// Finds the RDF folder for a SET file. The part of each install-path setting from its
        /// first separator on, with all separators removed, gives a folder name. For example,
        /// "X\Settings" gives "Settings" and "X\RDF" gives "RDF". A SET source of
        /// "Dev\Settings\a.set" is cut at "Settings" to "Dev\", and the RDF files are then looked
        /// for in root\Dev\RDF.
        /// </summary>
        private void AddRDFFiles(CourierSET settingsFile, DeviceType nType)
        {
            if (settingsFile == null || settingsFile.RDFFiles == null || settingsFile.RDFFiles.Count == 0)
                return;

            // get relative path with general device type folder in set file
            var setSettingsPath = Settings.Default.CourierSettingsInstallPath.Substring(Settings.Default.CourierSettingsInstallPath.IndexOf(Path.DirectorySeparatorChar));
            var relativeSetSettingsDirectory = setSettingsPath.Replace(Path.DirectorySeparatorChar.ToString(), string.Empty);
            
			// add settings with id of type for rdf directory                        
			var rdfInstallPath = Settings.Default.CourierRDFInstallPath.Substring(Settings.Default.CourierRDFInstallPath.IndexOf(Path.DirectorySeparatorChar));
			var relativeRDFDirectory = rdfInstallPath.Replace(Path.DirectorySeparatorChar.ToString(), string.Empty);

			var mainNameIndex = settingsFile.FileSource.Remove(settingsFile.FileSource.IndexOf(relativeSetSettingsDirectory));
            var forRdfIndexingPath = Path.Combine(mainNameIndex, relativeRDFDirectory);
            var dirRdfFilesPath = Path.Combine(RootDirectory, forRdfIndexingPath);

            foreach (var nameRDF in settingsFile.RDFFiles)
            {
                var fileRDF = new FileInfo(Path.Combine(dirRdfFilesPath, nameRDF));

                // A missing RDF file is looked for in each direct subfolder of the RDF folder, and
                // the first match is used; deeper levels are not searched.
                if (!fileRDF.Exists)
                {
                    foreach (var directory in Directory.GetDirectories(dirRdfFilesPath))
                    {
                        if (File.Exists(Path.Combine(directory, nameRDF)))
                        {
                            fileRDF = new FileInfo(Path.Combine(directory, nameRDF));
                            break;
                        }
                    }
                }

                if (fileRDF.Exists)
                {
                    var relativeDirectory = RootDirectory.EndsWith(Path.DirectorySeparatorChar.ToString()) ? string.Empty : Path.DirectorySeparatorChar.ToString();
                    var rdfFilesSource = fileRDF.FullName.Replace(RootDirectory + relativeDirectory, string.Empty);

                    CourierRDF rdfFile = new CourierRDF(rdfFilesSource, fileRDF.Length);
                    rdfFile.SupplierName = Supplier.GetSupplierNameFromRelativeFilePath(rdfFilesSource);
                    rdfFile.ModificationDate = fileRDF.LastWriteTimeUtc;

                    // Attaches the model numbers that the SET header maps to this RDF name, when
                    // it has any.
                    if (settingsFile.Header.RdfFilesToS1Models.ContainsKey(nameRDF))
                        rdfFile.AddModelNumbers(settingsFile.Header.RdfFilesToS1Models[nameRDF]);


                    // An RDF file already listed under the type by its relative source is not
                    // added again.
                    if (nType != null && !nType.ModelFiles.Exists(Predicates.ModelFileHasName(rdfFile.FileSource)))
                    {
                        lock (thisLock)
                            nType.ModelFiles.Add(rdfFile);
                    }
                }
            }
        }

        public void List(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
        {
            // The out values are always returned empty; only the Courier subfolder of the root is
            // walked, and only when it exists.
            if (elementList == null)
                throw new ArgumentNullException("elementList");

            indexId = string.Empty;
            indexVersion = string.Empty;

			var courierPath = Path.Combine(RootDirectory, Settings.Default.CourierPath);

            if (Directory.Exists(courierPath))
                GetListRecurent(new DirectoryInfo(courierPath), elementList);
        }
    }
}
