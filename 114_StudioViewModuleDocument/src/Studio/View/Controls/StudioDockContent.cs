using WinFormsUI.Docking;

namespace Studio.View.Controls
{
    /// <summary>
    /// The dock window every document of the studio derives from.
    /// </summary>
    public class StudioDockContent : DockContent
    {
    }
}
