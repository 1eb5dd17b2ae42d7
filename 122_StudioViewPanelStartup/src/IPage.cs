using System.Windows.Forms;
using Studio.View.Library;

namespace Studio.View.Panel.Startup
{
    /// <summary>
    /// A page of the start document: a fixed identifier, a translated title, and the control shown.
    /// </summary>
    public interface IPage : IView
    {
        string Id { get; }

        string Title { get; }

        Control AsControl();
    }
}
