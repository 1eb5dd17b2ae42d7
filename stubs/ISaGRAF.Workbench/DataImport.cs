// Stand-in for the logic workbench SDK (a host program): the exported project files as the
// import reads them, the export summary, and the zip packing of an export.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;
using ISaGRAF.ISaGRAF5.Control.Iec61131;
using ISaGRAF.ISaGRAF5.Workbench.ImportExport.GUI.Options;
using log4net;

namespace ISaGRAF.ISaGRAF5.DataImport.Xml
{
    /// <summary>
    /// An element of an exported project file.
    /// </summary>
    public interface IXFile
    {
        string FilePath { get; }

        string Name { get; }

        string FullName { get; }
    }

    public abstract class XFile : IXFile
    {
        protected XFile(string filePath, XElement element, string parentFullName)
        {
            FilePath = filePath;
            Element = element;
            Name = (string)element.Attribute("name");
            FullName = parentFullName == null ? Name : parentFullName + "." + Name;
        }

        public XElement Element { get; }

        public string FilePath { get; }

        public string Name { get; }

        public string FullName { get; }
    }

    public class XProjectFile : XFile
    {
        public XProjectFile(ImportOptions options, string projectFile) : this(projectFile, LoadRoot(projectFile))
        {
            Options = options;
        }

        private XProjectFile(string projectFile, XElement root) : base(projectFile, root, null)
        {
            Configurations = root.Elements("Configuration").Select(e => new XConfigurationFile(projectFile, e, FullName)).ToList();
        }

        public ImportOptions Options { get; }

        public bool IsImporting { get; set; }

        public List<XConfigurationFile> Configurations { get; }

        /// <summary>
        /// The element with that full name, or null.
        /// </summary>
        public IXFile FindXElement(string fullName)
        {
            return AllFiles().FirstOrDefault(f => f.FullName == fullName);
        }

        /// <summary>
        /// Writes back the project file as the import left it.
        /// </summary>
        public void SaveHierarchy()
        {
            Element.Document?.Save(FilePath);
        }

        private IEnumerable<IXFile> AllFiles()
        {
            yield return this;
            foreach (var configuration in Configurations)
            {
                yield return configuration;
                foreach (var resource in configuration.Resources)
                {
                    yield return resource;
                    foreach (var pou in resource.Pous)
                    {
                        yield return pou;
                    }
                }
            }
        }

        private static XElement LoadRoot(string projectFile)
        {
            var root = XDocument.Load(projectFile).Root;
            if (root == null || root.Name.LocalName != "Project")
            {
                throw new ArgumentException("Not a project file: " + projectFile);
            }

            return root;
        }
    }

    public class XConfigurationFile : XFile
    {
        public XConfigurationFile(string filePath, XElement element, string parentFullName) : base(filePath, element, parentFullName)
        {
            Resources = element.Elements("Resource").Select(e => new XResourceFile(filePath, e, FullName)).ToList();
        }

        public List<XResourceFile> Resources { get; }
    }

    public class XResourceFile : XFile
    {
        public XResourceFile(string filePath, XElement element, string parentFullName) : base(filePath, element, parentFullName)
        {
            Pous = element.Elements("Pou").Select(e => new XPouFile(filePath, e, FullName)).ToList();
        }

        public List<XPouFile> Pous { get; }
    }

    public class XPouFile : XFile
    {
        public XPouFile(string filePath, XElement element, string parentFullName) : base(filePath, element, parentFullName)
        {
            PouRef = new XPouReference(this);
        }

        public XPouReference PouRef { get; }

        /// <summary>
        /// POUs this one calls; the stand-in keeps no call graph.
        /// </summary>
        public List<XPouFile> AllDependsOnPouFiles { get; } = new List<XPouFile>();
    }

    public class XPouReference
    {
        private readonly XPouFile file;

        public XPouReference(XPouFile file)
        {
            this.file = file;
        }

        public Isa5Pou CreateAndAddPou(Isa5Resource resource)
        {
            var pou = new Isa5Pou(file.Name);
            resource.Pous.Add(pou);
            return pou;
        }
    }

    /// <summary>
    /// The version header of an exported file ("version" attribute of its root).
    /// </summary>
    public class XVersionBasicElement
    {
        public XElement Element { get; set; }

        public string FileVersion => (string)Element?.Attribute("version");

        public string Name => (string)Element?.Attribute("name");
    }

    public static class XVersionValidator
    {
        public const string CurrentVersion = "1.0";

        /// <summary>
        /// Files without a version and files of the current version can be read.
        /// </summary>
        public static bool ValidateVersion(XVersionBasicElement element, string version, string name)
        {
            return string.IsNullOrEmpty(version) || version == CurrentVersion;
        }
    }
}

namespace ISaGRAF.ISaGRAF5.DataImport.Xml.Model
{
    public class XProject
    {
        public XElement Element { get; set; }
    }
}

namespace ISaGRAF.ISaGRAF5.DataImport.Xml.Summary
{
    /// <summary>
    /// One exported element of a summary.
    /// </summary>
    public class XRootElement
    {
        public XRootElement() : this(new XElement("Root"))
        {
        }

        internal XRootElement(XElement element)
        {
            Element = element;
        }

        public XElement Element { get; }

        public string FullName
        {
            get => (string)Element.Attribute("fullName");
            set => Element.SetAttributeValue("fullName", value);
        }

        public bool OnlyVariables
        {
            get => (bool?)Element.Attribute("onlyVariables") ?? false;
            set => Element.SetAttributeValue("onlyVariables", value);
        }
    }

    /// <summary>
    /// Summary.xml of an export: the project file name and the exported elements. The roots are
    /// kept in Element as they are added.
    /// </summary>
    public class XSummary
    {
        private XElement element = new XElement("Summary");
        private ObservableCollection<XRootElement> roots;

        public XElement Element
        {
            get => element;
            set
            {
                element = value;
                roots = null;
            }
        }

        public string ProjectFile
        {
            get => (string)Element.Attribute("projectFile");
            set => Element.SetAttributeValue("projectFile", value);
        }

        public ObservableCollection<XRootElement> Roots
        {
            get
            {
                if (roots == null)
                {
                    roots = new ObservableCollection<XRootElement>(Element.Elements("Root").Select(e => new XRootElement(e)));
                    roots.CollectionChanged += (s, e) =>
                    {
                        if (e.Action == NotifyCollectionChangedAction.Add)
                        {
                            foreach (XRootElement root in e.NewItems)
                            {
                                Element.Add(root.Element);
                            }
                        }
                    };
                }

                return roots;
            }
        }

        /// <summary>
        /// Unpacks the export archive into a folder named after it under destinationFolder and
        /// returns that folder; null when the archive holds nothing.
        /// </summary>
        public static string UnzipAndUpdateToXml(string archivePath, string destinationFolder, string password)
        {
            if (!File.Exists(archivePath))
            {
                throw new FileNotFoundException("Export archive not found.", archivePath);
            }

            var folder = Path.Combine(destinationFolder ?? Path.GetTempPath(), Path.GetFileNameWithoutExtension(archivePath));
            if (Directory.Exists(folder))
            {
                Directory.Delete(folder, true);
            }

            ZipFile.ExtractToDirectory(archivePath, folder);
            return Directory.EnumerateFiles(folder, "*", SearchOption.AllDirectories).Any() ? folder : null;
        }
    }
}

namespace ISaGRAF.Compression.Util
{
    /// <summary>
    /// Packs an export folder. Password protection is not available in the stand-in: a
    /// compression asked for one fails.
    /// </summary>
    public class IsaCompression
    {
        private readonly string folder;
        private readonly ILog logger;

        public IsaCompression(string folder, ILog logger)
        {
            this.folder = folder;
            this.logger = logger;
        }

        public bool SetZipPassword { get; set; }

        public string ZipPassword { get; set; }

        public bool CompressZip(string archivePath)
        {
            if (SetZipPassword)
            {
                logger?.Error("IsaCompression.CompressZip  password-protected archives are not supported");
                return false;
            }

            if (File.Exists(archivePath))
            {
                File.Delete(archivePath);
            }

            ZipFile.CreateFromDirectory(folder, archivePath);
            return true;
        }
    }
}

namespace ISaGRAF.ISaGRAF5.Workbench.ImportExport.GUI.Options
{
    public class ImportOptions
    {
        public ImportOptions(string filePath, ISaGRAF.Acf.Core.DistributedComponents.AcfCorePortArguments arguments)
        {
            FilePath = filePath;
            Arguments = arguments;
        }

        public string FilePath { get; }

        public ISaGRAF.Acf.Core.DistributedComponents.AcfCorePortArguments Arguments { get; }
    }

    /// <summary>
    /// Import/export settings of the workbench.
    /// </summary>
    public class IeOptions
    {
        public static IeOptions Instance { get; } = new IeOptions();

        /// <summary>
        /// A device of another name is imported into the first device.
        /// </summary>
        public bool MonoDeviceAndResource { get; set; } = true;

        /// <summary>
        /// A device is imported as a whole project.
        /// </summary>
        public bool DeviceAsProject { get; set; }
    }
}

namespace ISaGRAF.ISaGRAF5.Workbench.ImportExport.GUI.Model
{
    using ISaGRAF.Acf.Control;
    using ISaGRAF.ISaGRAF5.DataImport.Xml;

    public class ImportedData
    {
        public ImportedData(ImportedData parent)
        {
            Parent = parent;
        }

        public ImportedData Parent { get; }

        /// <summary>
        /// The device the import goes into.
        /// </summary>
        public object Destination { get; set; }

        /// <summary>
        /// The library element the import was started on.
        /// </summary>
        public object SelectedDestination { get; set; }

        public XProjectFile Source { get; set; }
    }

    /// <summary>
    /// One element to import and where it goes: a project or device into the library, a
    /// resource into the device, a POU into the device's resource; a child into its parent's
    /// counterpart.
    /// </summary>
    public class ImportedItem
    {
        public ImportedData Root { get; set; }

        public ImportedItem Parent { get; set; }

        public IXFile Element { get; set; }

        public string Name => Element?.Name;

        public bool IsCheckBoxEnabled { get; set; }

        public object ImageSource { get; set; }

        public bool OnlyVariables { get; set; }

        public ObservableCollection<ImportedItem> Children { get; } = new ObservableCollection<ImportedItem>();

        public int DependencyLevel => Parent == null ? 0 : Parent.DependencyLevel + 1;

        public object Destination
        {
            get
            {
                if (Parent != null)
                {
                    return FindChild(Parent.Destination, Parent.Name) ?? Parent.Destination;
                }

                switch (Element)
                {
                    case XProjectFile _:
                    case XConfigurationFile _:
                        return Root.SelectedDestination;
                    case XResourceFile _:
                        return Root.Destination;
                    default:
                        return (Root.Destination as IAcfConfiguration)?.Resources.FirstOrDefault() ?? Root.Destination;
                }
            }
        }

        private static object FindChild(object container, string name)
        {
            switch (container)
            {
                case Isa5Library library:
                    return library.Configurations.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.InvariantCultureIgnoreCase));
                case IAcfConfiguration configuration:
                    return configuration.Resources.FirstOrDefault(r => string.Equals(r.Name, name, StringComparison.InvariantCultureIgnoreCase));
                default:
                    return null;
            }
        }
    }
}
