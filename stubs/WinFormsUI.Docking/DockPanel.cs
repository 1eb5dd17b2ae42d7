// Stand-in for WinFormsUI.Docking.DockPanel, the panel of the program's renamed fork of the DockPanelSuite
// docking library (not served under this name; DockPanelSuite 3.1.1 has another namespace and no theme that
// runs here). Only the members the program calls. Contents are real Forms shown as tabs of real panes: a
// document area in the middle, four side areas with splitters, and floating tool windows. The auto-hide
// states dock at their side (there is no sliding strip). A saved layout keeps the panes and, for each
// content, its persist string (type name), dock state and hidden and active flags.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace WinFormsUI.Docking
{
    public class DockPanel : Panel
    {
        private const double SidePortion = 0.25;

        private readonly Dictionary<DockState, Panel> mAreas = new Dictionary<DockState, Panel>();
        private readonly Dictionary<DockState, Splitter> mAreaSplitters = new Dictionary<DockState, Splitter>();
        private readonly List<IDockContent> mContents = new List<IDockContent>();
        private readonly List<DockPane> mPanes = new List<DockPane>();
        private IDockContent mActiveContent;
        private double mDockLeftPortion = SidePortion;

        public event EventHandler ActiveContentChanged;

        public DockPanel()
        {
            Contents = new ReadOnlyCollection<IDockContent>(mContents);
            Panes = new ReadOnlyCollection<DockPane>(mPanes);
            DefaultFloatWindowSize = new Size(300, 300);
            DocumentStyle = DocumentStyle.DockingWindow;
            CloseText = "Close";

            // Docking runs from the last control added to the first: the sides take their edges (bottom
            // and top across the whole width) and the document area fills what is left.
            AddArea(DockState.Document, DockStyle.Fill);
            AddArea(DockState.DockLeft, DockStyle.Left);
            AddArea(DockState.DockRight, DockStyle.Right);
            AddArea(DockState.DockTop, DockStyle.Top);
            AddArea(DockState.DockBottom, DockStyle.Bottom);
        }

        /// <summary>Every content shown in the panel and not closed, hidden ones included.</summary>
        public ReadOnlyCollection<IDockContent> Contents { get; private set; }

        public ReadOnlyCollection<DockPane> Panes { get; private set; }

        public IEnumerable<IDockContent> Documents
        {
            get { return mContents.Where(c => ((DockContent)c).DockState == DockState.Document).ToList(); }
        }

        public IDockContent ActiveContent
        {
            get { return mActiveContent; }
        }

        /// <summary>The document pane whose front tab is a document, null when no document is shown.</summary>
        public DockPane ActiveDocumentPane
        {
            get
            {
                var active = mActiveContent as DockContent;
                if (active != null && active.DockState == DockState.Document)
                    return active.Pane;
                return mPanes.FirstOrDefault(p => p.DockState == DockState.Document && p.ActiveContent != null);
            }
        }

        /// <summary>The active content when it is in an auto-hide state; setting a content activates it.</summary>
        public IDockContent ActiveAutoHideContent
        {
            get
            {
                var active = mActiveContent as DockContent;
                return active != null && IsAutoHide(active.DockState) ? active : null;
            }
            set
            {
                if (value != null)
                    value.DockHandler.Activate();
            }
        }

        public Size DefaultFloatWindowSize { get; set; }

        /// <summary>Width of the left area: pixels above 1, else the part of the panel's width.</summary>
        public double DockLeftPortion
        {
            get { return mDockLeftPortion; }
            set
            {
                mDockLeftPortion = value;
                if (mAreas[DockState.DockLeft].Visible)
                    SizeArea(DockState.DockLeft);
            }
        }

        public DocumentStyle DocumentStyle { get; set; }

        internal string CloseText { get; private set; }

        /// <summary>Puts the panel's own text (the panes' Close command) in the given language.</summary>
        public void ChangeLanguage(string language)
        {
            switch (new CultureInfo(language).TwoLetterISOLanguageName)
            {
                case "fr": CloseText = "Fermer"; break;
                case "de": CloseText = "Schließen"; break;
                case "es": CloseText = "Cerrar"; break;
                case "it": CloseText = "Chiudi"; break;
                default: CloseText = "Close"; break;
            }
        }

        public void SaveAsXml(string fileName)
        {
            var root = new XElement("DockPanel",
                new XAttribute("FormatVersion", "1.0"),
                new XAttribute("DockLeftPortion", mDockLeftPortion.ToString(CultureInfo.InvariantCulture)));
            foreach (DockPane pane in mPanes)
            {
                root.Add(new XElement("Pane",
                    new XAttribute("DockState", pane.DockState),
                    new XAttribute("BesidePane", mPanes.IndexOf(pane.BesidePane)),
                    new XAttribute("Alignment", pane.Alignment),
                    new XAttribute("Proportion", pane.Proportion.ToString(CultureInfo.InvariantCulture)),
                    pane.Contents.Select(c => new XElement("Content",
                        new XAttribute("PersistString", c.PersistString),
                        new XAttribute("DockState", c.VisibleState),
                        new XAttribute("IsHidden", c.IsHidden),
                        new XAttribute("IsActivated", c.IsActivated)))));
            }
            new XDocument(root).Save(fileName);
        }

        /// <summary>Shows again the contents of a saved layout, each as the delegate gives it for its persist string.</summary>
        public void LoadFromXml(string fileName, DeserializeDockContent deserializeContent)
        {
            XElement root = XDocument.Load(fileName).Root;
            DockLeftPortion = double.Parse((string)root.Attribute("DockLeftPortion"), CultureInfo.InvariantCulture);
            var panes = new List<DockPane>();
            DockContent active = null;
            foreach (XElement paneElement in root.Elements("Pane"))
            {
                DockPane pane = null;
                int beside = (int)paneElement.Attribute("BesidePane");
                foreach (XElement contentElement in paneElement.Elements("Content"))
                {
                    var content = deserializeContent((string)contentElement.Attribute("PersistString")) as DockContent;
                    if (content == null)
                        continue;
                    var state = (DockState)Enum.Parse(typeof(DockState), (string)contentElement.Attribute("DockState"));
                    if (pane != null)
                        ShowContent(content, pane, state);
                    else if (beside >= 0 && beside < panes.Count && panes[beside] != null)
                        content.Show(panes[beside],
                            (DockAlignment)Enum.Parse(typeof(DockAlignment), (string)paneElement.Attribute("Alignment")),
                            double.Parse((string)paneElement.Attribute("Proportion"), CultureInfo.InvariantCulture));
                    else
                        content.Show(this, state);
                    pane = content.Pane;
                    if ((bool)contentElement.Attribute("IsHidden"))
                        content.Hide();
                    else if ((bool)contentElement.Attribute("IsActivated"))
                        active = content;
                }
                panes.Add(pane);
            }
            if (active != null)
                active.Activate();
        }

        /// <summary>
        /// Resumes the panel's layout and, with allWindows, that of its floating windows. A pane docked beside
        /// another while the layout was suspended got its part of that pane's size before the areas had theirs:
        /// it takes it again now.
        /// </summary>
        public void ResumeLayout(bool performLayout, bool allWindows)
        {
            ResumeLayout(performLayout);
            foreach (DockPane pane in mPanes.Where(p => p.BesidePane != null))
                pane.Size = new Size((int)((pane.Width + pane.BesidePane.Width) * pane.Proportion), (int)((pane.Height + pane.BesidePane.Height) * pane.Proportion));
            if (allWindows)
                foreach (DockPane pane in mPanes.Where(p => p.DockState == DockState.Float))
                    pane.Parent.ResumeLayout(performLayout);
        }

        internal void SetActiveContent(IDockContent content)
        {
            if (mActiveContent == content)
                return;
            mActiveContent = content;
            if (ActiveContentChanged != null)
                ActiveContentChanged(this, EventArgs.Empty);
        }

        /// <summary>Shows the content in the given pane, or else in the first pane of the area of the state.</summary>
        internal void ShowContent(DockContent content, DockPane pane, DockState state)
        {
            DockState area = AreaOf(state);
            if (pane == null && content.Pane != null && content.Pane.DockState == area)
                pane = content.Pane;
            if (pane == null && area != DockState.Float)
                pane = mPanes.FirstOrDefault(p => p.DockState == area);
            if (pane == null)
                pane = NewPane(area, null, DockAlignment.Bottom, 0);
            ShowInPane(content, pane, state);
        }

        internal void ShowBeside(DockContent content, DockPane previousPane, DockAlignment alignment, double proportion)
        {
            ShowInPane(content, NewPane(previousPane.DockState, previousPane, alignment, proportion), previousPane.DockState);
        }

        internal void HideContent(DockContent content)
        {
            DockPane pane = content.Pane;
            pane.HideTab(content);
            content.SetDockState(this, pane, content.VisibleState, true);
            UpdateHost(pane.Parent);
            if (mActiveContent == content)
                SetActiveContent(pane.ActiveContent);
        }

        /// <summary>Takes a closed or disposed content out of the panel.</summary>
        internal void RemoveContent(DockContent content)
        {
            Detach(content);
            mContents.Remove(content);
            content.SetDockState(null, null, DockState.Unknown, true);
            if (mActiveContent == content)
                SetActiveContent(null);
        }

        private void ShowInPane(DockContent content, DockPane pane, DockState state)
        {
            if (content.Pane != pane)
            {
                Detach(content);
                pane.Contents.Add(content);
            }
            if (!mContents.Contains(content))
                mContents.Add(content);
            pane.ShowTab(content);
            UpdateHost(pane.Parent);
            content.SetDockState(this, pane, state, false);
        }

        private void Detach(DockContent content)
        {
            DockPane pane = content.Pane;
            if (pane == null)
                return;
            pane.HideTab(content);
            pane.Contents.Remove(content);
            content.SetDockState(this, null, content.VisibleState, content.IsHidden);
            Control host = pane.Parent;
            if (pane.Contents.Count == 0)
                RemovePane(pane);
            UpdateHost(host);
        }

        private DockPane NewPane(DockState area, DockPane besidePane, DockAlignment alignment, double proportion)
        {
            var pane = new DockPane(this, area) { BesidePane = besidePane, Alignment = alignment, Proportion = proportion };
            mPanes.Add(pane);
            Control host = besidePane != null ? besidePane.Parent : area == DockState.Float ? new FloatWindow(this) : (Control)mAreas[area];
            if (besidePane == null)
            {
                pane.Dock = DockStyle.Fill;
                host.Controls.Add(pane);
                return pane;
            }
            DockStyle side = alignment == DockAlignment.Left ? DockStyle.Left
                : alignment == DockAlignment.Right ? DockStyle.Right
                : alignment == DockAlignment.Top ? DockStyle.Top : DockStyle.Bottom;
            pane.Dock = side;
            pane.Size = new Size((int)(besidePane.Width * proportion), (int)(besidePane.Height * proportion));
            pane.Splitter = new Splitter { Dock = side };
            host.Controls.Add(pane.Splitter);
            host.Controls.Add(pane);
            return pane;
        }

        private void RemovePane(DockPane pane)
        {
            Control host = pane.Parent;
            mPanes.Remove(pane);
            foreach (DockPane other in mPanes.Where(p => p.BesidePane == pane))
                other.BesidePane = null;
            host.Controls.Remove(pane);
            if (pane.Splitter != null)
            {
                host.Controls.Remove(pane.Splitter);
                pane.Splitter.Dispose();
            }
            else
            {
                // The pane that filled the host is gone: the first one left fills it instead.
                DockPane next = host.Controls.OfType<DockPane>().FirstOrDefault();
                if (next != null)
                {
                    host.Controls.Remove(next.Splitter);
                    next.Splitter.Dispose();
                    next.Splitter = null;
                    next.Dock = DockStyle.Fill;
                }
            }
            pane.Dispose();
            if (host is FloatWindow && !host.Controls.OfType<DockPane>().Any())
                host.Dispose();
        }

        /// <summary>An area or floating window is shown while one of its panes shows a tab.</summary>
        private void UpdateHost(Control host)
        {
            if (host == null || host.IsDisposed)
                return;
            bool visible = false;
            foreach (DockPane pane in host.Controls.OfType<DockPane>())
            {
                pane.Visible = pane.HasVisibleContent;
                visible |= pane.HasVisibleContent;
            }
            var floatWindow = host as FloatWindow;
            if (floatWindow != null)
            {
                if (visible && !floatWindow.Visible)
                    floatWindow.Show();
                else if (!visible)
                    floatWindow.Hide();
                return;
            }
            DockState area = mAreas.First(a => a.Value == host).Key;
            if (visible && !host.Visible && area != DockState.Document)
            {
                SizeArea(area);
                mAreaSplitters[area].Visible = true;
            }
            else if (!visible && area != DockState.Document)
                mAreaSplitters[area].Visible = false;
            host.Visible = visible;
        }

        private void AddArea(DockState area, DockStyle side)
        {
            var panel = new Panel { Dock = side, Visible = false };
            if (side != DockStyle.Fill)
            {
                var splitter = new Splitter { Dock = side, Visible = false };
                Controls.Add(splitter);
                mAreaSplitters[area] = splitter;
            }
            Controls.Add(panel);
            mAreas[area] = panel;
        }

        private void SizeArea(DockState area)
        {
            Panel panel = mAreas[area];
            double portion = area == DockState.DockLeft ? mDockLeftPortion : SidePortion;
            if (area == DockState.DockLeft || area == DockState.DockRight)
                panel.Width = (int)(portion > 1 ? portion : Width * portion);
            else
                panel.Height = (int)(portion > 1 ? portion : Height * portion);
        }

        private static DockState AreaOf(DockState state)
        {
            switch (state)
            {
                case DockState.DockLeftAutoHide: return DockState.DockLeft;
                case DockState.DockRightAutoHide: return DockState.DockRight;
                case DockState.DockTopAutoHide: return DockState.DockTop;
                case DockState.DockBottomAutoHide: return DockState.DockBottom;
                default: return state;
            }
        }

        private static bool IsAutoHide(DockState state)
        {
            return state == DockState.DockLeftAutoHide || state == DockState.DockRightAutoHide
                || state == DockState.DockTopAutoHide || state == DockState.DockBottomAutoHide;
        }
    }
}
