/*
 * Presenter bound to an IView that adds nothing to the generic base and hands the view straight to
 * it.
 */
using Studio.View.Library;

namespace Studio.View.Panel.Startup
{
    public class DocumentStartupPresenter : GenericPresenter<IView> 
    {
        #region Constructor

        public DocumentStartupPresenter(IView view)
            : base(view)
        {
        }
        #endregion Constructor

    }

}
