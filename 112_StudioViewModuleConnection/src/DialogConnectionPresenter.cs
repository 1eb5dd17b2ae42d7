using Studio.View.Library;

namespace Studio.View.Module.Connection
{
    /// <summary>
    /// Presenter of the connection dialog: it gives the dialog the injected connections manager
    /// (COM ports and modems).
    /// </summary>
    public class DialogConnectionPresenter : GenericPresenter<IView>
    {
        public DialogConnectionPresenter(IView view)
            : base(view)
        {
        }
    }
}
