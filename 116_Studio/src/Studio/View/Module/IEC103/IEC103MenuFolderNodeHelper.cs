/*
 * Adds the CS103 category byte to the inherited menu text folder compatibility key, using
 * invariant culture, so the helper matches only that category.
 */
using System;
using System.Windows.Forms;
using Studio.Data.Model;
using Studio.View.Module.General.NodeHelper;
using System.Globalization;
using Studio.Data.Driver.Iec103;

namespace Studio.View.Module.IEC103
{
    public class IEC103MenuFolderNodeHelper : MenuTextFolderNodeHelper
    {
        #region Public properties

        public override string CompatibleType
        {
            get { return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (byte)Iec103DataServiceCategory.CS103); }
        }

        #endregion 

    }
}
