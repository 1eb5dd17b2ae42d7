/*
 * Presenter for the explorer options page. UpdateExplorerPanel finds the explorer panel among the
 * extension sites and asks it to redraw its view. It does nothing when that site does not hold a
 * PanelExplorer.
 */
using Studio.View.Library;
using System.Windows.Forms;
using Studio.View.Panel.Explorer;
using Studio.Data.Facade.FilesManagement;
using Studio.Settings;
using Studio.Infrastructure;

namespace Studio.View.Panel.Options.Pages
{
    internal class ExplorerOptionsPagePresenter : GenericPresenter<IView>
    {
        public ExplorerOptionsPagePresenter(IView view)
            : base(view)
        {
        }        

        public void UpdateExplorerPanel()
        {
            PanelExplorer panelExplorer = this.ExtenstionSites[KnownExtensionSites.PanelExplorer] as PanelExplorer;
            if (panelExplorer != null)
            {
                panelExplorer.UpdateView();
            }
        }
    }
}
