/*
 * Document window that compares two Modbus settings files side by side. A
 * ModbusCompareDocumentPresenter supplies the compared values, and a print document shares that
 * presenter with the view. Addresses are shown as hexadecimal columns. The IFileComparatorDocument
 * members pass straight through to the base compare document.
 */
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.View.Module.Document;
using WinFormsUI.Docking;

namespace Studio.View.Module.Modbus.Documents.Compare
{
    public class ModbusCompareDocument : DocumentCompare, IFileComparatorDocument
    {
        #region Variables

        IContainer components = null;

        #endregion

        #region Constructor
        public ModbusCompareDocument()
        {
            // The presenter and print document are created before InitializeComponent, so both
            // exist when the designer setup and InitializeAdditional run.
            mPresenter = new ModbusCompareDocumentPresenter(this);
            mPrintDocument = new ComparePrintDocument(this, mPresenter);  

            InitializeComponent();

            InitializeAdditional();

            // Language resources are loaded only at run time, not inside the designer.
            if (!DesignMode)
            {
                ChangeLanguage(LanguageResources.Manager);
            }
        }
        #endregion

        #region Protected methods
        protected override string FormatAddress(CompareInfo info)
        {
            // The column is written as four uppercase hex digits, so 255 becomes 00FF.
            return string.Format("{0:X4}", info.Column);
        }
        #endregion

        #region Component Designer
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer support, do not modify the contents of this method.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "ModbusCompareDocument";
        }
        #endregion

        #region IFileComparatorDocument Members

        void IFileComparatorDocument.Show(DockPanel panel)
        {
            base.Show(panel);
        }

        void IFileComparatorDocument.LoadData(IFileProxy proxyA, IFileProxy proxyB)
        {
            base.LoadData(proxyA, proxyB);
        }

        #endregion
    }
}
