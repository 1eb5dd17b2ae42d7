/*
 * Owns at most one print document for a settings file and replaces it on demand. CreateDocument
 * first disposes any existing document through DestroyDocument, then builds a new
 * PrintableFileSettingDocument from the file proxy, image list and root tree node. Callers read
 * the result through the PrintDocument property. Subclasses may also assign it through the
 * protected setter.
 */
using System.Drawing.Printing;
using System.Windows.Forms;
using Melrovex.TLV.Tree;
using Studio.Data.Library;
using Studio.View.Module.Document.SettingsDocumentPrint;
using Studio.Data.Driver;

namespace Studio.View.Module.Document.PrintDocuments
{
    /// <summary>
    /// document print management class
    /// </summary>
    public class PrintDocumentManager
    {
        #region private properties

        private PrintDocument mPrintDocument;

        #endregion

        #region construct

        public PrintDocumentManager()
        {
        }

        #endregion

        #region protect properties

        /// <summary>
        /// Returns null until CreateDocument runs, and again after DestroyDocument.
        /// </summary>
        public PrintDocument PrintDocument
        {
            get
            {
                return mPrintDocument;
            }
            protected set
            {
                mPrintDocument = value;
            }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Overridable. Any previous document is disposed before the new one is stored, so only one
        /// document is held at a time.
        /// </summary>
        public virtual void CreateDocument(IFileProxy fileProxy, ImageList dataImageList, TreeNodeAdv rootItem)
        {
            if (mPrintDocument != null)
            {
                DestroyDocument();
            }

            mPrintDocument =
                new PrintableFileSettingDocument(fileProxy, dataImageList, rootItem);
        }

        /// <summary>
        /// Does nothing if no document exists. Clearing the field after Dispose keeps a second call
        /// from disposing the same object twice.
        /// </summary>
        public void DestroyDocument()
        {
            if (mPrintDocument != null)
            {
                mPrintDocument.Dispose();
                mPrintDocument = null;
            }
        }
        #endregion

    }
}
