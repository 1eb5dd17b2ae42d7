using Studio.View.Module.General.TLV;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Container Node Helper.
    /// </summary>
    public sealed class ContainerNodeHelper : AbstractNodeHelper
    {
        public ContainerNodeHelper()
        {
        }

        #region Override

        #region TLV
        /// <summary>
        /// Containers get no TLV element, so this helper never returns one.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            return null;
        }
        #endregion

        #region Toolbar
        /// <summary>
        /// Builds the toolbar.
        /// </summary>
        protected override void BuildToolBar()
        {
        }
        #endregion
        #region Context menu
        /// <summary>
        /// Builds the context menu.
        /// </summary>
        protected override void BulidContextMenu()
        {
        }
        #endregion
        /// <summary>
        /// Ons the change language.
        /// </summary>
        protected override void OnChangeLanguage()
        {
        }
		/// <summary>
		/// Gets the compatible type name.
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				return typeof(DataContainer).ToString();
			}
		}
        #endregion
        /// <summary>
        /// Nothing is registered with commands here, so only the base needs disposing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
    }
}
