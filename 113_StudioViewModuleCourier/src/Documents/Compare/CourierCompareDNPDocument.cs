using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.View.Module.Document;
using WinFormsUI.Docking;

namespace Studio.View.Module.Courier.Documents.Compare
{
    /// <summary>
    /// Side-by-side comparison of two Courier DNP3 files, opened by the file comparator through
    /// IFileComparatorDocument. Addresses show as in the DNP3 editor.
    /// </summary>
    public class CourierCompareDNPDocument : DocumentCompare, IFileComparatorDocument
    {
        private System.ComponentModel.IContainer components = null;

        public CourierCompareDNPDocument()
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
            // Same form as the DNP3 editor: column 10, row 3 gives "C:0A R:03".
            return string.Format("C:{0:X2} R:{1:X2}", info.Column, info.Row);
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
            this.Text = "CourierCompareDNPDocument";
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
