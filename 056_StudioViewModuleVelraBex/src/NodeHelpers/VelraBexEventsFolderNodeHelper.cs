/*
 * Extends the events folder helper's compatible type string with a comma and the EPro protocol
 * value, formatted with invariant culture, and changes nothing else.
 */
using Studio.View.Module.General.NodeHelper;
using System.Globalization;

namespace Studio.View.Module.VelraBex.NodeHelpers
{
    class VelraBexEventsFolderNodeHelper : EventsFolderNodeHelper
    {
        public override string CompatibleType
        {
            get
            {
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, Data.Model.EProProtocol.EPro);
            }
        }
    }
}
