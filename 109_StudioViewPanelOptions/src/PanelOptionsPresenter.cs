using Studio.View.Library;
using ViewInterface = Studio.View.Library.IView;

namespace Studio.View.Panel.Options
{
    /// <summary>
    /// Presenter that adds nothing beyond the generic base and only binds the view.
    /// </summary>
    public class PanelOptionsPresenter : GenericPresenter<ViewInterface>
    {
        /// <summary>
        /// Initializes a new instance of the PanelOptionsPresenter class.
        /// </summary>
        public PanelOptionsPresenter(ViewInterface view)
            : base(view)
        {
        }
    }
}
