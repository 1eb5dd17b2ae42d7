using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.View.Module.Document;
using WinFormsUI.Docking;

namespace Studio.View.Module.Courier.Documents.Compare
{
    /// <summary>
    /// Side-by-side comparison of two Courier settings files, opened by the file comparator through
    /// IFileComparatorDocument. Addresses show as Courier column.row in hex.
    /// </summary>
    public class CourierCompareDocument : DocumentCompare, IFileComparatorDocument
    {
        private System.ComponentModel.IContainer components = null;

        public CourierCompareDocument()
        {
            mPresenter = new DocumentComparePresenter(this);
            mPrintDocument = new ComparePrintDocument(this, mPresenter);

            InitializeComponent();
            InitializeAdditional();

            if (!DesignMode)
            {
                ChangeLanguage(LanguageResources.Manager);
            }
        }

        protected override string FormatAddress(CompareInfo info)
        {
            // Same form as the Courier settings editor: column 10, row 5 gives "0A.05".
            return string.Format("{0:X2}.{1:X2}", info.Column, info.Row);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "CourierCompareDocument";
        }

        void IFileComparatorDocument.Show(DockPanel panel)
        {
            base.Show(panel);
        }

        void IFileComparatorDocument.LoadData(IFileProxy proxyA, IFileProxy proxyB)
        {
            base.LoadData(proxyA, proxyB);
        }
    }
}
