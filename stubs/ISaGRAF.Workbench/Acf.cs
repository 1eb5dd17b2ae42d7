// Stand-in for the logic workbench SDK (a host program): the element, port and shell contracts
// the import/export add-in calls, with an in-memory project tree (library, configurations,
// resources, POUs) that the workbench would hold.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ISaGRAF.Acf.Control;
using ISaGRAF.Acf.Core;
using ISaGRAF.Acf.Core.DistributedComponents;

namespace ISaGRAF.Acf
{
    public interface IAcfDocument
    {
        /// <summary>
        /// Path of the project file.
        /// </summary>
        string Moniker { get; }
    }

    public interface IAcfElement
    {
        string Name { get; set; }

        string FullName { get; }

        IAcfElement Root { get; }

        IAcfDocument Document { get; }
    }

    public interface IAcfServiceProviderElement : IAcfElement
    {
    }

    /// <summary>
    /// The open solution of the workbench.
    /// </summary>
    public interface IAcfSolution
    {
        /// <summary>
        /// The tree node showing the element, or null when the element is not in the solution.
        /// </summary>
        object FindTreeNode(IAcfServiceProviderElement element);
    }

    public class AcfDocument : IAcfDocument
    {
        public AcfDocument(string moniker)
        {
            Moniker = moniker;
        }

        public string Moniker { get; }
    }

    public class AcfSolution : IAcfSolution
    {
        public List<IAcfElement> Projects { get; } = new List<IAcfElement>();

        public object FindTreeNode(IAcfServiceProviderElement element)
        {
            return element != null && Projects.Contains(element.Root) ? element : null;
        }
    }

    /// <summary>
    /// A node of the project tree; every node is a port that writes itself (and its children) to
    /// an XML file and reads them back.
    /// </summary>
    public abstract class AcfElement : IAcfServiceProviderElement, IAcfSymbolicElement, IAcfCorePort
    {
        protected AcfElement(string kind, string name)
        {
            Kind = kind;
            Name = name;
        }

        public string Kind { get; }

        public string Name { get; set; }

        public AcfElement Parent { get; internal set; }

        public string Body { get; set; }

        public string FullName => Parent == null ? Name : Parent.FullName + "." + Name;

        public IAcfElement Root => Parent == null ? this : Parent.Root;

        public IAcfDocument Document { get; set; }

        public string FileDefaultName => Name;

        public string FileDefaultExtension => ".xml";

        public abstract IEnumerable<AcfElement> ChildElements { get; }

        /// <summary>
        /// Writes the tree (or, with root elements, only the paths to them and their subtrees)
        /// to FilePath (a folder) as FileDefaultName + FileDefaultExtension.
        /// </summary>
        public void Serialize(AcfCorePortArguments arguments)
        {
            Directory.CreateDirectory(arguments.FilePath);
            var roots = arguments.RootElements.OfType<AcfElement>().ToList();
            var document = new XDocument(ToXml(roots));
            document.Save(Path.Combine(arguments.FilePath, FileDefaultName + FileDefaultExtension));
        }

        /// <summary>
        /// Reads the node of this element's kind and name from FilePath and takes its body and
        /// children; without IsAppend the body is replaced, with it only added children count.
        /// </summary>
        public void Deserialize(AcfCorePortArguments arguments)
        {
            var document = XDocument.Load(arguments.FilePath);
            var node = document.Descendants(Kind).FirstOrDefault(e => string.Equals((string)e.Attribute("name"), Name, StringComparison.InvariantCultureIgnoreCase))
                       ?? (document.Root.Name.LocalName == "Project" && this is Control.Iec61131.IAcf61131Library ? document.Root : null);
            if (node != null)
            {
                Merge(node, arguments.IsAppend);
            }
        }

        internal XElement ToXml(IList<AcfElement> roots)
        {
            var element = new XElement(Kind, new XAttribute("name", Name));
            if (Body != null)
            {
                element.Add(new XElement("Body", Body));
            }

            foreach (var child in ChildElements)
            {
                if (roots.Count == 0 || roots.Any(r => r == child || IsAncestor(child, r) || IsAncestor(r, child)))
                {
                    element.Add(child.ToXml(roots.Any(r => r == child || IsAncestor(r, child)) ? new List<AcfElement>() : roots));
                }
            }

            return element;
        }

        internal void Merge(XElement node, bool append)
        {
            var body = node.Element("Body")?.Value;
            if (body != null && (!append || Body == null))
            {
                Body = body;
            }

            foreach (var childNode in node.Elements().Where(e => e.Name.LocalName != "Body"))
            {
                var name = (string)childNode.Attribute("name");
                var child = ChildElements.FirstOrDefault(c => c.Kind == childNode.Name.LocalName && string.Equals(c.Name, name, StringComparison.InvariantCultureIgnoreCase))
                            ?? CreateChild(childNode.Name.LocalName, name);
                child?.Merge(childNode, append);
            }
        }

        protected abstract AcfElement CreateChild(string kind, string name);

        private static bool IsAncestor(AcfElement ancestor, AcfElement element)
        {
            for (var parent = element.Parent; parent != null; parent = parent.Parent)
            {
                if (parent == ancestor)
                {
                    return true;
                }
            }

            return false;
        }

        public override string ToString() => FullName;
    }
}

namespace ISaGRAF.Acf.Core
{
    public interface IAcfSymbolicElement : IAcfServiceProviderElement
    {
    }
}

namespace ISaGRAF.Acf.Core.Authoring
{
    /// <summary>
    /// Where authoring errors go when nobody watches the shell.
    /// </summary>
    public static class AcfAuthoring
    {
    }
}

namespace ISaGRAF.Acf.Core.DistributedComponents
{
    /// <summary>
    /// An element that can be written to and read from files.
    /// </summary>
    public interface IAcfCorePort
    {
        string FileDefaultName { get; }

        string FileDefaultExtension { get; }

        void Serialize(AcfCorePortArguments arguments);

        void Deserialize(AcfCorePortArguments arguments);
    }

    public class AcfCorePortArguments
    {
        public string FilePath { get; set; }

        public string ProjectFilePath { get; set; }

        public bool Recursive { get; set; }

        public bool IsIncludingAnnex { get; set; }

        public bool PreserveIdentity { get; set; }

        public bool IsAppend { get; set; }

        public bool SuspendPasswordForVariablesOnly { get; set; }

        public bool ValidateVersion { get; set; }

        public List<IAcfElement> RootElements { get; } = new List<IAcfElement>();
    }
}

namespace ISaGRAF.Acf.Core.Shell
{
    /// <summary>
    /// The workbench's user interface shell.
    /// </summary>
    public interface IAcfUIShell
    {
        void ReportError(string message, Exception exception, Type source, string helpKeyword);
    }

    /// <summary>
    /// A shell without a window: errors are collected.
    /// </summary>
    public class AcfUIShell : IAcfUIShell
    {
        public List<string> Errors { get; } = new List<string>();

        public void ReportError(string message, Exception exception, Type source, string helpKeyword)
        {
            Errors.Add(exception == null ? message : message + ": " + exception.Message);
        }
    }
}

namespace ISaGRAF.Acf.Control
{
    public interface IAcfLibrary : IAcfServiceProviderElement
    {
    }

    public interface IAcfResource : IAcfServiceProviderElement
    {
    }

    public interface IAcfConfiguration : IAcfServiceProviderElement
    {
        IList<IAcfResource> Resources { get; }

        IAcfResource CreateResource();
    }
}

namespace ISaGRAF.Acf.Control.Iec61131
{
    public interface IAcf61131Library : IAcfLibrary
    {
        IList<IAcfConfiguration> Configurations { get; }
    }
}
