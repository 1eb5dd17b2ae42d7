/*
 * Provides a Courier settings document model that adds no behaviour of its own and passes its
 * formatter straight to the shared settings document model.
 */
using Studio.Data.Model;
using Framework.WinForms.Specific;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.View.Module.Document;

namespace Studio.View.Module.Courier.Documents.Settings.Model
{
    public class CourierSettingsDocumentModel : SettingsDocumentModel
    {
        #region Constructors, Destructor

        /// <param name="formatter">SettingsDocumentFormatter</param>
        public CourierSettingsDocumentModel(SettingsDocumentFormatter formatter)
            : base(formatter)
        {
        }

        #endregion
    }
}
