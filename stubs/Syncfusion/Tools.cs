// Stand-in for Syncfusion Essential Tools and Shared (outside code, paid licence, not served): the
// XP menu/toolbar manager shown as a WinForms MenuStrip and ToolStrips, the docking manager (plain
// docking of the panels into the form), the tabbed MDI manager, the super tooltip and the palette
// group bar of the diagram toolbox. Only the members the callers use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms
{
    public enum VisualStyle { Default, Office2007 }
    public enum Office2007Theme { Blue, Silver, Black }

    public static class MenuColors
    {
        public static Color MainMenuBackColor { get; set; } = SystemColors.Control;
        public static Color CommandBarBackColor { get; set; } = SystemColors.Control;
    }
}

namespace Syncfusion.Windows.Forms.Tools.XPMenus
{
    [Flags]
    public enum BarStyle { None = 0, Visible = 1, RotateWhenVertical = 2, DrawDragBorder = 4, IsMainMenu = 8 }

    public class ImageExt
    {
        public ImageExt(Image image) { Image = image; }
        public Image Image { get; private set; }
    }

    public class TextBoxValueChangeEventArgs : EventArgs
    {
        public TextBoxValueChangeEventArgs(string newValue) { NewValue = newValue; }
        public string NewValue { get; private set; }
    }
    public delegate void TextBoxValueChangeEventHandler(object sender, TextBoxValueChangeEventArgs args);

    /// <summary>A menu or toolbar command; shown as a ToolStrip item once the manager has built its bars.</summary>
    public class BarItem : Component
    {
        private string text = "";
        private bool enabled = true, visible = true, isChecked;
        private ImageExt image;
        internal ToolStripItem MenuItem, ToolItem;

        public event EventHandler Click;

        public string ID { get; set; }
        public int CategoryIndex { get; set; }
        public Font CustomTextFont { get; set; }
        public ImageList ImageList { get; set; }
        public int ImageIndex { get; set; } = -1;
        public Shortcut Shortcut { get; set; }
        public string Text { get { return text; } set { text = value ?? ""; Sync(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; Sync(); } }
        public bool Visible { get { return visible; } set { visible = value; Sync(); } }
        public bool Checked { get { return isChecked; } set { isChecked = value; Sync(); } }
        public ImageExt Image { get { return image; } set { image = value; Sync(); } }

        public void PerformClick()
        {
            if (enabled && Click != null) Click(this, EventArgs.Empty);
        }

        internal Image ItemImage
        {
            get
            {
                if (image != null) return image.Image;
                if (ImageList != null && ImageIndex >= 0 && ImageIndex < ImageList.Images.Count) return ImageList.Images[ImageIndex];
                return null;
            }
        }

        internal virtual ToolStripItem CreateMenuItem()
        {
            ToolStripMenuItem mi = new ToolStripMenuItem();
            mi.Click += (s, e) => PerformClick();
            if (Shortcut != Shortcut.None) mi.ShortcutKeys = (Keys)Shortcut;
            return mi;
        }

        internal virtual ToolStripItem CreateToolItem()
        {
            ToolStripButton b = new ToolStripButton { DisplayStyle = ToolStripItemDisplayStyle.Image };
            b.Click += (s, e) => PerformClick();
            return b;
        }

        internal void Sync()
        {
            foreach (ToolStripItem ti in new[] { MenuItem, ToolItem })
            {
                if (ti == null) continue;
                ti.Text = text;
                ti.Enabled = enabled;
                ti.Visible = visible;
                if (ti.Image == null) ti.Image = ItemImage;
                if (ti is ToolStripMenuItem) ((ToolStripMenuItem)ti).Checked = isChecked;
                if (ti is ToolStripButton) { ((ToolStripButton)ti).Checked = isChecked; ti.ToolTipText = text; }
            }
        }
    }

    public class BarItems : List<BarItem>
    {
    }

    /// <summary>A sub-menu.</summary>
    public class ParentBarItem : BarItem
    {
        public BarItems Items { get; } = new BarItems();
        public VisualStyle Style { get; set; }

        internal override ToolStripItem CreateMenuItem()
        {
            ToolStripMenuItem mi = new ToolStripMenuItem();
            foreach (BarItem child in Items)
            {
                child.MenuItem = child.CreateMenuItem();
                mi.DropDownItems.Add(child.MenuItem);
                child.Sync();
            }
            return mi;
        }
    }

    /// <summary>The list of toolbars, shown as a sub-menu that switches them on and off.</summary>
    public class ToolbarListBarItem : BarItem
    {
        internal MainFrameBarManager Manager;

        internal override ToolStripItem CreateMenuItem()
        {
            ToolStripMenuItem mi = new ToolStripMenuItem();
            if (Manager != null)
                foreach (Bar bar in Manager.Bars)
                {
                    if ((bar.BarStyle & BarStyle.IsMainMenu) != 0) continue;
                    Bar b = bar;
                    ToolStripMenuItem item = new ToolStripMenuItem(b.Caption) { Checked = true };
                    item.Click += (s, e) => { item.Checked = !item.Checked; if (b.Strip != null) b.Strip.Visible = item.Checked; };
                    mi.DropDownItems.Add(item);
                }
            return mi;
        }
    }

    public class ComboBoxBarItem : BarItem, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private string textBoxValue = "";
        public event TextBoxValueChangeEventHandler TextBoxValueChange;
        public StringCollection ChoiceList { get; } = new StringCollection();
        public bool Editable { get; set; }
        public int MinWidth { get; set; }

        public string TextBoxValue
        {
            get { return textBoxValue; }
            set
            {
                textBoxValue = value ?? "";
                ToolStripComboBox cb = ToolItem as ToolStripComboBox;
                if (cb != null && cb.Text != textBoxValue) cb.Text = textBoxValue;
            }
        }

        /// <summary>Sets the value as the user would, raising TextBoxValueChange.</summary>
        public void ChangeValue(string value)
        {
            if (TextBoxValueChange != null) TextBoxValueChange(this, new TextBoxValueChangeEventArgs(value));
            TextBoxValue = value;
        }

        internal override ToolStripItem CreateToolItem()
        {
            ToolStripComboBox cb = new ToolStripComboBox { DropDownStyle = Editable ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList };
            foreach (string s in ChoiceList) cb.Items.Add(s);
            cb.Width = Math.Max(MinWidth, 60);
            cb.SelectedIndexChanged += (s, e) => ChangeValue(cb.Text);
            return cb;
        }
    }

    /// <summary>A main menu or a toolbar.</summary>
    public class Bar
    {
        public Bar(MainFrameBarManager manager, string barName) { Manager = manager; BarName = barName; Caption = barName; }
        public string BarName { get; set; }
        public string Caption { get { return caption; } set { caption = value; if (Strip != null) Strip.Text = value; } }
        private string caption;
        public BarStyle BarStyle { get; set; }
        public BarItems Items { get; } = new BarItems();
        public MainFrameBarManager Manager { get; set; }
        internal ToolStrip Strip;
    }

    /// <summary>Builds the form's menu bar and toolbars from its bars when the form loads.</summary>
    public class MainFrameBarManager : Component, ISupportInitialize
    {
        private Form form;

        public MainFrameBarManager(Form form) { Form = form; }

        public List<Bar> Bars { get; } = new List<Bar>();
        public StringCollection Categories { get; } = new StringCollection();
        public BarItems Items { get; } = new BarItems();
        public VisualStyle Style { get; set; }
        public Office2007Theme Office2007Theme { get; set; }
        public bool EnableCustomizing { get; set; }
        public bool ResetCustomization { get; set; }
        public MemoryStream BarPositionInfo { get; set; }
        public string CurrentBaseFormType { get; set; }
        public Font Font { get; set; }

        public Form Form
        {
            get { return form; }
            set
            {
                if (form != null) form.Load -= Form_Load;
                form = value;
                if (form != null) form.Load += Form_Load;
            }
        }

        private void Form_Load(object sender, EventArgs e) { BuildBars(); }

        /// <summary>Puts the bars on the form (done once, when the form loads).</summary>
        public void BuildBars()
        {
            if (form == null || Bars.Exists(b => b.Strip != null)) return;
            for (int i = Bars.Count - 1; i >= 0; i--)
            {
                Bar bar = Bars[i];
                bool main = (bar.BarStyle & BarStyle.IsMainMenu) != 0;
                ToolStrip strip = main ? new MenuStrip() : new ToolStrip();
                strip.Text = bar.Caption;
                strip.BackColor = MenuColors.MainMenuBackColor;
                foreach (BarItem item in bar.Items)
                {
                    if (item is ToolbarListBarItem) ((ToolbarListBarItem)item).Manager = this;
                    ToolStripItem ti = main ? item.CreateMenuItem() : item.CreateToolItem();
                    if (main) item.MenuItem = ti; else item.ToolItem = ti;
                    strip.Items.Add(ti);
                    item.Sync();
                }
                strip.Visible = (bar.BarStyle & BarStyle.Visible) != 0;
                bar.Strip = strip;
                strip.Dock = DockStyle.Top;
                form.Controls.Add(strip);
                if (main) form.MainMenuStrip = (MenuStrip)strip;
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace Syncfusion.Windows.Forms.Tools
{
    public enum DockingStyle { Top, Bottom, Left, Right, Fill }
    public enum CaptionButtonType { Close, Pin, Maximize, Restore, Menu }

    public class CaptionButton
    {
        public CaptionButton(CaptionButtonType type, string name) { Type = type; Name = name; }
        public CaptionButtonType Type { get; private set; }
        public string Name { get; private set; }
    }

    public class CaptionButtonsCollection : List<CaptionButton>
    {
        public void MergeWith(CaptionButtonsCollection other, bool replace)
        {
            foreach (CaptionButton b in other)
                if (!Exists(x => x.Type == b.Type)) Add(b);
        }
    }

    public class DragAllowEventArgs : CancelEventArgs
    {
        public DragAllowEventArgs(Control control) { Control = control; }
        public Control Control { get; private set; }
    }
    public delegate void DragAllowEventHandler(object sender, DragAllowEventArgs arg);

    /// <summary>Docks the registered panels at the sides of the host form; labels and visibility as asked.</summary>
    public class DockingManager : Component, ISupportInitialize
    {
        private readonly Dictionary<Control, string> labels = new Dictionary<Control, string>();

        public DockingManager() { }
        public DockingManager(IContainer container) { if (container != null) container.Add(this); }

        public event DragAllowEventHandler DragAllow;

        public CaptionButtonsCollection CaptionButtons { get; } = new CaptionButtonsCollection();
        public MemoryStream DockLayoutStream { get; set; }
        public ContainerControl HostControl { get; set; }
        public bool EnableContextMenu { get; set; }
        public Font ActiveCaptionFont { get; set; }
        public Font InActiveCaptionFont { get; set; }
        public Color InActiveCaptionForeGround { get; set; }
        public Font DockTabFont { get; set; }
        public Font AutoHideTabFont { get; set; }
        public VisualStyle VisualStyle { get; set; }

        public void SetDockLabel(Control control, string label) { labels[control] = label; control.Text = label; }
        public string GetDockLabel(Control control) { string s; return labels.TryGetValue(control, out s) ? s : null; }
        public void SetDockVisibility(Control control, bool visible) { control.Visible = visible; }
        public bool GetDockVisibility(Control control) { return control.Visible; }

        public void SetEnableDocking(Control control, bool enable)
        {
            if (!enable) return;
            Control host = HostControl;
            if (host != null && control.Parent != host) host.Controls.Add(control);
            if (control.Dock == DockStyle.None) control.Dock = DockStyle.Left;
        }

        public void SetCustomCaptionButtons(Control control, CaptionButtonsCollection buttons) { }

        public bool DockControl(Control control, Control host, DockingStyle style, int size)
        {
            DragAllowEventArgs args = new DragAllowEventArgs(control);
            if (DragAllow != null) DragAllow(this, args);
            if (control.Parent != host) host.Controls.Add(control);
            switch (style)
            {
                case DockingStyle.Left: control.Dock = DockStyle.Left; control.Width = size; break;
                case DockingStyle.Right: control.Dock = DockStyle.Right; control.Width = size; break;
                case DockingStyle.Top: control.Dock = DockStyle.Top; control.Height = size; break;
                case DockingStyle.Bottom: control.Dock = DockStyle.Bottom; control.Height = size; break;
                default: control.Dock = DockStyle.Fill; break;
            }
            return true;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>MDI children shown as tabs: here the host form's plain MDI area.</summary>
    public class TabbedMDIManager : Component
    {
        public void AttachToMdiContainer(Form form) { form.IsMdiContainer = true; }
    }

    public class ToolTipInfo
    {
        public class BodyInfo
        {
            public Image Image { get; set; }
            public string Text { get; set; }
        }
        public BodyInfo Body { get; } = new BodyInfo();
        public Color BackColor { get; set; }
    }

    /// <summary>A tooltip with an image: a plain WinForms ToolTip showing the body text.</summary>
    public class SuperToolTip : Component
    {
        private readonly ToolTip tip = new ToolTip();
        public int InitialDelay { get { return tip.InitialDelay; } set { tip.InitialDelay = value; } }
        public int ToolTipDuration { get { return tip.AutoPopDelay; } set { tip.AutoPopDelay = value; } }
        public void SetToolTip(Control control, ToolTipInfo info)
        {
            tip.SetToolTip(control, info == null ? null : (info.Body.Text ?? control.Text));
        }
    }

    /// <summary>An item of a group view (one palette symbol).</summary>
    public class GroupViewItem
    {
        public GroupViewItem(string text, int imageIndex) { Text = text; ImageIndex = imageIndex; }
        public string Text { get; set; }
        public int ImageIndex { get; set; }
        public object Tag { get; set; }
    }

    /// <summary>A bar of a group bar; its Client is the control shown when it is open.</summary>
    public class GroupBarItem
    {
        public GroupBarItem(string text, Control client) { Text = text; Client = client; }
        public string Text { get { return text; } set { text = value; if (Button != null) Button.Text = value; } }
        private string text;
        public Control Client { get; set; }
        internal Button Button;
    }
}

namespace Syncfusion.Windows.Forms.Diagram.Controls
{
    using Syncfusion.Windows.Forms.Tools;

    /// <summary>The list of symbols of one palette; a symbol dragged out is dropped on a diagram.</summary>
    public class PaletteGroupView : Control
    {
        private const int ItemHeight = 24;
        private readonly SymbolPalette palette;
        private Point downAt;
        private int pressed = -1;

        public PaletteGroupView(SymbolPalette palette)
        {
            this.palette = palette;
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
            foreach (Node n in palette.Nodes) GroupViewItems.Add(new GroupViewItem(n.Name, GroupViewItems.Count) { Tag = n });
        }

        public List<GroupViewItem> GroupViewItems { get; } = new List<GroupViewItem>();
        public int HighlightedItem { get; private set; } = -1;
        public SymbolPalette Palette { get { return palette; } }

        public GroupViewItem PointToItem(Point pt)
        {
            int i = pt.Y / ItemHeight;
            return i >= 0 && i < GroupViewItems.Count && pt.X >= 0 && pt.X < Width ? GroupViewItems[i] : null;
        }

        /// <summary>What a drag of the item hands to the diagram.</summary>
        public PaletteDragData GetDragData(int index) { return new PaletteDragData((Node)GroupViewItems[index].Tag); }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(BackColor);
            for (int i = 0; i < GroupViewItems.Count; i++)
            {
                System.Drawing.Rectangle r = new System.Drawing.Rectangle(0, i * ItemHeight, Width - 1, ItemHeight - 1);
                if (i == HighlightedItem) e.Graphics.FillRectangle(SystemBrushes.ControlLight, r);
                TextRenderer.DrawText(e.Graphics, GroupViewItems[i].Text, Font, r, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
            }
            base.OnPaint(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            downAt = e.Location;
            GroupViewItem item = PointToItem(e.Location);
            pressed = item == null ? -1 : GroupViewItems.IndexOf(item);
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            GroupViewItem item = PointToItem(e.Location);
            int h = item == null ? -1 : GroupViewItems.IndexOf(item);
            if (h != HighlightedItem) { HighlightedItem = h; Invalidate(); }
            if (pressed >= 0 && e.Button == MouseButtons.Left && (Math.Abs(e.X - downAt.X) > 4 || Math.Abs(e.Y - downAt.Y) > 4))
            {
                int index = pressed;
                pressed = -1;
                DoDragDrop(new DataObject(typeof(PaletteDragData).FullName, GetDragData(index)), DragDropEffects.Copy);
                // the drag's own moves have set HighlightedItem since: this move is not raised
                return;
            }
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e) { pressed = -1; base.OnMouseUp(e); }
    }

    /// <summary>The toolbox: one button per palette; the open palette's symbols below it.</summary>
    public class PaletteGroupBar : Panel, ISupportInitialize
    {
        public PaletteGroupBar() { }
        public PaletteGroupBar(IContainer container) { if (container != null) container.Add(this); }

        public List<GroupBarItem> GroupBarItems { get; } = new List<GroupBarItem>();
        public bool EditMode { get; set; }
        public Size PopupClientSize { get; set; }
        public VisualStyle VisualStyle { get; set; }
        public int SelectedItem { get; private set; } = -1;

        public void AddPalette(SymbolPalette palette)
        {
            PaletteGroupView view = new PaletteGroupView(palette) { Dock = DockStyle.Fill, Visible = false, Font = Font, ForeColor = ForeColor };
            GroupBarItem item = new GroupBarItem(palette.Name ?? "", view);
            int index = GroupBarItems.Count;
            item.Button = new Button { Text = item.Text, Dock = DockStyle.Top, Height = 24 };
            item.Button.Click += (s, e) => Select(index);
            GroupBarItems.Add(item);
            Controls.Add(view);
            Controls.Add(item.Button);
            LayoutBars();
            if (SelectedItem < 0) Select(0);
        }

        public void Select(int index)
        {
            SelectedItem = index;
            for (int i = 0; i < GroupBarItems.Count; i++) GroupBarItems[i].Client.Visible = i == index;
            LayoutBars();
        }

        private void LayoutBars()
        {
            // buttons up to the open one stay at the top, the rest at the bottom
            for (int i = 0; i < GroupBarItems.Count; i++)
            {
                Button b = GroupBarItems[i].Button;
                b.Dock = i <= SelectedItem || SelectedItem < 0 ? DockStyle.Top : DockStyle.Bottom;
                b.SendToBack();
            }
            foreach (GroupBarItem item in GroupBarItems) if (item.Client.Visible) item.Client.BringToFront();
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
