/*
 * Creates the printable IEC 103 settings document for the print manager, destroying any document
 * it already holds so only one is kept at a time.
 */
using System.Windows.Forms;
using Melrovex.TLV.Tree;
using Studio.Data.Library;
using Studio.View.Module.IEC103.Documents.Settings;

namespace Studio.View.Module.Document.PrintDocuments
{
    internal class IEC103PrintDocumentManager : PrintDocumentManager
    {
        #region Methods

        public override void CreateDocument(IFileProxy fileProxy, ImageList dataImageList, TreeNodeAdv rootItem)
        {
            if (PrintDocument != null)
            {
                DestroyDocument();
            }

            PrintDocument = new PrintableIEC103SettingDocument(fileProxy, dataImageList, rootItem);
        }

        #endregion
    }
}
