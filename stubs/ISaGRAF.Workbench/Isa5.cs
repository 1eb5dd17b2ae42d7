// Stand-in for the logic workbench SDK (a host program): the IEC 61131 project tree of the
// workbench (library, configurations = devices, resources, POUs) kept in memory.
using System.Collections.Generic;
using System.Linq;
using ISaGRAF.Acf;
using ISaGRAF.Acf.Control;
using ISaGRAF.Acf.Control.Iec61131;

namespace ISaGRAF.ISaGRAF5.Control.Iec61131
{
    public interface IIsa5Library : IAcf61131Library
    {
    }

    public class Isa5Library : AcfElement, IIsa5Library
    {
        private readonly OwnedList<IAcfConfiguration> configurations = new OwnedList<IAcfConfiguration>();

        public Isa5Library(string name, string projectFilePath) : base("Project", name)
        {
            Document = new AcfDocument(projectFilePath);
            configurations.Owner = this;
        }

        public IList<IAcfConfiguration> Configurations => configurations;

        public IAcfConfiguration CreateConfiguration() => new Isa5Configuration(string.Empty);

        public override IEnumerable<AcfElement> ChildElements => Configurations.Cast<AcfElement>();

        protected override AcfElement CreateChild(string kind, string name)
        {
            if (kind != "Configuration")
            {
                return null;
            }

            var configuration = new Isa5Configuration(name);
            Configurations.Add(configuration);
            return configuration;
        }

        /// <summary>
        /// A list that makes its owner the parent of what is added.
        /// </summary>
        internal class OwnedList<T> : List<T>, IList<T>
        {
            internal AcfElement Owner { get; set; }

            void ICollection<T>.Add(T item)
            {
                if (item is AcfElement element)
                {
                    element.Parent = Owner;
                }

                base.Add(item);
            }
        }
    }

    public class Isa5Configuration : AcfElement, IAcfConfiguration
    {
        private readonly Isa5Library.OwnedList<IAcfResource> resources = new Isa5Library.OwnedList<IAcfResource>();

        public Isa5Configuration(string name) : base("Configuration", name)
        {
            resources.Owner = this;
        }

        public IList<IAcfResource> Resources => resources;

        public IAcfResource CreateResource() => new Isa5Resource(string.Empty);

        public override IEnumerable<AcfElement> ChildElements => Resources.Cast<AcfElement>();

        protected override AcfElement CreateChild(string kind, string name)
        {
            if (kind != "Resource")
            {
                return null;
            }

            var resource = new Isa5Resource(name);
            Resources.Add(resource);
            return resource;
        }
    }

    public class Isa5Resource : AcfElement, IAcfResource
    {
        private readonly Isa5Library.OwnedList<Isa5Pou> pous = new Isa5Library.OwnedList<Isa5Pou>();

        public Isa5Resource(string name) : base("Resource", name)
        {
            pous.Owner = this;
        }

        public IList<Isa5Pou> Pous => pous;

        public override IEnumerable<AcfElement> ChildElements => Pous;

        protected override AcfElement CreateChild(string kind, string name)
        {
            if (kind != "Pou")
            {
                return null;
            }

            var pou = new Isa5Pou(name);
            Pous.Add(pou);
            return pou;
        }
    }

    /// <summary>
    /// A program organisation unit; Body is its code.
    /// </summary>
    public class Isa5Pou : AcfElement
    {
        public Isa5Pou(string name) : base("Pou", name)
        {
        }

        public override IEnumerable<AcfElement> ChildElements => Enumerable.Empty<AcfElement>();

        protected override AcfElement CreateChild(string kind, string name) => null;
    }
}
