// Stand-in for the Syncfusion Essential Diagram control, view and controller (outside code, not
// served). The control paints the model's nodes on a real WinForms surface, selects and moves them
// with the mouse, takes symbols dropped from the palette, cuts/copies/pastes, prints through a
// PrintDocument and saves/loads the nodes in a binary file (BinaryFormatter of the node tree).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Diagram
{
    public class Grid
    {
        public bool Visible { get; set; } = true;
        public float HorizontalSpacing { get; set; } = 10;
        public float VerticalSpacing { get; set; } = 10;
    }

    public class PrintZoom
    {
        public bool UsePrintingZoom { get; set; }
        public int SheetsAcross { get; set; } = 1;
        public int SheetsDown { get; set; } = 1;
    }

    public class NodeSelection : IEnumerable<Node>
    {
        internal readonly List<Node> items = new List<Node>();
        internal event EventHandler Changed;
        public int Count { get { return items.Count; } }
        public Node First { get { return items.Count > 0 ? items[0] : null; } }
        public Node this[int index] { get { return items[index]; } }
        public void Clear() { items.Clear(); OnChanged(); }
        public void Add(Node node) { if (!items.Contains(node)) { items.Add(node); OnChanged(); } }
        public void Remove(Node node) { if (items.Remove(node)) OnChanged(); }
        public bool Contains(Node node) { return items.Contains(node); }
        public void CopyTo(Node[] array, int index) { items.CopyTo(array, index); }
        public IEnumerator<Node> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
        private void OnChanged() { if (Changed != null) Changed(this, EventArgs.Empty); }
    }

    /// <summary>How the model is shown: magnification, grid, selection and page settings.</summary>
    public class View
    {
        private float magnification = 100;
        internal Controls.Diagram Owner;

        public Grid Grid { get; } = new Grid();
        public NodeSelection SelectionList { get; } = new NodeSelection();
        public PrintZoom PrintZoom { get; } = new PrintZoom();
        public PageSettings PageSettings { get; set; } = new PageSettings();
        public RectangleF ScrollVirtualBounds { get; set; }
        public bool MouseTrackingEnabled { get; set; }

        /// <summary>Zoom in percent.</summary>
        public float Magnification
        {
            get { return magnification; }
            set { magnification = Math.Max(10, value); if (Owner != null) Owner.Invalidate(); }
        }

        public void RefreshPageSettings() { if (Owner != null) Owner.Invalidate(); }

        /// <summary>Paints the page, the grid and the nodes in model coordinates.</summary>
        public virtual void Draw(Graphics g, Model model)
        {
            float scale = magnification / 100f;
            g.ScaleTransform(scale, scale);
            g.SmoothingMode = SmoothingMode.AntiAlias;
            using (Brush b = new SolidBrush(model.BackgroundStyle.Color))
                g.FillRectangle(b, 0, 0, model.DocumentSize.Width, model.DocumentSize.Height);
            if (Grid.Visible && Grid.HorizontalSpacing > 1 && Grid.VerticalSpacing > 1)
            {
                using (Pen p = new Pen(Color.Gainsboro))
                {
                    for (float x = 0; x <= model.DocumentSize.Width; x += Grid.HorizontalSpacing) g.DrawLine(p, x, 0, x, model.DocumentSize.Height);
                    for (float y = 0; y <= model.DocumentSize.Height; y += Grid.VerticalSpacing) g.DrawLine(p, 0, y, model.DocumentSize.Width, y);
                }
            }
            foreach (Node n in model.Nodes)
                if (n.Visible) n.Draw(g);
            using (Pen sel = new Pen(Color.RoyalBlue, 1) { DashStyle = DashStyle.Dash })
                foreach (Node n in SelectionList)
                {
                    RectangleF r = n.BoundingRectangle;
                    g.DrawRectangle(sel, r.X - 2, r.Y - 2, r.Width + 4, r.Height + 4);
                }
        }
    }

    /// <summary>Edit commands on the selection of a diagram.</summary>
    public class Controller
    {
        private static byte[] clipboard;
        private readonly Controls.Diagram diagram;

        internal Controller(Controls.Diagram diagram) { this.diagram = diagram; }

        public SizeF PasteOffset { get; set; } = new SizeF(10, 10);
        public PointF MouseLocation { get; internal set; }
        public NodeSelection SelectionList { get { return diagram.View.SelectionList; } }
        public bool CanCut { get { return CanCopy; } }
        public bool CanCopy { get { return SelectionList.Count > 0; } }
        public bool CanPaste { get { return clipboard != null; } }

        public void Copy()
        {
            if (!CanCopy) return;
            clipboard = NodeSerializer.Save(new List<Node>(SelectionList));
        }

        public void Cut()
        {
            if (!CanCut) return;
            Copy();
            Delete();
        }

        public void Paste()
        {
            if (clipboard == null || diagram.Model == null) return;
            List<Node> nodes = NodeSerializer.Load(clipboard);
            Model model = diagram.Model;
            model.HistoryManager.StartAtomicAction("Paste");
            SelectionList.Clear();
            foreach (Node n in nodes)
            {
                n.Translate(PasteOffset.Width, PasteOffset.Height);
                model.AppendChild(n);
                SelectionList.Add(n);
            }
            model.HistoryManager.EndAtomicAction();
            diagram.Invalidate();
        }

        /// <summary>Removes the deletable selected nodes as one step, "Remove Nodes".</summary>
        public void Delete()
        {
            Model model = diagram.Model;
            if (model == null || SelectionList.Count == 0) return;
            List<Node> nodes = new List<Node>(SelectionList);
            SelectionList.Clear();
            model.HistoryManager.StartAtomicAction("Remove Nodes");
            foreach (Node n in nodes)
                if (n.EditStyle.AllowDelete) model.RemoveChild(n);
            model.HistoryManager.EndAtomicAction();
            diagram.Invalidate();
        }

        public void SelectAll()
        {
            if (diagram.Model == null) return;
            SelectionList.Clear();
            foreach (Node n in diagram.Model.Nodes)
                if (n.EditStyle.AllowSelect) SelectionList.Add(n);
            diagram.Invalidate();
        }
    }

    /// <summary>The file format of SaveBinary/LoadBinary and of the clipboard: the node tree, binary serialized.</summary>
    internal static class NodeSerializer
    {
        [Serializable]
        internal class Document
        {
            public List<Node> Nodes;
            public float Width, Height;
            public bool Landscape;
        }

        public static byte[] Save(List<Node> nodes)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                new BinaryFormatter().Serialize(ms, new Document { Nodes = nodes });
                return ms.ToArray();
            }
        }

        public static List<Node> Load(byte[] data)
        {
            using (MemoryStream ms = new MemoryStream(data))
                return ((Document)new BinaryFormatter().Deserialize(ms)).Nodes;
        }
    }
}

namespace Syncfusion.Windows.Forms.Diagram.Controls
{
    /// <summary>The diagram control: shows a model through a view and edits it with the mouse.</summary>
    public class Diagram : Control, ISupportInitialize
    {
        private Model model;
        private readonly View view;
        private readonly Controller controller;
        private PointF dragStart;
        private bool dragging;
        private bool moved;

        public Diagram()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            view = CreateView();
            view.Owner = this;
            view.SelectionList.Changed += (s, e) => Invalidate();
            controller = new Controller(this);
            Model = new Model();
        }

        public virtual View CreateView() { return new View(); }

        public Model Model
        {
            get { return model; }
            set
            {
                if (model != null) { model.ModelChanged -= Model_Changed; model.NodeInserted -= Model_NodeInserted; model.NodeRemoved -= Model_NodeRemoved; }
                model = value;
                view.SelectionList.Clear();
                if (model != null) { model.ModelChanged += Model_Changed; model.NodeInserted += Model_NodeInserted; model.NodeRemoved += Model_NodeRemoved; }
                Invalidate();
            }
        }

        private void Model_Changed(object sender, EventArgs e) { Invalidate(); }
        private void Model_NodeInserted(object sender, NodeEventArgs e) { if (e.Restored) view.SelectionList.Add(e.Node); }
        private void Model_NodeRemoved(object sender, NodeEventArgs e) { view.SelectionList.Remove(e.Node); }

        public View View { get { return view; } }
        public Controller Controller { get { return controller; } }
        public object LayoutManager { get; set; }
        public float Magnification { get { return view.Magnification; } set { view.Magnification = value; } }
        public bool ShowRulers { get; set; }
        public bool SmartSizeBox { get; set; }
        public RectangleF ScrollVirtualBounds { get; set; }
        public new bool HScroll { get; set; }
        public new bool VScroll { get; set; }
        public bool CanCut { get { return controller.CanCut; } }
        public bool CanCopy { get { return controller.CanCopy; } }
        public bool CanPaste { get { return controller.CanPaste; } }

        public void UpdateView() { Invalidate(); }

        /// <summary>Saves the nodes and page settings of the model.</summary>
        public void SaveBinary(string fileName)
        {
            NodeSerializer.Document doc = new NodeSerializer.Document
            {
                Nodes = new List<Node>(model.Nodes),
                Width = model.DocumentSize.Width,
                Height = model.DocumentSize.Height,
                Landscape = IsLandscape(view.PageSettings)
            };
            using (FileStream fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
                new BinaryFormatter().Serialize(fs, doc);
            model.Modified = false;
        }

        /// <summary>Replaces the model's nodes with those of a file written by SaveBinary.</summary>
        public void LoadBinary(string fileName)
        {
            NodeSerializer.Document doc;
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                doc = (NodeSerializer.Document)new BinaryFormatter().Deserialize(fs);
            view.SelectionList.Clear();
            model.HistoryManager.Pause();
            model.DocumentSize = new PageSize(doc.Width, doc.Height);
            model.HistoryManager.Resume();
            model.ReplaceNodes(doc.Nodes);
            view.PageSettings.Landscape = doc.Landscape;
            Invalidate();
        }

        /// <summary>A document that prints the whole drawing fitted to one page.</summary>
        public PrintDocument CreatePrintDocument()
        {
            PrintDocument doc = new PrintDocument();
            doc.DefaultPageSettings.Landscape = IsLandscape(view.PageSettings);
            doc.PrintPage += (s, e) =>
            {
                RectangleF used = RectangleF.Empty;
                foreach (Node n in model.Nodes) used = used.IsEmpty ? n.BoundingRectangle : RectangleF.Union(used, n.BoundingRectangle);
                if (used.IsEmpty) used = new RectangleF(0, 0, 1, 1);
                float scale = Math.Min(e.MarginBounds.Width / (used.Right + 10), e.MarginBounds.Height / (used.Bottom + 10));
                e.Graphics.TranslateTransform(e.MarginBounds.Left, e.MarginBounds.Top);
                e.Graphics.ScaleTransform(scale, scale);
                foreach (Node n in model.Nodes) if (n.Visible) n.Draw(e.Graphics);
                e.HasMorePages = false;
            };
            return doc;
        }

        /// <summary>Page orientation; without an installed printer the settings can't be read and portrait is taken.</summary>
        private static bool IsLandscape(PageSettings settings)
        {
            try { return settings.Landscape; }
            catch (InvalidPrinterException) { return false; }
        }

        private PointF ToModel(Point p)
        {
            float scale = view.Magnification / 100f;
            return new PointF(p.X / scale, p.Y / scale);
        }

        private Node HitTest(PointF pt)
        {
            for (int i = model.Nodes.Count - 1; i >= 0; i--)
            {
                Node n = model.Nodes[i];
                RectangleF r = n.BoundingRectangle;
                r.Inflate(3, 3);
                if (n.Visible && n.EditStyle.AllowSelect && r.Contains(pt)) return n;
            }
            return null;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(BackColor);
            if (model != null) view.Draw(e.Graphics, model);
            base.OnPaint(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            Focus();
            PointF pt = ToModel(e.Location);
            controller.MouseLocation = pt;
            if (model != null)
            {
                Node hit = HitTest(pt);
                if (hit == null) { if ((ModifierKeys & Keys.Control) == 0) view.SelectionList.Clear(); }
                else if ((ModifierKeys & Keys.Control) != 0) { if (view.SelectionList.Contains(hit)) view.SelectionList.Remove(hit); else view.SelectionList.Add(hit); }
                else if (!view.SelectionList.Contains(hit)) { view.SelectionList.Clear(); view.SelectionList.Add(hit); }
                dragging = e.Button == MouseButtons.Left && hit != null;
                dragStart = pt;
                moved = false;
            }
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            PointF pt = ToModel(e.Location);
            controller.MouseLocation = pt;
            if (dragging && (Math.Abs(pt.X - dragStart.X) > 2 || Math.Abs(pt.Y - dragStart.Y) > 2)) moved = true;
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            PointF pt = ToModel(e.Location);
            controller.MouseLocation = pt;
            if (dragging && moved) MoveSelection(pt.X - dragStart.X, pt.Y - dragStart.Y);
            dragging = moved = false;
            base.OnMouseUp(e);
        }

        /// <summary>Moves the selected nodes by an offset as one history step.</summary>
        internal void MoveSelection(float dx, float dy)
        {
            model.HistoryManager.StartAtomicAction("Move Nodes");
            foreach (Node n in new List<Node>(view.SelectionList))
            {
                float mx = n.EditStyle.AllowMoveX ? dx : 0, my = n.EditStyle.AllowMoveY ? dy : 0;
                if (mx != 0 || my != 0) n.PinPoint = new PointF(n.PinPoint.X + mx, n.PinPoint.Y + my);
            }
            model.HistoryManager.EndAtomicAction();
            Invalidate();
        }

        protected override void OnDragOver(DragEventArgs e)
        {
            e.Effect = e.Data.GetDataPresent(typeof(PaletteDragData)) ? DragDropEffects.Copy : DragDropEffects.None;
            base.OnDragOver(e);
        }

        /// <summary>Adds a copy of the dropped palette symbol with its top left at the drop point and selects it.</summary>
        protected override void OnDragDrop(DragEventArgs e)
        {
            PaletteDragData data = e.Data.GetData(typeof(PaletteDragData)) as PaletteDragData;
            if (data != null && model != null)
            {
                Node node = NodeSerializer.Load(data.Symbol)[0];
                PointF pt = ToModel(PointToClient(new Point(e.X, e.Y)));
                RectangleF r = node.BoundingRectangle;
                node.Translate(pt.X - r.X, pt.Y - r.Y);
                model.AppendChild(node);
                view.SelectionList.Clear();
                view.SelectionList.Add(node);
            }
            base.OnDragDrop(e);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>What a palette item hands to the diagram when it is dragged: the symbol, serialized.</summary>
    public class PaletteDragData
    {
        public PaletteDragData(Node symbol) { Symbol = NodeSerializer.Save(new List<Node> { symbol }); }
        public byte[] Symbol { get; private set; }
    }
}
