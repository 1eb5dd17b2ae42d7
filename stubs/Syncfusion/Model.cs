// Stand-in for the Syncfusion Essential Diagram document model (outside code, not served): the node
// list, page settings, change events and the undo/redo history manager.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace Syncfusion.Windows.Forms.Diagram
{
    public enum CollectionExChangeType { Insert, Remove }
    public enum ServiceStatus { Stopped, Started, Running, Paused }

    [AttributeUsage(AttributeTargets.Method)]
    public class EventHandlerPriorityAttribute : Attribute
    {
        public EventHandlerPriorityAttribute(bool high) { High = high; }
        public bool High { get; private set; }
    }

    public class PinPointChangedEventArgs : EventArgs
    {
        public PinPointChangedEventArgs(Node node) { NodeAffected = node; }
        public object NodeAffected { get; private set; }
    }
    public delegate void PinPointChangedEventHandler(PinPointChangedEventArgs evtArgs);

    public class CollectionExEventArgs : EventArgs
    {
        public CollectionExEventArgs(CollectionExChangeType type, object element) { ChangeType = type; Element = element; }
        public CollectionExChangeType ChangeType { get; private set; }
        public object Element { get; private set; }
    }
    public delegate void CollectionExEventHandler(CollectionExEventArgs evtArgs);

    public class SizeChangingEventArgs : CancelEventArgs
    {
        public object NodeAffected { get; set; }
        public SizeF Offset { get; set; }
    }

    internal class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(Node node, bool restored) { Node = node; Restored = restored; }
        public Node Node { get; private set; }
        public bool Restored { get; private set; }
    }

    public class EventSink
    {
        public event PinPointChangedEventHandler PinPointChanged;
        public event CollectionExEventHandler NodeCollectionChanged;

        internal void RaisePinPointChanged(Node node)
        {
            if (PinPointChanged != null) PinPointChanged(new PinPointChangedEventArgs(node));
        }
        internal void RaiseNodeCollectionChanged(CollectionExChangeType type, Node node)
        {
            if (NodeCollectionChanged != null) NodeCollectionChanged(new CollectionExEventArgs(type, node));
        }
    }

    [Serializable]
    public class PageSize
    {
        public PageSize(float width, float height) { Width = width; Height = height; }
        public float Width { get; set; }
        public float Height { get; set; }
    }

    [Serializable]
    public class PageScale
    {
        public float Scale { get; set; } = 1;
    }

    public class NodeCollection : IEnumerable<Node>
    {
        internal readonly List<Node> items = new List<Node>();
        public int Count { get { return items.Count; } }
        public Node this[int index] { get { return items[index]; } }
        public bool Contains(Node node) { return items.Contains(node); }
        public IEnumerator<Node> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    /// <summary>
    /// Records every change of the model as an undo/redo pair. Changes made between
    /// StartAtomicAction and EndAtomicAction undo as one step; while paused or stopped nothing is
    /// recorded.
    /// </summary>
    public class HistoryManager
    {
        private class Entry
        {
            public string Description;
            public readonly List<Action> Undo = new List<Action>();
            public readonly List<Action> Redo = new List<Action>();
        }

        private readonly Model model;
        private readonly List<Entry> undoStack = new List<Entry>();
        private readonly List<Entry> redoStack = new List<Entry>();
        private Entry atomic;
        private int atomicDepth;
        private int pauseCount;
        private bool started = true;
        private bool replaying;
        internal bool Replaying { get { return replaying; } }

        internal HistoryManager(Model model) { this.model = model; }

        public ServiceStatus ServiceStatus
        {
            get
            {
                if (!started) return ServiceStatus.Stopped;
                if (pauseCount > 0) return ServiceStatus.Paused;
                return atomicDepth > 0 ? ServiceStatus.Running : ServiceStatus.Started;
            }
        }

        public bool CanUndo { get { return undoStack.Count > 0; } }
        public bool CanRedo { get { return redoStack.Count > 0; } }

        public void Pause() { pauseCount++; }
        public void Resume() { if (pauseCount > 0) pauseCount--; }
        public void Start() { started = true; }
        public void Stop()
        {
            started = false;
            undoStack.Clear();
            redoStack.Clear();
            atomic = null;
            atomicDepth = 0;
            pauseCount = 0;
        }

        public void StartAtomicAction(string description)
        {
            if (atomicDepth++ == 0) atomic = new Entry { Description = description };
        }

        public void EndAtomicAction()
        {
            if (atomicDepth == 0) return;
            if (--atomicDepth == 0)
            {
                if (atomic.Undo.Count > 0) Push(atomic);
                atomic = null;
            }
        }

        internal void Record(Action undo, Action redo, string description)
        {
            if (!started || pauseCount > 0 || replaying) return;
            if (atomic != null)
            {
                atomic.Undo.Add(undo);
                atomic.Redo.Add(redo);
                return;
            }
            Entry e = new Entry { Description = description };
            e.Undo.Add(undo);
            e.Redo.Add(redo);
            Push(e);
        }

        private void Push(Entry e)
        {
            undoStack.Add(e);
            redoStack.Clear();
        }

        public bool Undo()
        {
            if (undoStack.Count == 0) return false;
            Entry e = undoStack[undoStack.Count - 1];
            undoStack.RemoveAt(undoStack.Count - 1);
            Replay(e.Undo, true);
            redoStack.Add(e);
            return true;
        }

        public bool Redo()
        {
            if (redoStack.Count == 0) return false;
            Entry e = redoStack[redoStack.Count - 1];
            redoStack.RemoveAt(redoStack.Count - 1);
            Replay(e.Redo, false);
            undoStack.Add(e);
            return true;
        }

        private void Replay(List<Action> actions, bool backwards)
        {
            replaying = true;
            try
            {
                if (backwards) for (int i = actions.Count - 1; i >= 0; i--) actions[i]();
                else foreach (Action a in actions) a();
            }
            finally { replaying = false; }
            model.Changed();
        }

        public void GetUndoDescriptions(int count, out string[] descriptions) { descriptions = Describe(undoStack, count); }
        public void GetRedoDescriptions(int count, out string[] descriptions) { descriptions = Describe(redoStack, count); }

        private static string[] Describe(List<Entry> stack, int count)
        {
            List<string> list = new List<string>();
            for (int i = stack.Count - 1; i >= 0 && list.Count < count; i--) list.Add(stack[i].Description);
            return list.ToArray();
        }

        /// <summary>Moves the node to the top of the drawing order, as one history step.</summary>
        public void RecordZorderChanged(Node node, ZOrderUpdate update)
        {
            model.BringToFront(node);
        }
    }

    /// <summary>The document: its nodes (drawn in list order), page settings and history.</summary>
    public class Model : Component, ISupportInitialize
    {
        private readonly NodeCollection nodes = new NodeCollection();
        private readonly EventSink eventSink = new EventSink();
        private readonly HistoryManager history;
        private PageSize documentSize = new PageSize(827, 1169);

        public Model() { history = new HistoryManager(this); }
        public Model(IContainer container) : this() { if (container != null) container.Add(this); }

        public event EventHandler ModelChanged;
        internal event EventHandler<NodeEventArgs> NodeInserted;
        internal event EventHandler<NodeEventArgs> NodeRemoved;

        public NodeCollection Nodes { get { return nodes; } }
        public EventSink EventSink { get { return eventSink; } }
        public HistoryManager HistoryManager { get { return history; } }
        public bool Modified { get; set; }
        public PageSize DocumentSize { get { return documentSize; } set { if (value != null) { documentSize = value; Changed(); } } }
        public PageScale DocumentScale { get; set; } = new PageScale();
        public SizeF LogicalSize { get; set; } = new SizeF(827, 1169);
        public BackgroundStyle BackgroundStyle { get; } = new BackgroundStyle();
        public ShadowStyle ShadowStyle { get; } = new ShadowStyle();
        public LineStyle LineStyle { get; } = new LineStyle();
        public bool CanUngroup { get; set; }
        public bool OptimizeLineBridging { get; set; }

        public int AppendChild(Node node)
        {
            Insert(nodes.Count, node);
            history.Record(() => Remove(node), () => Insert(nodes.Count, node), "Insert Nodes");
            return nodes.Count - 1;
        }

        internal void Insert(int index, Node node)
        {
            node.OwnerModel = this;
            node.ParentNode = null;
            node.Attach();
            nodes.items.Insert(Math.Min(index, nodes.items.Count), node);
            Changed();
            if (NodeInserted != null) NodeInserted(this, new NodeEventArgs(node, history.Replaying));
            eventSink.RaiseNodeCollectionChanged(CollectionExChangeType.Insert, node);
        }

        internal void Remove(Node node)
        {
            nodes.items.Remove(node);
            node.OwnerModel = null;
            Changed();
            if (NodeRemoved != null) NodeRemoved(this, new NodeEventArgs(node, history.Replaying));
            eventSink.RaiseNodeCollectionChanged(CollectionExChangeType.Remove, node);
        }

        /// <summary>Removes a node as one undoable step.</summary>
        public void RemoveChild(Node node)
        {
            int index = nodes.items.IndexOf(node);
            if (index < 0) return;
            Remove(node);
            history.Record(() => Insert(index, node), () => Remove(node), "Remove Nodes");
        }

        internal void BringToFront(Node node)
        {
            int index = nodes.items.IndexOf(node);
            if (index < 0 || index == nodes.items.Count - 1) return;
            nodes.items.RemoveAt(index);
            nodes.items.Add(node);
            history.Record(() => { nodes.items.Remove(node); nodes.items.Insert(index, node); }, () => { nodes.items.Remove(node); nodes.items.Add(node); }, "Z-Order");
            Changed();
        }

        internal void Changed()
        {
            Modified = true;
            if (ModelChanged != null) ModelChanged(this, EventArgs.Empty);
        }

        /// <summary>Replaces all nodes (used by loading); not recorded.</summary>
        internal void ReplaceNodes(IList<Node> newNodes)
        {
            foreach (Node n in nodes.items) n.OwnerModel = null;
            nodes.items.Clear();
            foreach (Node n in newNodes) { n.OwnerModel = this; n.ParentNode = null; n.Attach(); nodes.items.Add(n); }
            Changed();
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A set of symbols shown in a palette of the toolbox.</summary>
    public class SymbolPalette
    {
        private readonly List<Node> nodes = new List<Node>();
        public string Name { get; set; }
        public IList<Node> Nodes { get { return nodes; } }
        public void AppendChild(Node node) { nodes.Add(node); }
    }
}
