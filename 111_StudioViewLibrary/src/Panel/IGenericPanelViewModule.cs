/*
 * Panel module that also exposes its panel as a specific DockContent-derived type, so callers need
 * no cast.
 */
using Studio.Infrastructure;
using WinFormsUI.Docking;

namespace Studio.View.Library.Panel
{
    public interface IGenericPanelViewModule<T> : IPanelViewModule
         where T : DockContent
    {
        T TypedPanel { get; }
    }
}
