/*
 * Module that owns a docking panel and exposes the separate Initialize and Load steps for it.
 */
using Studio.Infrastructure;
using WinFormsUI.Docking;

namespace Studio.View.Library.Panel
{
    public interface IPanelViewModule : IModule
    {
        DockContent Panel { get; }

        void Initialize();

        void Load();
    }
}
