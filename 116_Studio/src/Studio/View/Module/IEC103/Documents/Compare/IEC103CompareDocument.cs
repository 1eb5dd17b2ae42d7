/*
 * Shows a side-by-side comparison of two IEC103 files on top of the shared DocumentCompare base,
 * supplying the address text and the multi-value tooltip that the base asks for through overrides.
 * The constructor wires a presenter and a print document to the view before the designer setup
 * runs, and the IFileComparatorDocument members pass their calls straight to the base class.
 */
using System;
using System.Windows.Forms;
using Studio.View.Module.Document;
using Studio.Data.Library;
using Studio.Data.Facade;
using System.Collections.Generic;
using Melrovex.Globalization;
using System.ComponentModel;
using System.Text;
using Studio.Data.Facade.FilesManagement;
using WinFormsUI.Docking;

namespace Studio.View.Module.IEC103.Documents.Compare
{
    public class IEC103CompareDocument : DocumentCompare, IFileComparatorDocument
    {
        public IEC103CompareDocument()
        {
            // The print document receives the presenter, so the presenter has to be created first.
            mPresenter = new IEC103CompareDocumentPresenter(this);
            mPrintDocument = new ComparePrintDocument(this, mPresenter);

            InitializeComponent();
            InitializeAdditional();

            // The group name key and the localized texts are applied only at run time, not while
            // the form is open in the designer.
            if (!DesignMode)
            {
                GroupNameKey = "FunctionGroup";
                ChangeLanguage(LanguageResources.Manager);
            }
        }
        
        protected override string FormatAddress(CompareInfo info)
        {
            // Both parts are zero-padded to at least three digits: Column 5 and Row 12 give
            // "005.012"; values above 999 keep all their digits.
            return string.Format("{0:D3}.{1:D3}", info.Column, info.Row);
        }

        protected override string GetTooltipForMultivalueSetting(CompareInfo info, bool isFile1Checked)
        {
            // Returns an empty tooltip when there is no info or neither side has a list; a single
            // missing list is treated as empty.
            if (info == null || info.ValuesListA == null && info.ValuesListB == null)
            {
                return String.Empty;
            }
            int lengthA = (info.ValuesListA == null) ? 0 : info.ValuesListA.Count;
            int lengthB = (info.ValuesListB == null) ? 0 : info.ValuesListB.Count;

            int maxLength = lengthA > lengthB ? lengthA : lengthB;
            // Only list A sets the column width, measured on its untrimmed strings, so the B
            // values line up after the tab.
            int longestStringLength = GetLongestStringLength(info.ValuesListA);

            StringBuilder tooltip = new StringBuilder();
            // Builds one line per index up to the longer list, e.g. A = ["ab","c"] and B = ["x"]
            // give "ab \tx" and "c  \t"; tabs inside values become spaces so they cannot break the
            // two-column layout.
            for (int i = 0; i < maxLength; i++)
            {
                string strA = String.Empty;
                if (i < lengthA)
                {
                    strA = info.ValuesListA[i].Trim().Replace('\t', ' ');
                }

                tooltip.Append(strA.PadRight(longestStringLength + 1) + "\t");
                if (i < lengthB)
                {
                    tooltip.Append(info.ValuesListB[i].Trim().Replace('\t', ' '));
                }
                tooltip.AppendLine();
            }

            return tooltip.ToString();
        }

        private int GetLongestStringLength(List<string> list)
        {
            if (list == null)
            {
                return 0;
            }
            int longestString = 0;
            foreach (var str in list)
            {
                if (str.Length > longestString)
                {
                    longestString = str.Length;
                }
            }
            return longestString;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components = null;

        #region Designer Generated Code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "IEC103CompareDocument";
        }

        #endregion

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
