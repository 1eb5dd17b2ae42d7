/*
 * Supplies the settings tree list view for Courier documents, which differs from the shared view
 * only in appending " (C.R)" to the base address column header.
 */
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;

namespace Studio.View.Module.Courier.Documents.Settings.View
{
    /// <summary>
    /// Implementation of courier settings document tree list view
    /// </summary>
    public class CourierSettingsDocumentTreeListView : SettingsDocumentTreeListView
    {
        protected override string AddressColumnText
        {
            get
            {
                return string.Format("{0} (C.R)", base.AddressColumnText);
            }
        }
        public CourierSettingsDocumentTreeListView()
            : base()
        {
        }
    }
}
