using Studio.View.Library;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// Implementation of protocols options page presenter
    /// </summary>
    internal class ProtocolPagePresenter : GenericPresenter<IView>
    {
        /// <summary>
        /// Default presenter constructor
        /// </summary>
        public ProtocolPagePresenter(IView view)
            : base(view)
        {
        }
    }
}
