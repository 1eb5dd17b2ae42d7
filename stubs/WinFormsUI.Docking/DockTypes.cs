// Stand-in for WinFormsUI.Docking, the program's renamed fork of the DockPanelSuite docking library (not
// served under this name; DockPanelSuite 3.1.1 has another namespace and no theme that runs here): the
// enums, the delegate and the interface the program names.
using System;

namespace WinFormsUI.Docking
{
    public enum DockState
    {
        Unknown,
        Float,
        DockTopAutoHide,
        DockLeftAutoHide,
        DockBottomAutoHide,
        DockRightAutoHide,
        Document,
        DockTop,
        DockLeft,
        DockBottom,
        DockRight,
        Hidden
    }

    /// <summary>Where a content may be shown when its ShowHint leaves it open.</summary>
    [Flags]
    public enum DockAreas
    {
        Float = 1,
        DockLeft = 2,
        DockRight = 4,
        DockTop = 8,
        DockBottom = 16,
        Document = 32
    }

    /// <summary>The side of a pane where a content docked beside it goes.</summary>
    public enum DockAlignment
    {
        Left,
        Right,
        Top,
        Bottom
    }

    /// <summary>Documents are tabs of the panel's document area.</summary>
    public enum DocumentStyle
    {
        DockingWindow
    }

    /// <summary>Gives the content a saved layout names by its persist string, or null to leave it out.</summary>
    public delegate IDockContent DeserializeDockContent(string persistString);

    public interface IDockContent
    {
        DockContentHandler DockHandler { get; }
    }

    /// <summary>The docking side of a content, as the panel's content list hands it out.</summary>
    public class DockContentHandler
    {
        private readonly DockContent mContent;

        internal DockContentHandler(DockContent content)
        {
            mContent = content;
        }

        public bool IsHidden
        {
            get { return mContent.IsHidden; }
        }

        public void Activate()
        {
            mContent.Activate();
        }
    }
}
