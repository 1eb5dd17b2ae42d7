/*
 * Dialog in which the user picks an output format (Excel, PDF or CSV) and a target file, and the
 * chosen path is read back through PrintFile. The constructor builds a suggested path from the
 * target folder and the base name. Each radio button then swaps the extension in the text box
 * through SetTbPrintFile and stripExtension. The browse button opens a save dialog filtered for
 * the chosen format, and OK adopts the typed text if nothing was browsed. isPrintFileDefined
 * checks the result with IsValidPath.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.IO;

using P30DModEditor.Utils;

namespace P30DModEditor
{
    public class FORM_PrintFile : Form
    {
        #region 1. Members

        // ================================================================================
        // Members
        // ================================================================================
        private Position parentPosition = null;

        /// <summary>
        /// These extensions are appended by the constructor and by the radio-button handlers. They
        /// include the leading dot, because stripExtension keeps the dot with the part it removes.
        /// </summary>
        private const string strEXTENSION_EXCEL = ".xls";
        private const string strEXTENSION_PDF = ".pdf";
        private const string strEXTENSION_TEXT = ".txt";
        private const string strEXTENSION_CSV = ".csv";

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private TextBox tbPrintFile;
        private Button btnPrintFile;
        private GroupBox frmPrintGroupBox1;
        private RadioButton rbtnTextFile;
        private RadioButton rbtnPdfFile;
        private RadioButton rbtnExcelFile;
        private GroupBox frmPrintGroupBox2;
        private Button btnOK;
        private Button btnCancel;

        private OpenFileDialog openFileDialog1;
        private SaveFileDialog saveFileDialog1;

        /// <summary>
        /// The PrintFileType property returns _enCsvFile for the text radio button, so _enTextFile
        /// is not produced by this class.
        /// </summary>
        public enum TenPrintFileType
        {
            _enNotAssigned = 0,
            _enExcelFile = 1,
            _enPdfFile = 2,
            _enTextFile = 3,
            _enCsvFile = 4
        }

        /// <summary>
        /// Base name used when the caller gives none, and whenever the text box holds only an
        /// extension. With the default, the suggestion becomes "*.xls" and similar.
        /// </summary>
        private string fileName = "*";

        /// <summary>
        /// Supplies the localized dialog title and filter captions used in btnPrintFile_Click.
        /// </summary>
        public System.Resources.ResourceManager LocRM = new System.Resources.ResourceManager("P30DModEditor.P30DMEdt", typeof(FORM_Main).Assembly);

        /// <summary>
        /// The result exposed through PrintFile. It is filled either by a successful browse or, at
        /// OK, from the text box.
        /// </summary>
        private string m_strPrintFile = "";
        /// <summary>
        /// Initial directory of the save dialog. The dialog's InitialDirectory is reset to
        /// m_strOrgPath after it closes.
        /// </summary>
        private string m_strTargetPath = "";
        private string m_strOrgPath = "";


        public FORM_PrintFile()
        {
            InitializeComponent();
            m_strTargetPath = "";
            m_strOrgPath = "";
        }


        public FORM_PrintFile(string _strTargetPath, string _strOrgPath, string fileName, bool printCsv, Position parentPosition)
        {
            InitializeComponent();

            if (!string.IsNullOrEmpty(fileName))
            {
                this.fileName = fileName;
            }

            m_strTargetPath = _strTargetPath;
            m_strOrgPath = _strTargetPath;

            // The base name is the field, so a null or empty file name gives the "*" fallback; a
            // null target path makes Path.Combine throw.
            tbPrintFile.Text = Path.Combine(m_strTargetPath, this.fileName);

            // Setting Checked to true raises rbtnExcelFile_CheckedChanged, which already swaps the
            // extension to ".xls". Example: "C:\out" with "dev.txt" becomes "C:\out\dev.xls".
            rbtnExcelFile.Checked = true;
            rbtnPdfFile.Checked = false;
            rbtnTextFile.Checked = false;

            // Because Excel was just checked, this takes the Excel case, and the EndsWith test
            // keeps ".xls" from being added a second time.
            switch (PrintFileType)
            {
                case TenPrintFileType._enExcelFile:
                    if (!tbPrintFile.Text.EndsWith(strEXTENSION_EXCEL))
                    {
                        tbPrintFile.Text += strEXTENSION_EXCEL;
                    }
                    break;
                case TenPrintFileType._enPdfFile:
                    tbPrintFile.Text += strEXTENSION_PDF;
                    break;
                case TenPrintFileType._enTextFile:
                    tbPrintFile.Text += strEXTENSION_TEXT;
                    break;
                case TenPrintFileType._enCsvFile:
                    tbPrintFile.Text += strEXTENSION_CSV;
                    break;
                default:
                    tbPrintFile.Text += ".*";
                    break;
            }


            // The CSV choice can be selected only when the caller passes printCsv as true.
            rbtnTextFile.Enabled = printCsv;
            this.parentPosition = parentPosition;
        }


        #endregion

        #region 2. Construction and Destruction

        // ================================================================================
        // Construction and Destruction
        // ================================================================================
        #endregion


        #region 3. Event Handlers

        // ================================================================================
        // Event Handlers
        // ================================================================================

        private void btnPrintFile_Click(object sender, System.EventArgs e)
        {
            // Cleared first, so a cancelled dialog leaves no result from an earlier browse;
            // btnOK_Click then falls back to the text box.
            m_strPrintFile = "";

            // Reset drops the title, filter and file name left by a previous use of the shared
            // dialog.
            saveFileDialog1.Reset();

            saveFileDialog1.Title = LocRM.GetString("DLGPrintFileDlgTitle");

            string strFileFilter = "";

            if (rbtnExcelFile.Checked == true)
            {
                strFileFilter = LocRM.GetString("STR_ExcelFile") + " (.xls) |*.xls";

                saveFileDialog1.DefaultExt = strEXTENSION_EXCEL;
                saveFileDialog1.FileName = "*.xls";
            }
            else if (rbtnPdfFile.Checked == true)
            {
                strFileFilter = LocRM.GetString("STR_PdfFile") + " (.pdf) |*.pdf";

                saveFileDialog1.DefaultExt = strEXTENSION_PDF;

                // temp measure until the .pdf-file can be saved correctly in the 'ModSetup' dir ...
                strFileFilter = "";
                saveFileDialog1.DefaultExt = "";
                // For PDF the filter and the default extension are left empty, so the name the
                // user types is taken as entered.
                saveFileDialog1.FileName = "*.pdf";
            }
            else if (rbtnTextFile.Checked == true)
            {
                strFileFilter = LocRM.GetString("STR_CsvFile") + " (.csv) |*.csv";

                saveFileDialog1.DefaultExt = strEXTENSION_CSV;
                saveFileDialog1.FileName = "*.csv";
            }

            saveFileDialog1.RestoreDirectory = true;

            saveFileDialog1.Filter = strFileFilter;
            saveFileDialog1.FilterIndex = 1;

            saveFileDialog1.InitialDirectory = m_strTargetPath;
            DialogResult dlgResult = saveFileDialog1.ShowDialog();

            // set dir to ...
            saveFileDialog1.InitialDirectory = m_strOrgPath;

            // Only a confirmed, non-empty choice replaces the result and the suggested text.
            if (dlgResult == DialogResult.OK && !saveFileDialog1.FileName.Equals(""))
            {
                m_strPrintFile = saveFileDialog1.FileName.ToString();
                tbPrintFile.Text = m_strPrintFile;
            }

            if (String.IsNullOrEmpty(tbPrintFile.Text))
            {
                m_strPrintFile = "";
                return;
            }
        }


        // ================================================================================
        // Member Functions
        // ================================================================================

        public void setPaths( string _strTargetPath    // the file spec where to store the pdf file ...
                            , string _strOrgPath)      // the dir where in which this page is supposed to excute ...
        {
            m_strTargetPath = _strTargetPath;
            m_strOrgPath = _strTargetPath;
        }

        public string PrintFile
        {
            get
            {
                return m_strPrintFile;
            }
        }


        /// <summary>
        /// True only for a non-empty path that begins with a drive letter, a colon and a backslash,
        /// or is otherwise rooted, and passes the character checks. Relative paths give false.
        /// </summary>
        public bool isPrintFileDefined()
        {
            if ( String.IsNullOrEmpty(m_strPrintFile) )
            {
                return false;
            }

            return IsValidPath(m_strPrintFile);
        }


        /// <summary>
        /// Examples: "C:\out\dev.xls" and "/out/dev.xls" pass. "out.xls" fails the root check.
        /// "C:\a*b.xls" and "C:\a:b.xls" fail on '*' and ':' after the first three characters.
        /// </summary>
        private bool IsValidPath(string path)
        {
            // Anything shorter than three characters cannot hold a drive prefix, and the Substring
            // calls below need at least three.
            if (path.Length < 3) return false;

            // starts with drive letter etc.
            Regex driveCheck = new Regex(@"^[a-zA-Z]:\\$");
            // The path passes if its first three characters look like "C:\" or if it is rooted in
            // any other way.
            if (!driveCheck.IsMatch(path.Substring(0, 3)) && !Path.IsPathRooted(path)) return false;

            //additional checks for file-/dirname ...
            string strTheRest = path.Substring(3, path.Length - 3);
            string strIllegalChars = new string(Path.GetInvalidPathChars());
            // The separator character is taken out of the extra set, so it stays legal in the rest
            // of the path. On Windows the backslash is not in that set, so nothing is removed.
            strIllegalChars += (":/?*" + "\"").Replace(Path.DirectorySeparatorChar.ToString(), "");

            Regex badChar = new Regex("[" +
              Regex.Escape(strIllegalChars) + "]");

            if (badChar.IsMatch(strTheRest)) return false;

            string fullPath = Path.GetFullPath(path);
            DirectoryInfo dir = new DirectoryInfo(fullPath);

            // A path whose directory part cannot be derived is reported as invalid instead of
            // throwing.
            try
            {
                string folder = Path.GetDirectoryName(fullPath);
            }
            catch
            {
                return false;
            }

            return true;
        }


        /// <summary>
        /// Derived from the radio buttons each time it is read. Excel wins if several are checked,
        /// and none checked gives _enNotAssigned.
        /// </summary>
        public TenPrintFileType PrintFileType
        {
            get
            {
                if (rbtnExcelFile.Checked == true)
                {
                    return FORM_PrintFile.TenPrintFileType._enExcelFile;
                }
                else if (rbtnPdfFile.Checked == true)
                {
                    return FORM_PrintFile.TenPrintFileType._enPdfFile;
                }
                else if (rbtnTextFile.Checked == true)
                {
                    return FORM_PrintFile.TenPrintFileType._enCsvFile;
                }

                return FORM_PrintFile.TenPrintFileType._enNotAssigned;
            }
        }


        private void btnOK_Click(object sender, EventArgs e)
        {
            // A path typed by hand counts only when no browse result exists. A browsed path stays
            // even if the text was edited afterwards.
            if ( String.IsNullOrEmpty(m_strPrintFile) )
                if ( !String.IsNullOrEmpty(tbPrintFile.Text) )
                    m_strPrintFile = tbPrintFile.Text;
            
            // Setting DialogResult closes a form shown with ShowDialog and reports OK to the
            // caller.
            this.DialogResult = DialogResult.OK;
        }


        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FORM_PrintFile));
            this.tbPrintFile = new System.Windows.Forms.TextBox();
            this.btnPrintFile = new System.Windows.Forms.Button();
            this.frmPrintGroupBox1 = new System.Windows.Forms.GroupBox();
            this.rbtnTextFile = new System.Windows.Forms.RadioButton();
            this.rbtnPdfFile = new System.Windows.Forms.RadioButton();
            this.rbtnExcelFile = new System.Windows.Forms.RadioButton();
            this.frmPrintGroupBox2 = new System.Windows.Forms.GroupBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.frmPrintGroupBox1.SuspendLayout();
            this.frmPrintGroupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // tbPrintFile
            // 
            resources.ApplyResources(this.tbPrintFile, "tbPrintFile");
            this.tbPrintFile.Name = "tbPrintFile";
            // 
            // btnPrintFile
            // 
            resources.ApplyResources(this.btnPrintFile, "btnPrintFile");
            this.btnPrintFile.Name = "btnPrintFile";
            this.btnPrintFile.UseVisualStyleBackColor = true;
            this.btnPrintFile.Click += new System.EventHandler(this.btnPrintFile_Click);
            // 
            // frmPrintGroupBox1
            // 
            this.frmPrintGroupBox1.Controls.Add(this.rbtnTextFile);
            this.frmPrintGroupBox1.Controls.Add(this.rbtnPdfFile);
            this.frmPrintGroupBox1.Controls.Add(this.rbtnExcelFile);
            resources.ApplyResources(this.frmPrintGroupBox1, "frmPrintGroupBox1");
            this.frmPrintGroupBox1.Name = "frmPrintGroupBox1";
            this.frmPrintGroupBox1.TabStop = false;
            // 
            // rbtnTextFile
            // 
            resources.ApplyResources(this.rbtnTextFile, "rbtnTextFile");
            this.rbtnTextFile.Name = "rbtnTextFile";
            this.rbtnTextFile.TabStop = true;
            this.rbtnTextFile.UseVisualStyleBackColor = true;
            this.rbtnTextFile.CheckedChanged += new System.EventHandler(this.rbtnTextFile_CheckedChanged);
            // 
            // rbtnPdfFile
            // 
            resources.ApplyResources(this.rbtnPdfFile, "rbtnPdfFile");
            this.rbtnPdfFile.Name = "rbtnPdfFile";
            this.rbtnPdfFile.TabStop = true;
            this.rbtnPdfFile.UseVisualStyleBackColor = true;
            this.rbtnPdfFile.CheckedChanged += new System.EventHandler(this.rbtnPdfFile_CheckedChanged);
            // 
            // rbtnExcelFile
            // 
            resources.ApplyResources(this.rbtnExcelFile, "rbtnExcelFile");
            this.rbtnExcelFile.Name = "rbtnExcelFile";
            this.rbtnExcelFile.TabStop = true;
            this.rbtnExcelFile.UseVisualStyleBackColor = true;
            this.rbtnExcelFile.CheckedChanged += new System.EventHandler(this.rbtnExcelFile_CheckedChanged);
            // 
            // frmPrintGroupBox2
            // 
            this.frmPrintGroupBox2.Controls.Add(this.tbPrintFile);
            this.frmPrintGroupBox2.Controls.Add(this.btnPrintFile);
            resources.ApplyResources(this.frmPrintGroupBox2, "frmPrintGroupBox2");
            this.frmPrintGroupBox2.Name = "frmPrintGroupBox2";
            this.frmPrintGroupBox2.TabStop = false;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // FORM_PrintFile
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.frmPrintGroupBox2);
            this.Controls.Add(this.frmPrintGroupBox1);
            this.ForeColor = System.Drawing.SystemColors.ControlText;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "FORM_PrintFile";
            this.Load += new System.EventHandler(this.FORM_PrintFile_Load);
            this.frmPrintGroupBox1.ResumeLayout(false);
            this.frmPrintGroupBox1.PerformLayout();
            this.frmPrintGroupBox2.ResumeLayout(false);
            this.frmPrintGroupBox2.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// CheckedChanged fires both when a button gains its check and when it loses it, and these
        /// handlers do not test Checked.
        /// </summary>
        private void rbtnPdfFile_CheckedChanged(object sender, EventArgs e)
        {
            SetTbPrintFile(strEXTENSION_PDF);
        }


        private void rbtnExcelFile_CheckedChanged(object sender, EventArgs e)
        {
            SetTbPrintFile(strEXTENSION_EXCEL);
        }


        private void rbtnTextFile_CheckedChanged(object sender, EventArgs e)
        {
            SetTbPrintFile(strEXTENSION_CSV);
        }

        
        /// <summary>
        /// Example: "C:\out\dev.xls" with ".pdf" gives "C:\out\dev.pdf". An empty box gives
        /// fileName plus the extension, such as "*.pdf", with no folder.
        /// </summary>
        private void SetTbPrintFile(string extension)
        {
            string oldExtension = "";
            string file = stripExtension(tbPrintFile.Text, out oldExtension);

            if (string.IsNullOrEmpty(file))
            {
                file = fileName;
            }

            tbPrintFile.Text = file;
            tbPrintFile.Text += extension;
            tbPrintFile.Refresh();
        }


        /// <summary>
        /// Splits at the last dot of the file name and keeps the dot with the extension: "a.b.xls"
        /// gives "a.b" and ".xls". With no dot after the last folder separator the input comes back
        /// unchanged and the extension is "". Null input throws.
        /// </summary>
        private string stripExtension(string _strFileSpec, out string _strExt)
        {
            _strExt = "";

            int iDotPos = _strFileSpec.LastIndexOf('.');
            string strWithoutExt = "";

            // LastIndexOfAny returns -1 when there is no separator, so "dev.xls" still splits. A
            // dot that lies only in a folder name, as in "C:\a.b\dev", is not taken as an
            // extension.
            if (iDotPos > _strFileSpec.LastIndexOfAny(new char[] { '\\', '/' }))
            {
                strWithoutExt = _strFileSpec.Substring(0, iDotPos);
                _strExt = _strFileSpec.Substring(iDotPos, _strFileSpec.Length - iDotPos);
            }
            else
            {
                strWithoutExt = _strFileSpec;
                _strExt = "";
            }

            return strWithoutExt;
        }


        /// <summary>
        /// The Position helper computes the location from this form's size, which is only final
        /// once the form loads.
        /// </summary>
        private void FORM_PrintFile_Load(object sender, EventArgs e)
        {
            if (parentPosition != null)
                this.Location = parentPosition.GetMiddelOfParent(this.Width, this.Height);
        }

        #endregion
    }
}
