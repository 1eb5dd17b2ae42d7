/*
 * Adds the CS103 category byte to the inherited readout folder compatibility key, using invariant
 * culture, so the helper matches only that category.
 */
using System;
using Studio.Data.Driver.Iec103;
using System.Globalization;
using Studio.View.Module.General.NodeHelper;
using Studio.Data.Model;

namespace Studio.View.Module.IEC103
{
    public class IEC103ReadoutFolderNodeHelper : ReadoutFolderNodeHelper
    {
        #region Public properties

        public override string CompatibleType
        {
            get { return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (byte)Iec103DataServiceCategory.CS103); }
        }

        #endregion 
    }
}
