/*
 * A view contract that adds a single UpdateView refresh call to IView.
 */
using Studio.View.Library;

namespace Studio.View.Panel.Options.Pages
{
    interface IModulesPageView : IView
    {
        void UpdateView();
    }
}
