/*
 * Moves IEC 61131 elements of an ISaGRAF project in and out of archives. Export serializes an
 * element into a random temporary folder, writes a Summary.xml naming the project file and the
 * exported root, compresses the folder to the target path and deletes the folder. Import unpacks
 * an archive beside the destination document and reads that Summary.xml back. It builds a tree of
 * ImportedItem nodes for each listed root, then deserializes the top-level items into a matching
 * or newly created library, configuration, resource or POU, ordered by dependency level.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using ISaGRAF.Acf;
using ISaGRAF.Acf.Control;
using ISaGRAF.Acf.Control.Iec61131;
using ISaGRAF.Acf.Core;
using ISaGRAF.Acf.Core.Authoring;
using ISaGRAF.Acf.Core.DistributedComponents;
using ISaGRAF.Acf.Core.Shell;
using ISaGRAF.Compression.Util;
using ISaGRAF.ISaGRAF5.Control.Iec61131;
using ISaGRAF.ISaGRAF5.DataImport.Xml;
using ISaGRAF.ISaGRAF5.DataImport.Xml.Model;
using ISaGRAF.ISaGRAF5.DataImport.Xml.Summary;
using ISaGRAF.ISaGRAF5.Workbench.ImportExport.GUI.Model;
using ISaGRAF.ISaGRAF5.Workbench.ImportExport.GUI.Options;
using log4net;
using System.IO;
using System.Xml.Linq;

namespace IsagrafAutomatedImportExportAddin
{
    internal class ImportExportService
    {
        /// <summary>
        /// Does nothing when the element is not found in the solution tree. Any exception from the
        /// export is reported through the UI shell rather than rethrown, and the archive is written
        /// without a password.
        /// </summary>
        public static void Export(IAcfServiceProviderElement elementRef, IAcfSolution solution, IAcfUIShell uiShell, ILog logger, string dest7zPath)
        {
            var treeNode = solution.FindTreeNode(elementRef);
            if (treeNode != null)
            {
                var element = (IAcfSymbolicElement)elementRef;
                try
                {
                    ExportElement(element, logger, dest7zPath, null);
                }
                catch (Exception e)
                {
                    uiShell.ReportError("IsagrafAutomatedImportExportAddin.Export error", e, typeof(ImportExportService), string.Empty);
                }
            }
        }

        /// <summary>
        /// Returns silently unless the target is an IEC 61131 library with at least one
        /// configuration, and the first configuration becomes the destination of the root data. The
        /// hierarchy is saved after the import runs even when it fails, and a failure is reported
        /// as an error with no exception attached.
        /// </summary>
        public static void Import(IAcfServiceProviderElement acfServiceProviderElement, IAcfUIShell uiShell, string source7zPath)
        {
            var library = acfServiceProviderElement as IAcf61131Library;

            if (library == null)
                return;
            if (library.Configurations.Count <= 0)
                return;
            var item = library.Configurations[0];

            XSummary summary;
            // A null source means unpacking or loading failed, and SetSource has already reported
            // the error.
            var source = SetSource(source7zPath, acfServiceProviderElement.Root.Document.Moniker, uiShell, out summary);
            if (source == null)
                return;
            var rootData = new ImportedData(null) { Destination = item, SelectedDestination = acfServiceProviderElement, Source = source };
            var items = FillRootItems(rootData, source, summary);

            var resultImport = Import(source, items);

            source.SaveHierarchy();
            if (!resultImport)
                uiShell.ReportError(@"IsagrafAutomatedImportExportAddin.Import failed", null, typeof(ImportExportService), string.Empty);
        }

        /// <summary>
        /// Unzips the archive into the folder of the destination document, loads Summary.xml from
        /// the extracted folder and opens the project file it names with recursive,
        /// annex-including, identity-preserving options. It returns null after reporting a missing
        /// file, or an ArgumentException raised while building the project file.
        /// </summary>
        private static XProjectFile SetSource(string sourcePath, string destinationName, IAcfUIShell uiShell, out XSummary summary)
        {
            summary = null;

            try
            {
                var xmlSourcePath = XSummary.UnzipAndUpdateToXml(sourcePath, Path.GetDirectoryName(destinationName), null);

                if (xmlSourcePath == null)
                    return null;

                var summaryXDocument = XDocument.Load(Path.Combine(xmlSourcePath, "Summary.xml"));
                summary = new XSummary { Element = summaryXDocument.Root };

                var projectFile = Path.Combine(xmlSourcePath, summary.ProjectFile);
                var project = new XProject { Element = XDocument.Load(projectFile).Root };

                var args = new AcfCorePortArguments
                {
                    FilePath = projectFile,
                    ProjectFilePath = projectFile,
                    Recursive = true,
                    IsIncludingAnnex = true,
                    PreserveIdentity = true
                };

                var options = new ImportOptions(args.FilePath, args);

                try
                {
                    return new XProjectFile(options, projectFile);
                }
                catch (ArgumentException e)
                {
                    uiShell.ReportError("IsagrafAutomatedImportExportAddin.Import error", e, typeof(ImportExportService), string.Empty);
                }

            }
            catch (FileNotFoundException e)
            {
                uiShell.ReportError("IsagrafAutomatedImportExportAddin.Import error", e, typeof(ImportExportService), string.Empty);
            }

            return null;
        }

        /// <summary>
        /// Picks the port an item is deserialized into, by destination and element type.
        /// Variables-only items and whole projects use the destination itself. A configuration file
        /// goes to the library configuration of the same name, compared case-insensitively, or else
        /// to a new one. A resource file goes to a same-named resource or a new one, and a POU file
        /// to a same-named POU or one created from its reference. Any other pairing throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        private static IAcfCorePort FindOrCreateCorePort(ImportedItem item)
        {
            if (item.OnlyVariables)
                return (IAcfCorePort)item.Destination;
            if (item.Destination is Isa5Library && item.Element is XProjectFile)
                return (IAcfCorePort)item.Destination;

            if (item.Destination is Isa5Library && item.Element is XConfigurationFile)
            {
                var iso5Lib = (Isa5Library)item.Destination;
                var device = iso5Lib.Configurations.FirstOrDefault(c => c.Name.Equals(item.Name, StringComparison.InvariantCultureIgnoreCase));
                // With the mono device option, an unmatched name falls back to the library's first
                // configuration. For example, importing "PLC2" into a library holding only "PLC1"
                // targets "PLC1".
                if (device == null && IeOptions.Instance.MonoDeviceAndResource)
                    device = iso5Lib.Configurations.First();

                if (device != null)
                {
                    // With the device-as-project option the configuration's root is used, which
                    // pairs with GetItemFilePath returning the whole project file for this case.
                    if (IeOptions.Instance.DeviceAsProject)
                        return (IAcfCorePort)device.Root;
                    return (IAcfCorePort)device;
                }

                // With no match, a new configuration is created, named after the item and added to
                // the library before it is returned.
                var result = (IAcfConfiguration)iso5Lib.CreateConfiguration();
                result.Name = item.Name;
                iso5Lib.Configurations.Add(result);

                return (IAcfCorePort)result;
            }

            if (item.Destination is IAcfConfiguration && item.Element is XResourceFile)
            {
                var device = (IAcfConfiguration)item.Destination;
                var resource = device.Resources.FirstOrDefault(c => c.Name.Equals(item.Name, StringComparison.InvariantCultureIgnoreCase));
                if (resource != null)
                    return (IAcfCorePort)resource;

                var result = device.CreateResource();
                result.Name = item.Name;
                device.Resources.Add(result);

                return (IAcfCorePort)result;
            }

            if (!(item.Destination is IAcfResource) || !(item.Element is XPouFile))
                throw new ArgumentOutOfRangeException("item");

            var iso5Resource = (Isa5Resource)item.Destination;

            return (IAcfCorePort)iso5Resource.Pous.FirstOrDefault(c => c.Name.Equals(item.Name, StringComparison.InvariantCultureIgnoreCase)) 
                ?? (IAcfCorePort)((XPouFile)item.Element).PouRef.CreateAndAddPou(iso5Resource);
        }

        /// <summary>
        /// Builds one top-level item per root listed in the summary, each located by its full name
        /// in the project file, and returns null if either input is null.
        /// </summary>
        private static ObservableCollection<ImportedItem> FillRootItems(ImportedData rootPrj, XProjectFile source, XSummary summary)
        {
            var result = new ObservableCollection<ImportedItem>();

            if (source == null || summary == null)
                return null;

            foreach (var rootElement in summary.Roots)
            {
                var xRootElement = source.FindXElement(rootElement.FullName);
                var rootItem = AddChildElement(rootPrj, null, result, xRootElement);
                // The variables-only flag comes from the summary, and it later makes Import append
                // variables instead of bringing the full content.
                rootItem.OnlyVariables = rootElement.OnlyVariables;

                // POU roots get their dependent POU files attached as children.
                var xRootPou = xRootElement as XPouFile;
                if (xRootPou == null)
                    continue;
                foreach (var child in xRootPou.AllDependsOnPouFiles)
                    AddChildElement(rootPrj, rootItem, rootItem.Children, child);
            }

            return result;
        }

        /// <summary>
        /// Creates the item, adds it to the given collection and recurses through the project,
        /// configuration and resource levels. A project root therefore gets configurations, then
        /// resources, then POUs as descendants. The new item is returned so callers can attach more
        /// children.
        /// </summary>
        private static ImportedItem AddChildElement(ImportedData rootPrj, ImportedItem parent, ObservableCollection<ImportedItem> childs, IXFile rootElement)
        {
            var child = new ImportedItem { Root = rootPrj, Parent = parent, Element = rootElement, IsCheckBoxEnabled = true };
            childs.Add(child);
            child.ImageSource = null;

            var xProject = rootElement as XProjectFile;
            if (xProject != null)
                foreach (var grandChild in xProject.Configurations)
                    AddChildElement(rootPrj, child, child.Children, grandChild);

            var xConfig = rootElement as XConfigurationFile;
            if (xConfig != null)
                foreach (var grandChild in xConfig.Resources)
                    AddChildElement(rootPrj, child, child.Children, grandChild);

            var xResource = rootElement as XResourceFile;
            if (xResource != null)
                foreach (var grandChild in xResource.Pous)
                    AddChildElement(rootPrj, child, child.Children, grandChild);

            return child;
        }

        /// <summary>
        /// Deserializes each top-level item in ascending DependencyLevel order, so that elements
        /// others depend on are handled first. An item that fails its version check is skipped and
        /// makes the result false, while the remaining items are still imported. Any exception ends
        /// the loop and yields false, and a null source throws.
        /// </summary>
        public static bool Import(XProjectFile source, ObservableCollection<ImportedItem> rootItems)
        {
            if (source == null)
                throw new InvalidOperationException("Source cannot be null.");
            var items = rootItems.OrderBy(i => i.DependencyLevel).ToList();
            try
            {
                // IsImporting stays set on the source for the whole loop and is not reset here.
                source.IsImporting = true;
                var result = true;
                foreach (var item in items)
                {
                    var options = new AcfCorePortArguments { FilePath = GetItemFilePath(source, item) };
                    if (ValidateVersion(options))
                    {
                        var port = FindOrCreateCorePort(item);
                        options.ProjectFilePath = source.FilePath;
                        options.Recursive = true;
                        // Variables-only items are appended with password prompting suspended,
                        // while full items bring their annex instead.
                        if (item.OnlyVariables)
                        {
                            options.IsAppend = true;
                            options.SuspendPasswordForVariablesOnly = true;
                        }
                        else
                            options.IsIncludingAnnex = true;
                        options.PreserveIdentity = true;
                        port.Deserialize(options);
                    }
                    else
                        result = false;
                }
                return result;
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// Uses the project file instead of the item's own file when a configuration goes into a
        /// library under the device-as-project option. This matches the root port chosen in
        /// FindOrCreateCorePort.
        /// </summary>
        private static string GetItemFilePath(XProjectFile source, ImportedItem item)
        {
            if (item.Destination is IAcfLibrary && item.Element is XConfigurationFile && IeOptions.Instance.DeviceAsProject)
                return source.FilePath;
            return item.Element.FilePath;
        }

        /// <summary>
        /// Loads the item's XML and checks its version unless the arguments turn validation off. A
        /// missing or malformed file throws, and Import turns that into a false result.
        /// </summary>
        private static bool ValidateVersion(AcfCorePortArguments options)
        {
            var xDoc = XDocument.Load(options.FilePath);
            var root = new XVersionBasicElement { Element = xDoc.Root };
            return !options.ValidateVersion || XVersionValidator.ValidateVersion(root, root.FileVersion, root.Name);
        }

        #region Export

        /// <summary>
        /// Serializes into a temporary folder under the system temp path, named from a random file
        /// name with its dots replaced by underscores. It then compresses that folder to zipPath,
        /// with a password when one is given, removes the folder and returns the compressor's
        /// result.
        /// </summary>
        internal static bool ExportElement(IAcfSymbolicElement element, ILog logger, string zipPath, string password)
        {
            var tempPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName().Replace(".", "_"));
            var compressor = new IsaCompression(tempPath, logger);
            if (!string.IsNullOrEmpty(password))
            {
                compressor.SetZipPassword = true;
                compressor.ZipPassword = password;
            }
            Serialize(element, tempPath);

            var result = compressor.CompressZip(zipPath);
            if (Directory.Exists(tempPath))
                Directory.Delete(tempPath, true);
            return result;
        }

        /// <summary>
        /// Serializes through the port of the element's root. A library is written whole, while any
        /// other element is passed as the single root element so that the output is limited to it.
        /// </summary>
        private static void Serialize(IAcfSymbolicElement element, string tempPath)
        {
            var port = (IAcfCorePort)element.Root;
            if (element == null)
                throw new InvalidDataException("Could not provide a host");

            var args = new AcfCorePortArguments { FilePath = tempPath, Recursive = true, IsIncludingAnnex = true };
            if (!(element is IIsa5Library))
                args.RootElements.Add(element);

            port.Serialize(args);

            // Summary.xml records the project file name and the exported element's full name, and
            // SetSource and FillRootItems read these back on import.
            var summary = new XSummary { ProjectFile = port.FileDefaultName + port.FileDefaultExtension };
            var doc = new XDocument(summary.Element);
            summary.Roots.Add(new XRootElement { FullName = element.FullName });
            doc.Save(Path.Combine(tempPath, "Summary.xml"));
        }

        #endregion
    }

}
