/*
 * Changes the settings tree list view only in its address column header, which appends " (X.Y)" to
 * the base text. For example, base text "Addr" becomes "Addr (X.Y)".
 */
using Studio.View.Module.Document.SettingsDocumentTreeListViews;

namespace Studio.View.Module.IEC103.Documents.Settings.View
{
    public class IEC103SettingsDocumentTreeListView : SettingsDocumentTreeListView
    {
        #region ctor
        public IEC103SettingsDocumentTreeListView()
        {
        }
        #endregion ctor

        #region Properties
        protected override string AddressColumnText { get { return string.Format("{0} (X.Y)", base.AddressColumnText); } }
        #endregion Properties
    }
}
