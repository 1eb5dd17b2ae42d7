/*
 * Adapts the disturbances folder helper to EPro devices by extending its compatible type string
 * and hiding the extract disturbances entry in both the context menu and the toolbar.
 */
using Studio.View.Module.General.NodeHelper;
using System.Globalization;

namespace Studio.View.Module.VelraBex.NodeHelpers
{
    class VelraBexDRFolderNodeHelper : DisturbancesFolderNodeHelper
    {
        public override string CompatibleType
        {
            get
            {
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, Data.Model.EProProtocol.EPro);
            }
        }

        protected override void BulidContextMenu()
        {
            // The base builder runs first so the menu item exists before it is hidden.
            base.BulidContextMenu();
            this.mExtractDisturbancesTSMI.Visible = false;
        }

        protected override void BuildToolBar()
        {
            base.BuildToolBar();
            this.mExtractDisturbancesTSB.Visible = false;
        }
    }
}
