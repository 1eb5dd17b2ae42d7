/*
 * A presenter that only passes its view to GenericPresenter and adds no behaviour.
 */
using Studio.View.Library;

namespace Studio.View.Panel.Options.Pages
{
    class EventsPagePresenter : GenericPresenter<IView>
    {
        internal EventsPagePresenter(IView view)
            : base(view)
        {
        }
    }
}
