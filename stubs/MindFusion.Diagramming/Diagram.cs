// Stand-in for MindFusion.Diagramming.Diagram (commercial, not served): the node and link lists, the events
// the PSL editor handles, class registration for saving, and drawing of every item with GDI+.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using MindFusion.Drawing;

namespace MindFusion.Diagramming
{
    public enum ShadowsStyle
    {
        None,
        OneLevel,
        ZOrder
    }

    public class Diagram
    {
        private static readonly Dictionary<string, Type> mClassesById = new Dictionary<string, Type>();
        private static readonly Dictionary<Type, string> mIdsByClass = new Dictionary<Type, string>();

        private int mRouterSuspended;

        public Diagram()
        {
            Nodes = new DiagramNodeCollection(this);
            Links = new DiagramLinkCollection(this);
            Selection = new Selection(this);
            Theme = new Theme();
            ShowGrid = true;
            AdjustmentHandlesSize = 2;
        }

        public DiagramNodeCollection Nodes { get; }

        public DiagramLinkCollection Links { get; }

        /// <summary>
        /// Nodes first, then links, in the order they were added.
        /// </summary>
        public DiagramItemCollection Items
        {
            get { return new DiagramItemCollection(this); }
        }

        public Selection Selection { get; }

        public DiagramItem ActiveItem { get; set; }

        public object Tag { get; set; }

        public Theme Theme { get; }

        public bool ShowGrid { get; set; }

        public ShadowsStyle ShadowsStyle { get; set; }

        public float AdjustmentHandlesSize { get; set; }

        /// <summary>
        /// The union of all item bounds (at least the origin).
        /// </summary>
        public RectangleF Bounds
        {
            get
            {
                RectangleF bounds = RectangleF.Empty;
                foreach (DiagramItem item in Items)
                {
                    bounds = bounds.IsEmpty ? item.GetBounds() : RectangleF.Union(bounds, item.GetBounds());
                }
                return RectangleF.Union(new RectangleF(0, 0, 1, 1), bounds);
            }
        }

        public event EventHandler<NodeEventArgs> NodeDoubleClicked;
        public event EventHandler<NodeValidationEventArgs> NodeDeleting;
        public event EventHandler<LinkEventArgs> LinkCreated;
        public event EventHandler<LinkValidationEventArgs> LinkCreating;
        public event EventHandler<LinkValidationEventArgs> LinkDeleting;
        public event EventHandler<LinkEventArgs> LinkDeleted;
        public event EventHandler<LinkEventArgs> LinkDoubleClicked;
        public event EventHandler<LinkEventArgs> LinkSelected;
        public event EventHandler<LinkEventArgs> LinkDeselected;

        /// <summary>
        /// Raised whenever the diagram needs to be painted again; a view repaints itself.
        /// </summary>
        public event EventHandler Repaint;

        public static bool IsClassRegistered(Type type)
        {
            return mIdsByClass.ContainsKey(type);
        }

        public static void RegisterClass(Type type, string classId, int classVersion)
        {
            mIdsByClass[type] = classId;
            mClassesById[classId] = type;
        }

        public void SuspendLinkRouter()
        {
            mRouterSuspended++;
        }

        public void ResumeLinkRouter(bool routeAll)
        {
            if (mRouterSuspended > 0)
            {
                mRouterSuspended--;
            }
            if (routeAll)
            {
                RouteAllLinks();
            }
        }

        public void RouteAllLinks()
        {
            foreach (DiagramLink link in Links)
            {
                link.Route();
            }
        }

        public void RouteAllLinks(DiagramLinkCollection links)
        {
            foreach (DiagramLink link in links)
            {
                link.Route();
            }
        }

        /// <summary>
        /// The union of the visible nodes' bounds, with the links' when includeLinks is set; empty
        /// when there is nothing.
        /// </summary>
        public RectangleF GetContentBounds(bool includeLinks, bool includeInvisible)
        {
            RectangleF bounds = RectangleF.Empty;
            IEnumerable<DiagramItem> items = includeLinks ? Items : Nodes.Cast<DiagramItem>();
            foreach (DiagramItem item in items)
            {
                if (!includeInvisible && !item.Visible)
                {
                    continue;
                }
                bounds = bounds.IsEmpty ? item.GetBounds() : RectangleF.Union(bounds, item.GetBounds());
            }
            return bounds;
        }

        public void Invalidate()
        {
            Repaint?.Invoke(this, EventArgs.Empty);
        }

        public DiagramNode GetNodeAt(PointF point)
        {
            for (int i = Nodes.Count - 1; i >= 0; i--)
            {
                if (Nodes[i].Visible && Nodes[i].Bounds.Contains(point))
                {
                    return Nodes[i];
                }
            }
            return null;
        }

        public DiagramLink GetLinkAt(PointF point, float tolerance)
        {
            foreach (DiagramLink link in Links)
            {
                if (link.HitTest(point, tolerance))
                {
                    return link;
                }
            }
            return null;
        }

        /// <summary>
        /// Draws the background, the links, then the nodes, in the diagram's own units (pixels here).
        /// </summary>
        public void Draw(Graphics graphics, RectangleF clip)
        {
            graphics.FillRectangle(Brushes.White, clip);
            IGraphics g = new GdiGraphics(graphics);
            RenderOptions options = new RenderOptions();
            foreach (DiagramLink link in Links.ToList())
            {
                if (link.Visible)
                {
                    link.Draw(g, options);
                }
            }
            foreach (DiagramNode node in Nodes.ToList())
            {
                if (node.Visible)
                {
                    node.Draw(g, options);
                }
            }
        }

        internal bool DeleteNode(DiagramNode node)
        {
            NodeValidationEventArgs args = new NodeValidationEventArgs(node);
            NodeDeleting?.Invoke(this, args);
            if (args.Cancel)
            {
                return false;
            }
            Nodes.Remove(node);
            return true;
        }

        internal bool DeleteLink(DiagramLink link)
        {
            LinkValidationEventArgs args = new LinkValidationEventArgs(link);
            LinkDeleting?.Invoke(this, args);
            if (args.Cancel)
            {
                return false;
            }
            Links.Remove(link);
            LinkDeleted?.Invoke(this, new LinkEventArgs(link));
            return true;
        }

        /// <summary>
        /// Creates a link between two anchors as a user drawing it would: LinkCreating may cancel it,
        /// LinkCreated follows when it is added.
        /// </summary>
        internal DiagramLink CreateLink(DiagramNode origin, int originAnchor, DiagramNode destination, int destinationAnchor)
        {
            DiagramLink link = new DiagramLink(this, origin, destination);
            link.OriginAnchor = originAnchor;
            link.DestinationAnchor = destinationAnchor;
            LinkValidationEventArgs args = new LinkValidationEventArgs(link);
            LinkCreating?.Invoke(this, args);
            // A handler refuses the link by cancelling it or by closing the target to incoming links.
            if (args.Cancel || !destination.AllowIncomingLinks)
            {
                link.Detach();
                return null;
            }
            Links.Add(link);
            link.Route();
            LinkCreated?.Invoke(this, new LinkEventArgs(link));
            return link;
        }

        internal void RaiseNodeDoubleClicked(DiagramNode node)
        {
            ActiveItem = node;
            NodeDoubleClicked?.Invoke(this, new NodeEventArgs(node));
        }

        internal void RaiseLinkDoubleClicked(DiagramLink link)
        {
            ActiveItem = link;
            LinkDoubleClicked?.Invoke(this, new LinkEventArgs(link));
        }

        internal void RaiseLinkSelected(DiagramLink link, bool selected)
        {
            if (selected)
            {
                LinkSelected?.Invoke(this, new LinkEventArgs(link));
            }
            else
            {
                LinkDeselected?.Invoke(this, new LinkEventArgs(link));
            }
        }

        /// <summary>
        /// Writes every node and link with the id of its registered class; links refer to their end
        /// nodes by index.
        /// </summary>
        public void SaveToStream(Stream stream)
        {
            BinaryWriter writer = new BinaryWriter(stream);
            PersistContext context = new PersistContext(this);
            writer.Write(Nodes.Count);
            foreach (DiagramNode node in Nodes)
            {
                WriteItem(writer, context, node);
            }
            writer.Write(Links.Count);
            foreach (DiagramLink link in Links)
            {
                WriteItem(writer, context, link);
                writer.Write(Nodes.IndexOf(link.Origin));
                writer.Write(Nodes.IndexOf(link.Destination));
            }
            writer.Flush();
        }

        public void LoadFromStream(Stream stream)
        {
            BinaryReader reader = new BinaryReader(stream);
            PersistContext context = new PersistContext(this);
            Links.Clear();
            Nodes.Clear();
            int nodeCount = reader.ReadInt32();
            for (int i = 0; i < nodeCount; i++)
            {
                Nodes.Add((DiagramNode)ReadItem(reader, context));
            }
            int linkCount = reader.ReadInt32();
            for (int i = 0; i < linkCount; i++)
            {
                DiagramLink link = (DiagramLink)ReadItem(reader, context);
                int origin = reader.ReadInt32();
                int destination = reader.ReadInt32();
                link.Origin = origin >= 0 ? Nodes[origin] : null;
                link.Destination = destination >= 0 ? Nodes[destination] : null;
                Links.Add(link);
            }
        }

        internal static void WriteItem(BinaryWriter writer, PersistContext context, object item)
        {
            string id;
            if (!mIdsByClass.TryGetValue(item.GetType(), out id))
            {
                id = item.GetType().AssemblyQualifiedName;
            }
            writer.Write(id);
            ((IPersists)item).SaveTo(writer, context);
        }

        internal static object ReadItem(BinaryReader reader, PersistContext context)
        {
            string id = reader.ReadString();
            Type type;
            if (!mClassesById.TryGetValue(id, out type))
            {
                type = Type.GetType(id, true);
            }
            object item = CreateInstance(type, context.Diagram);
            ((IPersists)item).LoadFrom(reader, context);
            return item;
        }

        private static object CreateInstance(Type type, Diagram diagram)
        {
            if (type.GetConstructor(new[] { typeof(Diagram) }) != null)
            {
                return Activator.CreateInstance(type, diagram);
            }
            return Activator.CreateInstance(type);
        }
    }

    /// <summary>
    /// A view of the diagram's nodes and links; removing an item removes it from the diagram.
    /// </summary>
    public class DiagramItemCollection : IEnumerable<DiagramItem>
    {
        private readonly Diagram mDiagram;

        internal DiagramItemCollection(Diagram diagram)
        {
            mDiagram = diagram;
        }

        public int Count
        {
            get { return mDiagram.Nodes.Count + mDiagram.Links.Count; }
        }

        public DiagramItem this[int index]
        {
            get { return index < mDiagram.Nodes.Count ? (DiagramItem)mDiagram.Nodes[index] : mDiagram.Links[index - mDiagram.Nodes.Count]; }
        }

        public bool Contains(DiagramItem item)
        {
            return item is DiagramNode node ? mDiagram.Nodes.Contains(node) : mDiagram.Links.Contains(item as DiagramLink);
        }

        public void Remove(DiagramItem item)
        {
            if (item is DiagramNode node)
            {
                mDiagram.Nodes.Remove(node);
            }
            else if (item is DiagramLink link)
            {
                mDiagram.Links.Remove(link);
            }
        }

        public IEnumerator<DiagramItem> GetEnumerator()
        {
            return mDiagram.Nodes.Cast<DiagramItem>().Concat(mDiagram.Links).ToList().GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>
    /// What the items' SaveTo/LoadFrom receive: the diagram being saved or loaded.
    /// </summary>
    public class PersistContext
    {
        public PersistContext(Diagram diagram)
        {
            Diagram = diagram;
        }

        public Diagram Diagram { get; }
    }

    internal interface IPersists
    {
        void SaveTo(BinaryWriter writer, PersistContext context);

        void LoadFrom(BinaryReader reader, PersistContext context);
    }

    /// <summary>
    /// Options handed to an item's Draw.
    /// </summary>
    public class RenderOptions
    {
    }

    public class Selection
    {
        private readonly Diagram mDiagram;
        private readonly List<DiagramItem> mItems = new List<DiagramItem>();

        internal Selection(Diagram diagram)
        {
            mDiagram = diagram;
        }

        public IList<DiagramItem> Items
        {
            get { return mItems.AsReadOnly(); }
        }

        public IList<DiagramNode> Nodes
        {
            get { return mItems.OfType<DiagramNode>().ToList(); }
        }

        public void Clear()
        {
            foreach (DiagramItem item in mItems.ToList())
            {
                RemoveItem(item);
            }
        }

        public void AddItem(DiagramItem item)
        {
            if (!mItems.Contains(item))
            {
                mItems.Add(item);
                if (item is DiagramLink link)
                {
                    mDiagram.RaiseLinkSelected(link, true);
                }
                mDiagram.Invalidate();
            }
        }

        public void RemoveItem(DiagramItem item)
        {
            if (mItems.Remove(item))
            {
                if (item is DiagramLink link)
                {
                    mDiagram.RaiseLinkSelected(link, false);
                }
                mDiagram.Invalidate();
            }
        }
    }

    public class Style
    {
        public Drawing.Brush Brush { get; set; }

        public Drawing.Brush Stroke { get; set; }
    }

    public class DiagramLinkStyle : Style
    {
    }

    public class ShapeNodeStyle : Style
    {
    }

    /// <summary>
    /// Styles by item type; an item with no pen or brush of its own is drawn with its type's style.
    /// </summary>
    public class Theme
    {
        private readonly Dictionary<Type, Style> mStyles = new Dictionary<Type, Style>();

        public void RegisterStyle(Type itemType, Style style)
        {
            mStyles[itemType] = style;
        }

        public Style GetStyle(Type itemType)
        {
            for (Type type = itemType; type != null; type = type.BaseType)
            {
                if (mStyles.TryGetValue(type, out Style style))
                {
                    return style;
                }
            }
            return null;
        }
    }
}
