/*
 * A dockable window lists the curves of a CurveDocument in a checkable list and plots the checked
 * ones, together with their shadow curves, on a ZedGraph pane. Each plotted LineItem keeps its
 * Curve in Tag, and that link is how list rows, graph lines and double-clicked points are matched
 * to each other. The document's CurveListChange event drives every list and graph update, while
 * selecting a row sets both the document's CurrentSelection and this form's Curve, which the menu
 * commands act on. Saving passes the target curve and format through mSavedCurve and mSaveMode,
 * which are set before a write and cleared after, so the save dialog's FileOk handler and
 * SetSaveStrategyAndCallSave know what to write. Device menus edit connection settings, send the
 * selected curve, or extract one of four device curves into a file that is then loaded like an
 * opened file.
 */
using Studio.Tools.CCT.Communication;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Data.FileOperations;
using FileOperations = Studio.Tools.CCT.Data.FileOperations;
using Studio.Tools.CCT.Interface;
using Studio.Tools.CCT.Properties;
using Studio.Tools.CCT.View.Abstract;
using Studio.Tools.CCT.View.Commands;
using Studio.Tools.CCT.View.FormulaView;
using Studio.Tools.CCT.View.InfoView;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using UserCurveTool.Languages;
using WinFormsUI.Docking;
using ZedGraph;

namespace Studio.Tools.CCT.View.GraphView
{
  public class CurveGraphForm : DockContent, IView
	{
    /// <summary>
    /// Backing field for the CurveInfoForm property, created on first use; code that must not
    /// create the form tests this field directly instead of the property.
    /// </summary>
    private CurveInfoForm pCurveInfoForm = null;    
		private CurveDocument  mDocument;
    /// <summary>
    /// The curve of the selected list row; write it through the Curve property so the Save, Save As
    /// and Close Curve menu items follow it.
    /// </summary>
    private Curve mCurve = null;
    /// <summary>
    /// Curve being written by the save currently in progress; non-null only between the start and
    /// end of SaveCurve or SaveAsCurve, where the FileOk handler and SetSaveStrategyAndCallSave
    /// read it.
    /// </summary>
    private Curve mSavedCurve = null;
    /// <summary>
    /// Format of the save in progress, paired with mSavedCurve and reset to eNone when that save
    /// ends; SetSaveStrategyAndCallSave chooses the writer from it together with the file
    /// extension.
    /// </summary>
    private FileOperations.eSaveMode mSaveMode = FileOperations.eSaveMode.eNone;

    /// <summary>
    /// Menu-level save requests; SaveCurve(SaveOperationEnum) maps the UserCurve and DDC values
    /// onto the selected curve and the ProductCurve values onto its shadow curve.
    /// </summary>
    private enum SaveOperationEnum
    {
      UserCurve_Save = 0,
      UserCurve_SaveAs = 1,
      ProductCurve_Save = 2,
      ProductCurve_SaveAs = 3,
      DDC_SaveAs = 4,
    }

    /// <summary>
    /// Results of a device transfer, grouped by numeric range: values from Errors (1000) upward
    /// count as errors, values from Warnings (100) up to 999 as warnings, and anything lower as
    /// information, as tested by IsError and IsWarning.
    /// </summary>
    public enum eCommunicationResults
    {
      NotSet = 0,
      Ok = 1,
      Warnings = 100,
      Canceled = 101,
      Errors = 1000,
      OpenConnection = 1001,
      ReceiveBlockFrom = 1002,
      AddingCurve = 1003,
      SavingCurve = 1004,
      NoDeviceConnection = 1005,
      RelayBlocked = 1006,      
    }
    /// <summary>
    /// Filter for input table (user view) files: CSV first, then all files, so FilterIndex 1 is CSV
    /// and 2 is all files.
    /// </summary>
    public static string sUserViewFiles_filter = String.Format("{0} (*.csv)|*.csv|{1} (*.*)|*.*",
        LanguageResources.GetString("CSVfiles"), LanguageResources.GetString("AllFiles"));

    /// <summary>
    /// The product filter puts CRV first and then appends the whole user filter, giving CRV, CSV
    /// and all files as indexes 1, 2 and 3.
    /// </summary>
    public static string sProductViewFiles_filter = String.Format("{0} (*.crv)|*.crv|{1}",
        LanguageResources.GetString("CurveFiles"),sUserViewFiles_filter);

    public static string sDccFiles_filter = String.Format("{0} (*.dcc)|*.dcc|{1} (*.*)|*.*", 
      LanguageResources.GetString("DccFiles"), LanguageResources.GetString("AllFiles"));

    #region component variables
    private System.ComponentModel.IContainer components;
    private SplitContainer splitContainer1;
    private ListView Curveslist;
    private ColumnHeader columnName;
    private ColumnHeader columnDescription;
    private ZedGraphControl zg1;
    private ContextMenuStrip contextMenuStrip1;
    private ToolStripMenuItem mContextMenu_Close;
    private MenuStrip menuStrip;
    private ToolStripMenuItem menuItem_File;
    private ToolStripMenuItem menuItem_File_New;
    private ToolStripMenuItem mContextMenu_InputTable;
    private ToolStripSeparator toolStripSeparator3;
    private ToolStripMenuItem menuItem_File_CloseCurve;
    private ToolStripSeparator toolStripSeparator4;
    private ToolStripMenuItem menuItem_File_Save;
    private ToolStripMenuItem menuItem_File_SaveAs;
    private ToolStripSeparator toolStripSeparator5;
    private ToolStripMenuItem menuItem_File_Exit;
    private OpenFileDialog openCurveDialog1;
    private SaveFileDialog saveCurveDialog1;
    private SaveFileDialog saveCurveDialogOnlyFileName;
    private ToolStripMenuItem menuItem_View;
    private ToolStripMenuItem menuItem_View_ShowCurveDetails;
    private ToolStripMenuItem menuItem_View_ShowFormulaEditor;
    private ToolStripMenuItem menuItem_Help;
    private ToolStripMenuItem menuItem_Help_HelpContent;
    private ToolStripSeparator toolStripSeparator1;
    private ToolStripMenuItem menuItem_Help_About;
    private ToolStripMenuItem mContextMenu_ShowDetails;
    private ToolStripSeparator toolStripSeparator2;
    private ToolStripMenuItem mContextMenu_NewCurve;
    private ToolStripMenuItem menuItem_GraphOptions;
    private ToolStripMenuItem menuItem_GraphOptions_XAxisScale;
    private ToolStripMenuItem menuItem_GraphOptions_XAxisScale_Linear;
    private ToolStripMenuItem menuItem_GraphOptions_XAxisScale_Logarithmic;
    private ToolStripMenuItem menuItem_GraphOptions_YAxisScale;
    private ToolStripMenuItem menuItem_GraphOptions_YAxisScale_Linear;
    private ToolStripMenuItem menuItem_GraphOptions_YAxisScale_Logarithmic;
    private ToolStripMenuItem menuItem_GraphOptions_DrawGridLines;
    private ToolStripMenuItem menuItem_GraphOptions_DrawGridLines_MajorGridLines;
    private ToolStripMenuItem menuItem_GraphOptions_DrawGridLines_MinorGridLines;
    private ToolStripMenuItem menuItem_File_Save_InputTableView;
    private ToolStripMenuItem menuItem_File_Save_ProductView;
    private ToolStripMenuItem menuItem_File_SaveAs_InputTableView;
    private ToolStripMenuItem menuItem_File_SaveAs_ProductView;
    private ToolStripMenuItem menuItem_Device;
    private ToolStripMenuItem menuItem_Device_ConnectionConfig;
    private ToolStripMenuItem menuItem_Device_SendCurve;
    private ToolStripMenuItem menuItem_Device_ExtractCurve;
    private ToolStripMenuItem menuItem_File_SaveAs_DccFile;
    private ToolStripMenuItem menuItem_File_New_Formula;
    private ToolStripMenuItem menuItem_File_New_InputTable;
    private ToolStripMenuItem menuItem_Language;
    private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve1;
    private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve2;
    private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve3;
    private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve4;
    private ToolStripMenuItem menuItem_File_Print;
    private ToolStripSeparator toolStripSeparator6;
    private ToolStripMenuItem menuItem_File_PrintPreview;
    private ToolStripMenuItem menuItem_File_PageSetup;
    private ToolStripMenuItem mContextMenu_Open;
    private ToolStripMenuItem openToolStripMenuItem1;
    private ToolStripMenuItem mContextMenu_Formula;
    private ColumnHeader columnFileName;
    #endregion

    /// <summary>
    /// The document handler is attached before InitializeComponent, and the language is applied
    /// only outside the designer. RegisterHandlers lets the "ChangeLanguage" command reach
    /// OnChangeLanguage. No curve is selected yet, so the curve-dependent menu items start disabled
    /// and the context menu shows only New Curve.
    /// </summary>
    public CurveGraphForm(CurveDocument document)
    {
      mDocument = document;
      mDocument.CurveListChange += new EventHandler<CurvesListChangedEventArgs>(mDocument_CurveListChange);
      InitializeComponent();
      InitializeLanguageItems();

      this.mContextMenu_ShowDetails.Visible = false;
      this.mContextMenu_Close.Visible = false;
      toolStripSeparator2.Visible = false;
      this.zg1.GraphPane.Title.FontSpec.IsAntiAlias = true;
      SetButtons(false);
      CommandManager.RegisterHandlers(this);

      if (!DesignMode)
      {
        ChangeLanguage(LanguageResources.Manager);
      }
    }
		/// <summary>
		/// Builds one Language menu entry per available language, with the language code in Tag and
		/// a check on the current one; changeLanguageItemClick later reads Tag back. A menu with a
		/// single language gets that one entry disabled.
		/// </summary>
		private void InitializeLanguageItems()
		{
			String currentLanguage = LanguageResources.Language;
			foreach (KeyValuePair<String, String> langCode in LanguageResources.AvailableLanguages)
			{
				ToolStripMenuItem item = new ToolStripMenuItem(langCode.Value);
				item.Tag = langCode.Key;

				menuItem_Language.DropDownItems.Add(item);
				item.Checked = currentLanguage.Equals(item.Tag);
				item.Click += new EventHandler(changeLanguageItemClick);
			}
			if (menuItem_Language.DropDownItems.Count == 1)
			{
				menuItem_Language.DropDownItems[0].Enabled = false;
			}
		}

    /// <summary>
    /// Setting the curve enables Save, Save As and Close Curve when it is non-null and disables
    /// them when it is null, so menu state always follows the selection.
    /// </summary>
    private Curve Curve
    {
      get
      {
        return mCurve;
      }
      set
      {
        mCurve = value;
        if (mCurve != null)
        {
          SetButtons(true);

        }
        else
        {
          SetButtons(false);          
        }                    
      }
    }
    /// <summary>
    /// Lazily creates the details form and subscribes to its DataChanged event. Any exception
    /// during creation is swallowed, so the property returns null when the form could not be built;
    /// callers use its members directly.
    /// </summary>
    private CurveInfoForm CurveInfoForm
		{
			get
			{
				if (pCurveInfoForm == null)
				{
					try
					{
            pCurveInfoForm = new CurveInfoForm(mDocument,this);
						pCurveInfoForm.DataChanged += new EventHandler<DataModificationArgs>(pCurveInfoForm_DataChanged);
					}
					catch (Exception) { }
				}
				return pCurveInfoForm;
			}
		}
    /// <summary>
    /// Reacts only to header updates of a Curve: the row for that curve gets its name text
    /// refreshed (with the "*" mark when modified), and a checked row is unchecked and rechecked so
    /// ItemChecked erases and redraws it on the graph.
    /// </summary>
    private void pCurveInfoForm_DataChanged(object sender, DataModificationArgs e)
    {      
      Curve Cv = e.Element as Curve;
      if (Cv == null)
      {
        return;
      }
      if (e.Mode == eDataModificationMode.eUpdateHeader)
      {
        foreach (ListViewItem item in this.Curveslist.Items)
        {
          if (item.Tag as Curve == Cv)
          {
            item.SubItems[0].Text= GetCurveNameTextByModify(Cv);
            if (item.Checked)
            {
              item.Checked = false;
              item.Checked = true;
            }
          }
        }
      }
    }

    public CurveDocument Document
    {
      get { return mDocument; }
      set { mDocument = value; }
    }

    public event EventHandler<CurveShowingChangedEventArgs> CurveShowingChange;
    public event EventHandler<CurvePointDoubleClickedEventArgs> CurvePointDoubleClicked;

    

    /// <summary>
    /// Raises CurveShowingChange for a non-null curve; a null curve is ignored.
    /// </summary>
    private void RaiseCurveShowingChanged(Curve changedCurve)
    {
      if (changedCurve == null) return;
      CurveShowingChange.Invoke(this, new CurveShowingChangedEventArgs(changedCurve));
    }
    /// <summary>
    /// Raises CurvePointDoubleClicked only for a non-null curve and a point index of zero or more.
    /// </summary>
    private void RaiseCurvePointDoubleClicked(Curve cv, int idx)
    {
      if (cv == null || idx < 0) return;
      CurvePointDoubleClicked.Invoke(this, new CurvePointDoubleClickedEventArgs(cv, idx));
    }


    private void mNewDataPoints_MenuTSMI_Click(object sender, EventArgs e)
    {
      ContextMenu_NewCurve_Click(sender, e);
    }

    private void OpenUserCurveMenuItem_Click(object sender, EventArgs e)
    {
      try
      {
        DialogResult res = openCurveDialog1.ShowDialog(this);
        if (DialogResult.OK == res)
        {
          AddNewCurveFromFileToDocument(openCurveDialog1.FileName);
        }
      }
      catch (Exception) { }
    }

    private void formulaToolStripMenuItem_Click(object sender, EventArgs e)
    {
      bool ParentOpensFormula = true;
      startCurveFormulaForm(ParentOpensFormula);
    }

    /// <summary>
    /// Creates a curve in the document, points it at the given file, reads it and, on success, adds
    /// it to the document and builds its shadow curve. Returns the new curve, or null after an
    /// error message when the path cannot be split or the read fails.
    /// </summary>
    private Curve AddNewCurveFromFileToDocument(string fileFullPath)
    {
      Curve Cv = mDocument.NewCurve();

      try
      {
        Cv.FileName = Path.GetFileName(fileFullPath);
        Cv.FileDir = Path.GetDirectoryName(fileFullPath);
      }
      catch (Exception)
      {
        ShowMessageBoxAsError(this, LanguageResources.GetString("InternalError"));
        return null;
      }

      // Read result codes this method distinguishes; any other non-zero code gets the generic
      // opening-file message with the curve's path.
      const int outOfMemExcCode = -20;
      const int otherExcCode = -10;
      const int noErrors = 0;

      string errMsg = String.Empty;
      bool Error = true;
      int iRes = Cv.Read();

      // Every non-zero read result is shown as an error and stops the load with null, because
      // Error is set to true above; for example -20 shows the "InvalidNumberOfPoints" text.
      if (iRes != noErrors)
      {
        switch (iRes)
        {
          case outOfMemExcCode:
            errMsg = LanguageResources.GetString("InvalidNumberOfPoints");
            break;
          case otherExcCode:
            errMsg = string.Format (
              LanguageResources.GetString("ErrorDuringHeaderReading"),iRes.ToString());
            break;
          default:
            errMsg = string.Format(
              LanguageResources.GetString("ErrorDuringOpeningFile"), Cv.FilePath);
            break;
        }

        if (iRes != noErrors)
        {
          if (Error)
          {
            ShowMessageBoxAsError(this, errMsg);
            return null;
          }
          else
          {
            ShowMessageBoxAsWarning(this, errMsg);
          }
        }
      }

      // After loading, a CSV curve keeps its file name and directory. A CRV curve keeps only the
      // bare name and loses its directory, and any other source loses both, so a later Save goes
      // through the Save As dialog because SaveCurve treats an empty FileDir that way.
      switch (Cv.SourceType)
      {
        case Curve.CurveSourceType.CsvFile:
          break;
        case Curve.CurveSourceType.CrvFile:
          Cv.FileDir = String.Empty;
          try
          {
            Cv.FileName = Path.GetFileNameWithoutExtension(Cv.FileName);
          }
          catch (Exception)
          {
            Cv.FileName = string.Empty;
          }
          break;
        default:
          Cv.FileDir = String.Empty;
          Cv.FileName = String.Empty;
          break;
      }
      // The curve is added before its shadow is updated and interpolated, so the add notification
      // reaches the list before the product view exists.
      mDocument.AddCurve(Cv);
      mDocument.UpdateCurveShadowAndInterpolate(Cv);
    
      return Cv;
    }

    private void saveAsUserViewToolStripMenuItem_Click(object sender, EventArgs e)
    {
      SaveCurve(SaveOperationEnum.UserCurve_SaveAs);
    }

    private void saveProductViewToolStripMenuItem_Click(object sender, EventArgs e)
    {
      SaveCurve(SaveOperationEnum.ProductCurve_Save);
    }

    private void saveAsProductViewToolStripMenuItem_Click(object sender, EventArgs e)
    {
      SaveCurve(SaveOperationEnum.ProductCurve_SaveAs);
    }

    private void saveAsDccFileToolStripMenuItem_Click_1(object sender, EventArgs e)
    {
      SaveCurve(SaveOperationEnum.DDC_SaveAs);
    }


    private void saveUserViewToolStripMenuItem_Click(object sender, EventArgs e)
    {
      SaveCurve(SaveOperationEnum.UserCurve_Save);
    }

    
		/// <summary>
		/// Runs while the dialog is still open, after SaveAsCurve has stored mSavedCurve and
		/// mSaveMode and before it clears them, so the file is written here and not after
		/// ShowDialog returns. e.Cancel is set only when the write fails, which keeps the dialog
		/// open; otherwise the dialog closes with OK once a name is accepted.
		/// </summary>
		private void saveFileDialog1_FileOk(object sender, CancelEventArgs e)
		{
      // Splits the chosen path into the curve's FileName and FileDir; a failure to split shows an
      // internal error and leaves the dialog to close normally.
      Curve Cv = mSavedCurve;

      try
      {
        Cv.FileName = Path.GetFileName(saveCurveDialog1.FileName);
        Cv.FileDir = Path.GetDirectoryName(saveCurveDialog1.FileName);
      }
      catch (Exception)
      {
        ShowMessageBoxAsError(this, LanguageResources.GetString("InternalError"));
        return;
      }
      // When the typed name has no extension, one is appended from the dialog's FilterIndex plus
      // this offset: a sum of 1 appends ".crv", 3 appends ".dcc", and any other sum appends
      // ".csv".
      int IndexOfCurrextSelection = 1;
      FileOperations.eSaveMode currentSaveMode = mSaveMode;

      if (String.IsNullOrEmpty(Path.GetExtension(Cv.FileName)))
      {
        switch (saveCurveDialog1.FilterIndex + IndexOfCurrextSelection)
        {
          case 1:
            Cv.FileName += ".crv";
            break;
          case 3:
            Cv.FileName += ".dcc";
            break;
          default:
            Cv.FileName += ".csv";
            break;
        }
      }

			if (SetSaveStrategyAndCallSave() != 0)
			{
        MessageBox.Show(LanguageResources.GetString("SavingFailed"), 
          LanguageResources.GetString ("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        e.Cancel = true;
				return;
			}
		}
    /// <summary>
    /// Public entry that saves the product view (shadow curve) of the selected curve and returns
    /// SaveCurve's result code.
    /// </summary>
    public int SaveProductCurve()
    {
      return SaveCurve(SaveOperationEnum.ProductCurve_Save);
    }

    /// <summary>
    /// Asks whether to save a curve that is modified or has no directory. Returns -1 when nothing
    /// is asked (null curve, or a curve with a directory and no changes), 1 on Cancel, 0 on No, and
    /// on Yes the result of saving as a user curve. Callers treat any value above zero as a request
    /// to stop closing.
    /// </summary>
    private int SaveCurveIfRequired(Curve curve)
    {
      int curveWasSavedFlag = -1;
      if (curve == null)
      {
        return curveWasSavedFlag;
      }

      if (!String.IsNullOrEmpty(curve.FileDir) && !curve.Modified) 
      {
        return curveWasSavedFlag;
      }
      else
      {
        const int CancelationFlag = 1;
        const int NoFlag = 0;

        string textMessage = String.Format("{0}\n\n{1}:\t{2}\n{3}:\t{4}",
          LanguageResources.GetString("UserCurveIsChanged"),
          LanguageResources.GetString("UserCurve"), curve.Name,
          LanguageResources.GetString("FileName"), curve.FileName);

        string title = LanguageResources.GetString("Saving");
        DialogResult res = MessageBox.Show(this, textMessage, title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
        switch (res)
        {
          case DialogResult.Cancel:
            curveWasSavedFlag = CancelationFlag;
            break;
          case DialogResult.Yes:
            // A Cancel in the Save As dialog opened from here also returns 1, so it stops the
            // close just like Cancel in this message box.
            curveWasSavedFlag = SaveCurve(curve, FileOperations.eSaveMode.eAsUserCurve);
            break;

          default:
            curveWasSavedFlag = NoFlag;
            break;
        }
      }
      return curveWasSavedFlag;
    }

    /// <summary>
    /// Runs a menu save for the selected curve and returns 0 on success, 1 when a dialog was
    /// cancelled and -1 on failure. The first switch handles user and DCC saves of the curve
    /// itself; the second handles product saves of its shadow curve, which must exist.
    /// </summary>
    private int SaveCurve(SaveOperationEnum saveOperationEnum)
    {
      bool SaveUserCurve = true;
      bool SaveProductCurve = true;
      int Res = -1;
      if (Curve == null)
      {
        ShowMessageBoxAsWarning(this, LanguageResources.GetString("NothingToSave"));
        return Res;
      }

      switch (saveOperationEnum)
      {
        case SaveOperationEnum.UserCurve_Save:
          Res = SaveCurve(Curve, FileOperations.eSaveMode.eAsUserCurve);
          break;
        case SaveOperationEnum.UserCurve_SaveAs:
          Res = SaveAsCurve(Curve, FileOperations.eSaveMode.eAsUserCurve);
          break;
        case SaveOperationEnum.DDC_SaveAs:
          Res = SaveAsCurve(Curve, FileOperations.eSaveMode.eAsDccFile);
          break;
        default:
          SaveUserCurve = false;
          break;
      }

      // Only product requests reach this check with SaveUserCurve false, so a product save of a
      // curve without a shadow curve warns and returns -1.
      if (!SaveUserCurve && Curve.ShadowCurve == null)
      {
        ShowMessageBoxAsWarning(this, LanguageResources.GetString("NothingToSave"));
        return Res;
      }

      switch (saveOperationEnum)
      {
        case SaveOperationEnum.ProductCurve_Save:
          Res = SaveCurve(Curve.ShadowCurve, FileOperations.eSaveMode.eAsProductCurve);
          break;
        case SaveOperationEnum.ProductCurve_SaveAs:
          Res = SaveAsCurve(Curve.ShadowCurve, FileOperations.eSaveMode.eAsProductCurve);
          break;
        default:
          SaveProductCurve = false;
          break;
      }

      // On success the curve that was written is marked unmodified; for a user curve the details
      // form is told to refresh its header, which in turn clears the "*" mark in the list through
      // pCurveInfoForm_DataChanged.
      if (Res == 0)
      {
        Curve Cv = null;

        if (SaveUserCurve)
        {
          Cv = Curve;
        }
        else if (SaveProductCurve)
        {
          Cv = Curve.ShadowCurve;
        }
        else
        {
          throw new Exception("Saving the curve: Internal error.");
        }
        Cv.Modified = false;
        if (Cv.IsUserCurve)
        {
          CurveInfoForm.RaiseDataChanged(Cv, eDataModificationMode.eUpdateHeader);
        }
      }

      // Only negative results show the failure message; a cancelled dialog (1) stays silent.
      if (Res < 0)
      {
        ShowMessageBoxAsError(this,LanguageResources.GetString("SavingFailed"));
      }

      return Res;
    }

    /// <summary>
    /// Writes a curve in the given mode: a curve without a directory goes through Save As,
    /// otherwise the shared save fields are set, the file is written in place, and the fields are
    /// cleared again. Returns the write result, or SaveAsCurve's 0, 1 or -1.
    /// </summary>
    public int SaveCurve(Curve curve, FileOperations.eSaveMode mode)
    {
      int Res = 0;

      if (String.IsNullOrEmpty(curve.FileDir))
      {
        Res = SaveAsCurve(curve, mode);
      }
      else
      {
        mSavedCurve = curve;
        mSaveMode = mode;
        Res = SetSaveStrategyAndCallSave();
        mSaveMode = FileOperations.eSaveMode.eNone;
        mSavedCurve = null;
      }
      return Res;
    }
    /// <summary>
    /// Shows the Save As dialog with a filter chosen by mode and a suggested name without
    /// extension. The file is written inside the dialog's FileOk handler, which is why mSavedCurve
    /// and mSaveMode are set before ShowDialog and cleared only after it returns.
    /// </summary>
    private int SaveAsCurve(Curve curve, FileOperations.eSaveMode mode)
    {
      int Res = 0;
      mSavedCurve = curve;
      mSaveMode = mode;

      // Drops the extension from the current path and falls back to the curve name when the path
      // is empty or cannot be split; for example a FilePath of C:\curves\a.csv becomes
      // C:\curves\a, and the dialog is offered the name "a".
      string FileName_withoutExtension = curve.FilePath;
      try
      {
        FileName_withoutExtension = 
          Path.Combine(Path.GetDirectoryName(FileName_withoutExtension), 
                       Path.GetFileNameWithoutExtension(FileName_withoutExtension));
      }
      catch (Exception)
      {
        FileName_withoutExtension = String.Empty;
      }

      if (String.IsNullOrEmpty(FileName_withoutExtension))
      {
        FileName_withoutExtension = curve.Name;      
      }

      switch (mode)
      {
				case FileOperations.eSaveMode.eAsUserCurve:
          saveCurveDialog1.Filter = sUserViewFiles_filter;
          break;
				case FileOperations.eSaveMode.eAsProductCurve:
          saveCurveDialog1.Filter = sProductViewFiles_filter;
          break;
        case FileOperations.eSaveMode.eAsDccFile:
          saveCurveDialog1.Filter = sDccFiles_filter;
          break;
      }

      saveCurveDialog1.AddExtension = true;
      saveCurveDialog1.FileName = Path.GetFileName(FileName_withoutExtension);

      // OK maps to 0, Cancel to 1 and any other dialog result to -1; the actual write and its
      // failure handling already happened in the FileOk handler.
      switch (saveCurveDialog1.ShowDialog())
      {
        case DialogResult.OK:
          Res = 0;
          break;

        case DialogResult.Cancel:
          Res = 1;
          break;

        default:
          Res = -1;
          break;
      }

      mSaveMode = FileOperations.eSaveMode.eNone;
      mSavedCurve = null;
      
      // After a successful user-view Save As the document is notified, so the list row picks up
      // the new file name.
      if (Res == 0)
      {
				if (FileOperations.eSaveMode.eAsUserCurve == mode)
        {
          Document.ModifiedCurve(curve);         
        }
      }
      return Res;
    }

		/// <summary>
		/// Picks the writer for mSavedCurve from its file extension and the save mode, then writes
		/// the file and returns Save's result, or -1 when there is no curve or the combination is
		/// refused. The extension test is case-sensitive, and any other extension leaves the
		/// curve's existing SaveStrategy in place.
		/// </summary>
		private int SetSaveStrategyAndCallSave()
		{
      if (mSavedCurve == null) return -1;

      string FileExt = Path.GetExtension(mSavedCurve.FileName);

      // A ".crv" name always gets the product CRV writer, whatever the mode.
      if (FileExt.Equals(".crv"))
			{
        mSavedCurve.SaveStrategy = new SaveProductCRV_Strategy();
      }
      else if (FileExt.Equals(".dcc"))
      {
        // A ".dcc" name is accepted only in DCC or user mode; a product save to ".dcc" returns -1
        // without writing.
        if (mSaveMode == FileOperations.eSaveMode.eAsDccFile
          || mSaveMode == FileOperations.eSaveMode.eAsUserCurve)
        {
          mSavedCurve.SaveStrategy = new SaveDccFile_Strategy();
        }
        else
        {
          return -1;
        }
      }

			else if (FileExt.Equals(".csv"))
			{
				// A ".csv" name is written as a product table in product mode and as a user table
				// in every other mode.
				switch (mSaveMode)
				{
					case FileOperations.eSaveMode.eAsUserCurve:
						mSavedCurve.SaveStrategy = new SaveUserCSV_Strategy();
						break;
					case FileOperations.eSaveMode.eAsProductCurve:
						mSavedCurve.SaveStrategy = new SaveProductCSV_Strategy();
						break;
					default:
            mSavedCurve.SaveStrategy = new SaveUserCSV_Strategy();
						break;
				}
			}

			// For a hand-made user curve with a template, the user may choose not to save the
			// template; in that case the template is removed only for the duration of Save and
			// restored afterwards, so the curve in memory keeps it.
			Template t = mSavedCurve.Template;
			
			if(mSavedCurve.IsUserCurve && t!=null && mSavedCurve.CreationMethod == Curve.CurveCreationMethod.ByHand
				&& MessageBox.Show(LanguageResources.GetString("SavingTemplateWillPreventEditing"),
				LanguageResources.GetString("SaveTemplate"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
      {				
        mSavedCurve.Template=null;
      }

			int returnValue= mSavedCurve.Save();
			mSavedCurve.Template = t;
			return returnValue;
		}

    /// <summary>
    /// Runs each time the Save or Save As submenu opens: the input table entries need a selected
    /// curve, and the product view entries also need that curve's shadow curve to be interpolated.
    /// </summary>
    private void SaveMenuItem_DropDownOpening(object sender, EventArgs e)
    {
      if (Curve == null)
      {
        menuItem_File_Save_InputTableView.Enabled = false;
        menuItem_File_SaveAs_InputTableView.Enabled = false;
      }
      else
      {
        menuItem_File_Save_InputTableView.Enabled = true;
        menuItem_File_SaveAs_InputTableView.Enabled = true;
      }
      if (Curve != null && Curve.ShadowCurve != null && Curve.ShadowCurve.IsInterpolated)
      {
        menuItem_File_Save_ProductView.Enabled = true;
        menuItem_File_SaveAs_ProductView.Enabled = true;
      }
      else
      {
        menuItem_File_Save_ProductView.Enabled = false;
        menuItem_File_SaveAs_ProductView.Enabled = false;
      }
    }
    /// <summary>
    /// Closes the selected curve unless the save prompt returned Cancel (a value above zero); the
    /// curve's lock is released before it is removed from the document, and removal updates the
    /// list through the eRemove notification.
    /// </summary>
    private void CloseMenuItem_Click(object sender, EventArgs e)
    {
      if (SaveCurveIfRequired(Curve) > 0) return;
      if (Curve != null)
      {
        Curve.LockRelease();
      }
      CloseCurve();
    }

    private void ExitMenuItem_Click(object sender, EventArgs e)
    {
      Form MainForm = GetMainForm();
      if (MainForm != null)
      {
        MainForm.Close();
      }
    }
    /// <summary>
    /// Returns the first open form that is a MainForm, or null when none is open.
    /// </summary>
    private Form GetMainForm()
    {
      FormCollection fc = Application.OpenForms;
      foreach (Form frm in fc)
      {
        if (frm is MainForm)
        {
          return frm;
        }
      }
      return null;
    }
    private void CloseCurve()
    {
      mDocument.RemoveCurve(Curve);
    }
    
    private void pageSetupToolStripMenuItem_Click(object sender, EventArgs e)
    {
      this.zg1.DoPageSetup();
    }

    private void printPreviewToolStripMenuItem_Click(object sender, EventArgs e)
    {
      this.zg1.DoPrintPreview();      
    }

    private void printToolStripMenuItem_Click(object sender, EventArgs e)
    {
      this.zg1.DoPrint();
    }
    
		/// <summary>
		/// Any exception while showing the details form is reported with its stack trace instead of
		/// being passed on.
		/// </summary>
		private void ShowCurveDetailsButton_Click(object sender, EventArgs e)
		{
			try
			{
				CurveInfoForm_Show();
			}
			catch (Exception exc)
			{
				MessageBox.Show(exc.StackTrace);
			}
		}

    /// <summary>
    /// Opens the formula editor with ParentOpensFile false; the File &gt; Open &gt; Formula path
    /// passes true instead.
    /// </summary>
    private void FormulaEditorButton_Click(object sender, EventArgs e)
    {
      bool ParentOpensFormula = false;
      startCurveFormulaForm(ParentOpensFormula);
    }

    private void SetXLinearButton_Click(object sender, EventArgs e)
    {
      SetXLin();
    }

    private void SetXLogarithmicButton_Click(object sender, EventArgs e)
    {
      SetXLog();
    }

    private void SetYLinearButton_Click(object sender, EventArgs e)
    {
      SetYLin();
    }

    private void SetYLogarithmicButton_Click(object sender, EventArgs e)
    {
      SetYLog();
    }

    /// <summary>
    /// Toggles major grid lines on both axes, reading the current state from the X axis only; the
    /// menu item shows a flag image while the grids are on.
    /// </summary>
    private void DrawMajorGridLinesButton_Click(object sender, EventArgs e)
    {
      if (this.zg1.GraphPane.XAxis.MajorGrid.IsVisible)
      {
        this.zg1.GraphPane.XAxis.MajorGrid.IsVisible = false;
        this.zg1.GraphPane.YAxis.MajorGrid.IsVisible = false;
        menuItem_GraphOptions_DrawGridLines_MajorGridLines.Image = null;
      }
      else
      {
        this.zg1.GraphPane.XAxis.MajorGrid.IsVisible = true;
        this.zg1.GraphPane.XAxis.MajorGrid.Color = Color.Gray;
        this.zg1.GraphPane.YAxis.MajorGrid.IsVisible = true;
        this.zg1.GraphPane.YAxis.MajorGrid.Color = Color.Gray;
        menuItem_GraphOptions_DrawGridLines_MajorGridLines.Image = Resources.Flag_greenHS;
      }
      zg1.Invalidate();
    }

    /// <summary>
    /// Toggles minor grid lines on both axes in the same way, again taking the state from the X
    /// axis.
    /// </summary>
    private void DrawMinorGridLinesButton_Click(object sender, EventArgs e)
    {
      if (this.zg1.GraphPane.XAxis.MinorGrid.IsVisible)
      {
        this.zg1.GraphPane.XAxis.MinorGrid.IsVisible = false;
        this.zg1.GraphPane.YAxis.MinorGrid.IsVisible = false;
        menuItem_GraphOptions_DrawGridLines_MinorGridLines.Image = null;
      }
      else
      {
        this.zg1.GraphPane.XAxis.MinorGrid.IsVisible = true;
        this.zg1.GraphPane.YAxis.MinorGrid.IsVisible = true;
        menuItem_GraphOptions_DrawGridLines_MinorGridLines.Image = Resources.Flag_greenHS;
      }
      zg1.Invalidate();
    }

    /// <summary>
    /// Each scale setter moves the arrow image to the chosen menu entry, switches the axis type,
    /// then zooms out fully and restores the automatic scale so the ranges are recomputed for the
    /// new type before redrawing.
    /// </summary>
    private void SetXLin()
    {
      menuItem_GraphOptions_XAxisScale_Linear.Image = Resources.RightArrowHS;
      menuItem_GraphOptions_XAxisScale_Logarithmic.Image = null;
      this.zg1.GraphPane.XAxis.Type = AxisType.Linear;
      this.zg1.ZoomOutAll(this.zg1.GraphPane);
      this.zg1.RestoreScale(this.zg1.GraphPane);
      zg1.Invalidate();
    }
    private void SetXLog()
    {
      menuItem_GraphOptions_XAxisScale_Logarithmic.Image = Resources.RightArrowHS;
      menuItem_GraphOptions_XAxisScale_Linear.Image = null;
      this.zg1.GraphPane.XAxis.Type = AxisType.Log;
      this.zg1.ZoomOutAll(this.zg1.GraphPane);
      this.zg1.RestoreScale(this.zg1.GraphPane);
      zg1.Invalidate();
    }
    private void SetYLin()
    {
      menuItem_GraphOptions_YAxisScale_Linear.Image = Resources.RightArrowHS;
      menuItem_GraphOptions_YAxisScale_Logarithmic.Image = null;
      this.zg1.GraphPane.YAxis.Type = AxisType.Linear;
      this.zg1.ZoomOutAll(this.zg1.GraphPane);
      this.zg1.RestoreScale(this.zg1.GraphPane);
      zg1.Invalidate();
    }
    private void SetYLog()
    {
      menuItem_GraphOptions_YAxisScale_Logarithmic.Image = Resources.RightArrowHS;
      menuItem_GraphOptions_YAxisScale_Linear.Image = null;
      this.zg1.GraphPane.YAxis.Type = AxisType.Log;
      this.zg1.ZoomOutAll(this.zg1.GraphPane);
      this.zg1.RestoreScale(this.zg1.GraphPane);
      zg1.Invalidate();
    }
    /// <summary>
    /// Edits the preferred connection settings; when none are available an internal error is shown.
    /// On OK the parameters for the selected connection type are filled from the dialog and stored.
    /// The dialog is owned by the first open form of the application.
    /// </summary>
    private void configurationToolStripMenuItem_Click(object sender, EventArgs e)
    {
      Studio.Tools.CCT.Communication.ConnectionParametersAsSettings comSet = CCTCommunicationsLib.ConnectionManager.GetPreferedConnectionParams();
      if (comSet == null)
      {
        MessageBox.Show(this, LanguageResources.GetString("InternalError"),
          LanguageResources.GetString("InternalError"), MessageBoxButtons.OK, MessageBoxIcon.Error);

        return;
      }
      using (DialogConnections dialog = new DialogConnections(comSet, 0, false))
      {

        DialogResult res = dialog.ShowDialog(Application.OpenForms[0]);


        if (DialogResult.OK == res)
        {
          var conParam = CCTCommunicationsLib.ConnectionManager.GetConnectionParameters(dialog.ConnectionType);
          dialog.GetConnectionFromMembers(conParam);
          CCTCommunicationsLib.ConnectionManager.StoreConnection(conParam);
        }
      }
    }
    private void SendCurveToolStripMenuItem_Click(object sender, EventArgs e)
    {
      OpenSendCurveForm();      
    }

    /// <summary>
    /// Turns the clicked Extract Curve entry into a subdomain number from its position in its menu:
    /// Curve 1 gives 0 and Curve 4 gives 3.
    /// </summary>
    private void UploadCurveToolStripMenuItem_Click(object sender, EventArgs e)
    {
      ToolStripMenuItem ExtractCurveMenuItem = sender as ToolStripMenuItem;
      if (ExtractCurveMenuItem == null)
      {
        return;
      }
      ToolStrip ExtractCurveMenuStrip = ExtractCurveMenuItem.Owner;
      if (ExtractCurveMenuStrip == null)
      {
        return;
      }

      for (int i = 0; i < ExtractCurveMenuStrip.Items.Count; i++)
      {
        if (ExtractCurveMenuStrip.Items[i] == ExtractCurveMenuItem)
        {
          UploadCurveForSubdomain(i);
          return;
        }
      }
    }
    /// <summary>
    /// Switches the language to the code kept in the clicked item's Tag, stores it as the preferred
    /// language setting, moves the check mark, and runs the "ChangeLanguage" command so every
    /// registered handler relabels itself. Exceptions are swallowed.
    /// </summary>
    private void changeLanguageItemClick(object sender, EventArgs e)
    {
      if (!(sender is ToolStripMenuItem))  return;
      try
      {
        LanguageResources.Language = (sender as ToolStripMenuItem).Tag.ToString();
        Properties.Settings.Default.AppLanguagePrefered = LanguageResources.Language;
        
        foreach (ToolStripMenuItem item in menuItem_Language.DropDownItems)
        {
          item.Checked = LanguageResources.Language.Equals(item.Tag.ToString());  
        }

        CommandManager.Commands["ChangeLanguage"].Execute();
      }
      catch (Exception) { }
    }

    private void HelpContentMenuItem_Click(object sender, EventArgs e)
    {
      string HelpFilePath = GetHelpFilePath();
      try
      {
        System.Diagnostics.Process.Start(HelpFilePath);
      }
      catch (Exception)
      {
        MessageBox.Show(LanguageResources.GetString("HelpFilesAreNotAccessible"), 
          LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
      }
    }

    /// <summary>
    /// Builds the help path from the executable's folder as Help\&lt;language&gt;\HelpIndex.html,
    /// falling back to Help\HelpIndex.html when the language file is missing and to a relative
    /// Help\HelpIndex.html when building the path throws.
    /// </summary>
    private string GetHelpFilePath()
    {
      string HelpPath = string.Empty;
      try
      {
        string ToolDir = Path.GetDirectoryName(Application.ExecutablePath);
        HelpPath = Path.Combine(ToolDir, "Help");
        HelpPath = Path.Combine(HelpPath, LanguageResources.Language);
        HelpPath = Path.Combine(HelpPath, "HelpIndex.html");
        if (!File.Exists(HelpPath))
        {
          HelpPath = Path.Combine(ToolDir, "Help\\HelpIndex.html");
        }
      }
      catch (Exception)
      {
        HelpPath = "Help\\HelpIndex.html";
      }
      
      return HelpPath;
    }

    /// <summary>
    /// The About dialog is disposed explicitly after its modal use.
    /// </summary>
    private void AboutMenuItem_Click(object sender, EventArgs e)
    {
      AboutDialog ad = new AboutDialog();
      ad.ShowDialog();
      ad.Dispose();
    }

    /// <summary>
    /// Forwards to the Close Curve handler; that handler ignores its sender.
    /// </summary>
    private void ContextMenuClose_Click(object sender, EventArgs e)
    {
      CloseMenuItem_Click(this.menuItem_Device_SendCurve, e);
    }
    /// <summary>
    /// Creates an empty hand-made curve, adds it to the document and asks the details form to
    /// refresh its header for it.
    /// </summary>
    private void ContextMenu_NewCurve_Click(object sender, EventArgs e)
    {
      Curve NewCurve = this.mDocument.NewCurve();
      NewCurve.CreationMethod = Curve.CurveCreationMethod.ByHand;
      this.mDocument.AddCurve(NewCurve);
      CurveInfoForm.RaiseDataChanged(NewCurve,eDataModificationMode.eUpdateHeader);
    }

    /// <summary>
    /// Places the graph with a 10 pixel margin on every side of the client area; OnResize calls
    /// this again on every resize.
    /// </summary>
    private void GraphSetSize()
    {
      zg1.Location = new System.Drawing.Point(10, 10);
      zg1.Size = new System.Drawing.Size(this.ClientRectangle.Width - 20,
                                                    this.ClientRectangle.Height - 20);
    }
    /// <summary>
    /// Replaces the pane with a new one whose Y axis crosses at 0, sets localized titles and dash
    /// styles, and sets both axes to logarithmic. Each grid handler is called once, so both grid
    /// kinds end up in the opposite of the new pane's starting state.
    /// </summary>
    private void GraphCreate()
    {
      zg1.GraphPane = new GraphPane();
      GraphPane gp = zg1.GraphPane;
      gp.YAxis.Cross = 0.0;
      gp.YAxis.Title.IsTitleAtCross = false;
      gp.Title.Text = LanguageResources.GetString("CurvePlot");
      gp.XAxis.Title.Text = LanguageResources.GetString("GridViewPointsQColumn");
      gp.YAxis.Title.Text = LanguageResources.GetString("GridViewPointsTColumn"); ;

      zg1.GraphPane.XAxis.MajorGrid.DashOn = 10;
      zg1.GraphPane.YAxis.MajorGrid.DashOn = 10;
      zg1.GraphPane.XAxis.MinorGrid.DashOff = 5;
      zg1.GraphPane.YAxis.MinorGrid.DashOff = 5;

      SetXLogarithmicButton_Click(this, null);
      SetYLogarithmicButton_Click(this, null);
      DrawMajorGridLinesButton_Click(this, null);
      DrawMinorGridLinesButton_Click(this, null);
      zg1.AxisChange();
      GraphSetSize();      
    }

    /// <summary>
    /// Adds a graph line for a curve unless a line tagged with that curve already exists, so
    /// repeated draws cannot duplicate it. Each point keeps its Tag, which zg1_PointValueEvent
    /// shows as the index; symbols appear only when the curve's ShowPoints is set.
    /// </summary>
    private void AddCurveToZgGraphPanel(Curve Cv)
    {
      if (Cv == null)
      {
        return;
      }
      foreach (LineItem line in zg1.GraphPane.CurveList)
      {
        if (line.Tag == Cv)
        {
          return;
        }
      }

      PointPairList ppl = new PointPairList();

      foreach (CurvePoint point in Cv.Points)
      {
        ppl.Add(point.X, point.Y, point.Tag);
      }
      SymbolType st = SymbolType.Default;
      if (Cv.ShowPoints)
      {
        st = Cv.PointSymbol;
      }
      else
      {
        st = SymbolType.None;
      }
      LineItem LI = zg1.GraphPane.AddCurve(Cv.Name, ppl, Cv.Color, st);
      LI.Tag = Cv;
    }

    private void RemoveCurveFromZgGraphPanel(Curve Cv)
    {
      if (Cv == null)
      {
        return;
      }
      foreach (LineItem LI in zg1.GraphPane.CurveList)
      {
        if (LI.Tag == Cv)
        {
          zg1.GraphPane.CurveList.Remove(LI);
          return;
        }
      }
    }

    /// <summary>
    /// Walks the chain of a curve and its shadow curves, adding each one that has ShowView set; a
    /// curve without ShowView is skipped but its shadow is still drawn.
    /// </summary>
    private void DrawCurve(Curve Cv)
    {
      if (Cv == null)
      {
        return;
      }
      if (Cv.ShowView)
      {
        AddCurveToZgGraphPanel(Cv);
      }
      DrawCurve(Cv.ShadowCurve);
    }

    /// <summary>
    /// Removes the lines of a curve and of every curve down its shadow chain, whatever their
    /// ShowView state.
    /// </summary>
    private void EraseCurve(Curve Cv)
    {
      if (Cv == null)
      {
        return;
      }
      RemoveCurveFromZgGraphPanel(Cv);
      EraseCurve(Cv.ShadowCurve);
    }
    private void SetButtons(bool b)
    {
      menuItem_File_Save.Enabled = b;
      menuItem_File_SaveAs.Enabled = b;
      menuItem_File_CloseCurve.Enabled = b;
    }
    /// <summary>
    /// Returns the name for the list, with "*" appended when the curve is modified; for example
    /// "Curve A" with changes becomes "Curve A*". A null curve gives an empty string.
    /// </summary>
    private string GetCurveNameTextByModify(Curve Cv)
    {
      if (Cv == null)
      {
        return string.Empty;
      }
      string curveName = Cv.Name;
      if (Cv.Modified)
      {
        curveName = curveName + "*";
      }
      return curveName;
    }
    /// <summary>
    /// Applies one document change to the list or the graph, inside BeginUpdate and EndUpdate so
    /// the list repaints once.
    /// </summary>
    private void mDocument_CurveListChange(object sender, CurvesListChangedEventArgs e)
    {
      Curveslist.BeginUpdate();
      Curve Cv = e.ChangedCurve;

      switch (e.ChangedMode)
      {
        // A new curve gets a row (name, file name, description), becomes the only selected row,
        // and is checked, which fires ItemChecked and draws it.
        case eChangeMode.eAdd:
          {
            ListViewItem item = new ListViewItem(new string[] { GetCurveNameTextByModify(Cv), Cv.FileName, RemoveNewLineChars(Cv.Description) });
            item.Tag = Cv;
            this.Curveslist.Items.Add(item);
            this.Curveslist.SelectedIndices.Clear();
            this.Curveslist.SelectedIndices.Add(item.Index);
            item.Checked = true;
            break;
          }
        // The selected index is remembered before removal; the row is unchecked first so
        // ItemChecked erases its lines, then removed. Selection moves to the same index, clamped
        // to the last row: with three rows and index 2 removed, index 1 is selected; with no rows
        // left nothing is selected.
        case eChangeMode.eRemove:
          {
            int LastSelectedItemIndex = Curveslist.SelectedIndices[0];

            foreach (ListViewItem item in this.Curveslist.Items)
            {
              if (item.Tag as Curve == Cv)
              {
                if (item.Checked)
                {
                  item.Checked = false;
                }
                item.Remove();
              }
            }
            int itemCount = Curveslist.Items.Count;
            if (LastSelectedItemIndex >= itemCount)
            {
              LastSelectedItemIndex = itemCount - 1;
            }
            if (LastSelectedItemIndex >= 0)
            {
              Curveslist.SelectedIndices.Add(LastSelectedItemIndex);
            }
            break;
          }
        // Refreshes all three columns and, for a checked row, unchecks and rechecks it so the
        // graph line is erased and drawn again with the new data.
        case eChangeMode.eModify:
          {
            foreach (ListViewItem item in this.Curveslist.Items)
            {
              if (item.Tag as Curve == Cv)
              {
                item.SubItems[0].Text = GetCurveNameTextByModify(Cv);
                item.SubItems[1].Text = Cv.FileName;
                item.SubItems[2].Text = RemoveNewLineChars(Cv.Description);
                if (item.Checked)
                {
                  item.Checked = false;
                  item.Checked = true;
                }
              }
            }
            break;
          }
        // Only the symbol of the curve's own line changes; the loop stops at the first line tagged
        // with it.
        case eChangeMode.eShowPoints:
          {
            foreach (LineItem LI in zg1.GraphPane.CurveList)
            {
              if (LI.Tag as Curve == Cv)
              {
                if (Cv.ShowPoints)
                {
                  LI.Symbol.Type = Cv.PointSymbol;

                }
                else
                {
                  LI.Symbol.Type = SymbolType.None;
                }
                break;
              }
            }
            zg1.Invalidate();
            break;
          }
        // The matching row is the one whose curve is the changed curve or whose shadow curve is;
        // its lines are erased and redrawn only when the row is checked, so unchecked rows stay
        // off the graph.
        case eChangeMode.eShowView:
          {
            foreach (ListViewItem item in this.Curveslist.Items)
            {
              if ((item.Tag as Curve) == Cv ||
                  (item.Tag as Curve).ShadowCurve == Cv)
              {
                EraseCurve(Cv);
                if (item.Checked)
                {
                  DrawCurve(Cv);
                }
                zg1.Invalidate();
                break;
              }
            }
            break;
          }
        case eChangeMode.eCurveColorChanged:
          {
            foreach (LineItem LI in zg1.GraphPane.CurveList)
            {
              if (LI.Tag as Curve == Cv)
              {
                LI.Color = Cv.Color;
                break;
              }
            }
            zg1.Invalidate();
            break;
          }
      }
      // Columns are sized to their headers only while the list has rows.
      if (Curveslist.Items.Count > 0)
      {
        Curveslist.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
      }

      Curveslist.EndUpdate();
    }

    /// <summary>
    /// Replaces each CR LF pair with one space so a description fits on one list row; for example
    /// "a\r\nb" becomes "a b". A lone LF or CR is left as it is.
    /// </summary>
    private static String RemoveNewLineChars(String text)
		{
			char CR = Convert.ToChar(13);
			char LF = Convert.ToChar(10);
			String crlf = CR.ToString() + LF.ToString();
			char Blank = ' ';
			return text.Replace(crlf, Blank.ToString());
		}

    /// <summary>
    /// Copies the selected row's curve into the document and the form and shows the context items
    /// that need a curve; ItemChecked is then run for that row so the graph and the details form's
    /// view buttons match its check state. With no selection, both are set to null and only New
    /// Curve is offered.
    /// </summary>
    private void Curveslist_SelectedIndexChanged(object sender, EventArgs e)
    {
      if (Curveslist.SelectedItems.Count > 0)
      {
        mDocument.CurrentSelection = Curveslist.SelectedItems[0].Tag as Curve;
        Curve = mDocument.CurrentSelection;
        mContextMenu_ShowDetails.Visible = true;
        mContextMenu_Close.Visible = true;
        mContextMenu_NewCurve.Visible = false;
        toolStripSeparator2.Visible = true;
        Curveslist_ItemChecked(sender, new ItemCheckedEventArgs(Curveslist.SelectedItems[0]));        
      }
      else
      {
        mDocument.CurrentSelection = null;
        Curve = null;

        mContextMenu_Close.Visible = false;
        mContextMenu_ShowDetails.Visible = false;
        mContextMenu_NewCurve.Visible = true;
        toolStripSeparator2.Visible = false;
      }
    }

    /// <summary>
    /// Checking a row draws its curve chain and enables the details form's view buttons; unchecking
    /// erases the chain and disables them. The axes are then recalculated and fully zoomed out so
    /// the scale fits the visible lines.
    /// </summary>
    private void Curveslist_ItemChecked(object sender, ItemCheckedEventArgs e)
    {

      ListViewItem changedItem = e.Item;
      Curve cv = changedItem.Tag as Curve;
      if (changedItem.Checked)
      {
        DrawCurve(cv);
        CurveInfoForm.EnableShowViewButtons();
      }
      else
      {
        EraseCurve(cv);
        if (cv.ShadowCurve != null)
        {
          EraseCurve(cv.ShadowCurve);
        }
        CurveInfoForm.DisableShowViewButtons();
      }
      this.zg1.AxisChange();
      this.zg1.ZoomOutAll(this.zg1.GraphPane);
      zg1.Invalidate();
    }

    /// <summary>
    /// A click inside the selected row to the right of x = 18 in list coordinates cancels the check
    /// change and refreshes the details form instead. This handler is detached while the header
    /// update is raised, so a check change caused by that update is not handled here again.
    /// </summary>
    private void Curveslist_ItemCheck(object sender, ItemCheckEventArgs e)
    {
      Point p = Curveslist.PointToClient(Control.MousePosition);
      if (Curveslist.SelectedItems.Count > 0)
      {
        if (Curveslist.SelectedItems[0].GetBounds(ItemBoundsPortion.Entire).Contains(p))
        {
          if (p.X > 18)
          {
            e.NewValue = e.CurrentValue;
            CurveInfoForm.updateVisibilityAndStateViewCheckboxes();            
            Curveslist.ItemCheck -= new ItemCheckEventHandler(this.Curveslist_ItemCheck);
            CurveInfoForm.RaiseDataChanged(Curve, eDataModificationMode.eUpdateHeader);
            Curveslist.ItemCheck += new ItemCheckEventHandler(this.Curveslist_ItemCheck);
          }  
        }
      }
    }

		/// <summary>
		/// Shows the details form in this form's dock panel, enables scrolling of its pane and
		/// brings it to the front.
		/// </summary>
		private void CurveInfoForm_Show()
    {
      CurveInfoForm.Show(this.DockPanel);
			CurveInfoForm.Pane.AutoScroll = true;
			CurveInfoForm.Activate();
		}

    /// <summary>
    /// On a double-click near a plotted point, the list row of that curve, or of the curve whose
    /// shadow it is, is selected, and CurvePointDoubleClicked is raised with the point's index in
    /// the line.
    /// </summary>
    private void zg1_MouseDoubleClick(object sender, MouseEventArgs e)
    {
      CurveItem curve;
      int cPtIdx;
      PointF mouseDownPoint = new PointF(e.X, e.Y);
      if (zg1.GraphPane.FindNearestPoint(mouseDownPoint, zg1.GraphPane.CurveList, out curve, out cPtIdx))
      {
        Curve cv = curve.Tag as Curve;
        foreach (ListViewItem item in this.Curveslist.Items)
        {
          Curve cvChecked = item.Tag as Curve;
          if (cv != null)
          {
            if (cvChecked == cv || cvChecked == cv.ShadowParent)
            {
              if (!item.Selected)
              {
                item.Selected = true;
              }
            }
          }
        }
        RaiseCurvePointDoubleClicked(cv, cPtIdx);
      }
    }

    public int PointsToolTipPrecision
    {
      get { return mPointsToolTipPrecision; }
    }

    /// <summary>
    /// Number of decimal places used for point coordinates in graph tooltips.
    /// </summary>
    private int mPointsToolTipPrecision = 6;

    /// <summary>
    /// Builds the tooltip for a point: an index prefix when the point carries a Tag, then Q and T
    /// rounded to PointsToolTipPrecision places; for example X = 1.23456789 is shown as 1.234568.
    /// </summary>
    private string zg1_PointValueEvent(ZedGraphControl sender, GraphPane pane, CurveItem curve, int iPt)
    {
      PointPair currentPoint = curve[iPt];
      string toolTip = string.Empty;
      if (currentPoint.Tag != null)
      {
        toolTip = string.Format("{0} [{1}]: ", LanguageResources.GetString("Index"), currentPoint.Tag);
      }
      toolTip += string.Format("(Q; T) = ({0}; {1})", 
            Math.Round(currentPoint.X, PointsToolTipPrecision).ToString(),
            Math.Round(currentPoint.Y, PointsToolTipPrecision).ToString());
      return toolTip;
    }

    /// <summary>
    /// The graph pane is built here rather than in the constructor, so it is in place before the
    /// base load runs.
    /// </summary>
    protected override void OnLoad(EventArgs e)
    {
      GraphCreate();      
      base.OnLoad(e);
    }
    protected override void OnResize(EventArgs e)
    {
      GraphSetSize();      
      base.OnResize(e);
    }
    /// <summary>
    /// Cancels closing when a save prompt returned Cancel; otherwise the details form is hidden,
    /// but only if it was ever created, which is why the field is tested instead of the property.
    /// </summary>
    protected override void OnClosing(CancelEventArgs e)
    {
      if(SaveAllUserCurvesIfRequired() >0)
      {
        e.Cancel= true;
      }
      else if(pCurveInfoForm != null)
      {
        CurveInfoForm.Hide();
      }
      base.OnClosing(e);
    }

    /// <summary>
    /// Offers to save every curve in the document in list order and stops at the first Cancel,
    /// returning a value above zero. Returns 0 when all prompts completed, and -1 when there is no
    /// document or curve list.
    /// </summary>
    private int SaveAllUserCurvesIfRequired()
    {
      int curveWasSavedFlag = -1;
      if (Document == null)
      {
        return curveWasSavedFlag;
      }
      List<Curve> allCurves = Document.CurvesList;
      if (allCurves == null)
      {
        return curveWasSavedFlag;
      }
      foreach (Curve cv in allCurves)
      {
        if (cv != null)
        {
          curveWasSavedFlag = SaveCurveIfRequired(cv);
          if (curveWasSavedFlag > 0)
          {
            return curveWasSavedFlag;
          }
        }
      }
      return 0;
    }

    /// <summary>
    /// Checks in order that a curve is selected, has no NaN values, has points that are not all
    /// zero and has a template; the first failing check shows a message and stops. Otherwise the
    /// send dialog runs modally and is disposed.
    /// </summary>
    private void OpenSendCurveForm()
    {
      if (Curve == null)
      {
        ShowMessageBoxAsInfo(this, LanguageResources.GetString("SelectCurveFirst"));
        return;
      }
      if (Curve.ContainsNaNValue)
      {
        ShowMessageBoxAsWarning(this, LanguageResources.GetString("CurveContainsNaNValueCannotBeSend"));
        return;
      }
      if (Curve.ContainsAllZeroValues)
      {
        ShowMessageBoxAsWarning(this, LanguageResources.GetString("AllOfTheCurvePointsEqualsToZero"));
        return;
      }
      if (Curve.Template == null)
      {
        ShowMessageBoxAsInfo(this, LanguageResources.GetString("TemplateIsNotSelected"));
        return;
      }
      SendCurveForm sendCurveForm = new SendCurveForm(this, Curve);
      sendCurveForm.ShowDialog();
      sendCurveForm.Dispose();
    }

    /// <summary>
    /// Extracts the curve for the given subdomain and reports the outcome with a single message.
    /// </summary>
    private void UploadCurveForSubdomain(int subdomain)
    {
      eCommunicationResults result = eCommunicationResults.Ok;
      result = UploadCurveFromRelayByPresenter(subdomain);      
      ShowEndMessage(result);
    }
    /// <summary>
    /// Extracts a curve from the device. A temporary curve carries the subdomain and the file path
    /// the user chooses; the presenter opens the connection, receives the block and reads cell 24,
    /// and the connection is closed even after a failed receive. The file at that path is then
    /// loaded as a new curve, which is renamed, described as extracted and saved as a product file.
    /// </summary>
    private eCommunicationResults UploadCurveFromRelayByPresenter(int subdomain)
    {
      eCommunicationResults result = eCommunicationResults.Ok;
      int operationResult = 0;

      Curve cv = mDocument.NewCurve();
      cv.NameLow = LanguageResources.GetString("NewCurve");
      cv.SubDomain = subdomain;

      cv.CreationMethod = Curve.CurveCreationMethod.ByExtraction;

      operationResult = SetCurveFileNameAndDirToSave(cv);

      // A cancelled file dialog (positive result) returns Canceled; a failed one (negative result)
      // returns Errors, before any connection is opened.
      if (operationResult != 0)
      {
        if (operationResult > 0)
        {
          return eCommunicationResults.Canceled;
        }
        else
        {
          return eCommunicationResults.Errors;
        }
      }      

      CommunicationPresenter comPresenter = CommunicationPresenter.Instance(this);
      comPresenter.Curve = cv;
      comPresenter.CommSettings = CCTCommunicationsLib.ConnectionManager.GetPreferedConnectionParams();

      // Each open-connection outcome maps to its own result; only Ok continues to the transfer.
      comPresenter.Execute(ExecuteCommandTag.OpenConnection);      
      switch (comPresenter.TransferResult)
      {
        case OperationResultTag.OperationCanceled:
          return eCommunicationResults.Canceled;
        case OperationResultTag.NoDeviceConnection:
          return eCommunicationResults.NoDeviceConnection;
        case OperationResultTag.RelayBlocked:
          return eCommunicationResults.RelayBlocked;
        case OperationResultTag.Ok:
          operationResult = 0;  //success
          break;
        default:
          return eCommunicationResults.OpenConnection;
      }

      // A failed or cancelled receive is only recorded here, so the name cell is still read and
      // the connection is still closed before the method returns.
      comPresenter.Execute(ExecuteCommandTag.ReceiveBlockFrom);
      if(comPresenter.TransferResult== OperationResultTag.OperationCanceled)
      {
        result = eCommunicationResults.Canceled;
        operationResult = -1;
      }
      else if (comPresenter.TransferResult != OperationResultTag.Ok)
      {
        result = eCommunicationResults.ReceiveBlockFrom;
        operationResult = -1;
      }

      comPresenter.CellAddress = 24;
      comPresenter.Execute(ExecuteCommandTag.ReceiveCellFrom);
      string recieved_name = comPresenter.ReceivedCellValue;

      comPresenter.Execute(ExecuteCommandTag.CloseConnection);

      if (comPresenter.TransferResult != OperationResultTag.Ok)
      {
        ShowMessageBoxAsError(this, LanguageResources.GetString("ErrorDuringConnectionClosing"));
      }
      comPresenter.Dispose();
      comPresenter = null;

      if (operationResult != 0)
      {
        if (result == eCommunicationResults.Canceled)
        {
          return eCommunicationResults.Canceled;
        }
        else
        {
          return eCommunicationResults.Errors;
        }
      }

      // The temporary curve is never added to the document; only its path is used to load the
      // received file as a new curve.
      Curve cvNew = AddNewCurveFromFileToDocument(cv.FilePath);
      if (cvNew == null)
      {
        return eCommunicationResults.AddingCurve;
      }

      // Curve is the current selection; the eAdd branch of mDocument_CurveListChange selects the
      // row it adds, so this refers to the curve just loaded when that notification ran.
      Curve.NameLow = recieved_name;
      Curve.Description = LanguageResources.GetString("ExtractedFromRelay");
      Curve.CreationMethod = Curve.CurveCreationMethod.ByExtraction;
      mDocument.ModifiedCurve(Curve);
      // The shadow curve is pointed at the file chosen in the dialog only while the product view
      // is saved, then pointed back at the user curve's own name and directory.
      Curve.ShadowCurve.FileDir = cv.FileDir;
      Curve.ShadowCurve.FileName = cv.FileName;

      operationResult = SaveCurve(SaveOperationEnum.ProductCurve_Save);
      if (operationResult != 0)
      {
        result = eCommunicationResults.SavingCurve;
      }          
      
      Curve.ShadowCurve.FileDir = Curve.FileDir;
      Curve.ShadowCurve.FileName = Curve.FileName;

      return result;
    }

   

    /// <summary>
    /// Asks for a file name and directory and stores them on the curve without writing anything,
    /// since this dialog has no FileOk handler. Returns 0 on OK, 1 on Cancel, -2 when the chosen
    /// path cannot be split and -1 for any other dialog result.
    /// </summary>
    private int SetCurveFileNameAndDirToSave(Curve curve)
    {
      int saveOperationResult = 0; /* success */ 
      // The mode is fixed to product here, so the dialog always uses the product filter.
      FileOperations.eSaveMode mode = FileOperations.eSaveMode.eAsProductCurve;

      string FileName_withoutExtension = curve.FilePath;      

      if (String.IsNullOrEmpty(FileName_withoutExtension))
      {
        FileName_withoutExtension = curve.Name;
      }

      if (FileOperations.eSaveMode.eAsUserCurve == mode)
      {
        saveCurveDialogOnlyFileName.Filter = sUserViewFiles_filter;
      }
      else
      {
        saveCurveDialogOnlyFileName.Filter = sProductViewFiles_filter;
      }

      saveCurveDialogOnlyFileName.AddExtension = true;
      saveCurveDialogOnlyFileName.FileName = Path.GetFileName(FileName_withoutExtension);

      switch (saveCurveDialogOnlyFileName.ShowDialog(this))
      {
        case DialogResult.OK:
          saveOperationResult = 0;
          try
          {
            curve.FileName = Path.GetFileName(saveCurveDialogOnlyFileName.FileName);
            curve.FileDir = Path.GetDirectoryName(saveCurveDialogOnlyFileName.FileName);            
          }
          catch (Exception)
          {
            saveOperationResult = -2;
          }
          break;

        case DialogResult.Cancel:
          saveOperationResult = 1;
          break;

        default:
          saveOperationResult = -1;
          break;
      }
      
      return saveOperationResult;
    }

    /// <summary>
    /// Picks a message for a transfer result and its severity from the enum range. Canceled and
    /// SavingCurve show nothing, the latter because SaveCurve already reports its own failures. For
    /// example RelayBlocked (1006) is shown as an error and Ok (1) as information.
    /// </summary>
    private void ShowEndMessage(eCommunicationResults result)
    {
      string messageKeyStr = string.Empty;
      switch (result)
      {
        case eCommunicationResults.Ok:
          messageKeyStr = "OperationSuccess";
          break;
        case eCommunicationResults.NoDeviceConnection:
          messageKeyStr = "ThereIsNoConnectionWithDevice";
          break;
        case eCommunicationResults.Canceled:
          messageKeyStr = string.Empty;
          break;
        case eCommunicationResults.SavingCurve:
          messageKeyStr = string.Empty;
          break;
        case eCommunicationResults.RelayBlocked:
          messageKeyStr = "EntryOfPasswordsIsBlocked";
          break;
        default:
          messageKeyStr = "OperationFailed";
          break;
      }

      if (string.IsNullOrEmpty(messageKeyStr)) return;

      if (IsError(result))
      {
        ShowMessageBoxAsError(this, LanguageResources.GetString(messageKeyStr));
      }
      else if (IsWarning(result))
      {
        ShowMessageBoxAsWarning(this, LanguageResources.GetString(messageKeyStr));
      }
      else
      {
        ShowMessageBoxAsInfo(this, LanguageResources.GetString(messageKeyStr));
      }
    }
    /// <summary>
    /// True only for values from Warnings (100) below Errors (1000).
    /// </summary>
    private bool IsWarning(eCommunicationResults result)
    {
      return IsError(result) ? false : result >= eCommunicationResults.Warnings;
    }
    /// <summary>
    /// True for every value from Errors (1000) upward.
    /// </summary>
    private bool IsError(eCommunicationResults result)
    {
      return result >= eCommunicationResults.Errors ? true : false;
    }

    public static DialogResult ShowMessageBoxAsError(IWin32Window owner, string p)
    {
      return MessageBox.Show(owner, p,
        LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
    }

    public static DialogResult ShowMessageBoxAsInfo(IWin32Window owner, string p)
    {
      return MessageBox.Show(owner, p,
        LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
    }

    public static DialogResult ShowMessageBoxAsWarning(IWin32Window owner, string p)
    {
      return MessageBox.Show(owner, p,
        LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
    }

		/// <summary>
		/// Relabels the columns, menus, dialogs, tab and graph titles from the given resource
		/// manager. Several keys contain "&amp;" as part of the key itself, and the Y axis scale
		/// items copy the X axis texts rather than reading their own keys.
		/// </summary>
		public void ChangeLanguage(System.Resources.ResourceManager rm)
		{
      columnName.Text = rm.GetString("CurveName");
      columnFileName.Text = rm.GetString("FileName");
      columnDescription.Text = rm.GetString("CurveDescription");

      mContextMenu_NewCurve.Text = rm.GetString("NewCurve");
      mContextMenu_ShowDetails.Text = rm.GetString("ShowCurveDetails");
      mContextMenu_Close.Text = rm.GetString("Close");
			mContextMenu_Formula.Text = rm.GetString("Formula");
			mContextMenu_Open.Text = rm.GetString("Open");
      mContextMenu_InputTable.Text = rm.GetString("&InputTable");

			menuItem_File.Text = rm.GetString("&File");
      menuItem_File_New.Text = rm.GetString("&New");
			menuItem_File_New_Formula.Text = rm.GetString("Formula");
			menuItem_File_New_InputTable.Text = rm.GetString("&InputTable");

      menuItem_File_CloseCurve.Text = rm.GetString("CloseCurve");
      menuItem_File_Save.Text = rm.GetString("Save");
      menuItem_File_Save_InputTableView.Text = rm.GetString("&InputTableView");
      menuItem_File_Save_ProductView.Text = rm.GetString("&ProductView");
      menuItem_File_SaveAs.Text = rm.GetString("&FormulaSaveAs");
      menuItem_File_SaveAs_InputTableView.Text = rm.GetString("&InputTableView");
      menuItem_File_SaveAs_ProductView.Text = rm.GetString("&ProductView");
      menuItem_File_SaveAs_DccFile.Text = rm.GetString("DccFile");

      menuItem_File_PageSetup.Text = rm.GetString("&PageSetup");
      menuItem_File_PrintPreview.Text = rm.GetString("&PrintPreview");
      menuItem_File_Print.Text = rm.GetString("&Print");
      
      menuItem_File_Exit.Text = rm.GetString("Exit");

      menuItem_View.Text = rm.GetString("&View");
      menuItem_View_ShowCurveDetails.Text = rm.GetString("&ShowCurveDetail");
      menuItem_View_ShowFormulaEditor.Text = rm.GetString("&ShowFormulaEditor");

      menuItem_GraphOptions.Text = rm.GetString("GenerateOptions");
      menuItem_GraphOptions_XAxisScale.Text = rm.GetString("XAxis");
      menuItem_GraphOptions_XAxisScale_Linear.Text = rm.GetString("&Linear");
      menuItem_GraphOptions_XAxisScale_Logarithmic.Text = rm.GetString("&Logarithmic");
      menuItem_GraphOptions_YAxisScale.Text = rm.GetString("YAxis");
      menuItem_GraphOptions_YAxisScale_Linear.Text = menuItem_GraphOptions_XAxisScale_Linear.Text;
      menuItem_GraphOptions_YAxisScale_Logarithmic.Text = menuItem_GraphOptions_XAxisScale_Logarithmic.Text;

      menuItem_GraphOptions_DrawGridLines.Text = rm.GetString("&GridLines");
      menuItem_GraphOptions_DrawGridLines_MinorGridLines.Text = rm.GetString("&MinorGridLines");
      menuItem_GraphOptions_DrawGridLines_MajorGridLines.Text = rm.GetString("&MajorGridLines");

      menuItem_Device.Text = rm.GetString("Device");
      menuItem_Device_ConnectionConfig.Text = rm.GetString("ConnectionConfiguration");
      menuItem_Device_SendCurve.Text = rm.GetString("&SendCurve");
      menuItem_Device_ExtractCurve.Text = rm.GetString("ExtractCurve");
      menuItem_Device_ExtractCurve_Curve1.Text = string.Format("{0} 1", rm.GetString("Curve"));
      menuItem_Device_ExtractCurve_Curve2.Text = string.Format("{0} 2", rm.GetString("Curve"));
      menuItem_Device_ExtractCurve_Curve3.Text = string.Format("{0} 3", rm.GetString("Curve"));
      menuItem_Device_ExtractCurve_Curve4.Text = string.Format("{0} 4", rm.GetString("Curve"));

			menuItem_Language.Text = rm.GetString("&Language");

      menuItem_Help.Text = rm.GetString("&Help");
      menuItem_Help_HelpContent.Text = rm.GetString("&HelpContent");
      menuItem_Help_About.Text = rm.GetString("&About");

      this.openCurveDialog1.Title = rm.GetString("OpenCurve");
      saveCurveDialog1.Title = rm.GetString("SaveCurve");
      TabText = rm.GetString("FennoZaPx40UserProgrammableCurveTool");
      this.Text = TabText;
      zg1.GraphPane.Title.Text = rm.GetString("CurvePlot");
      zg1.GraphPane.XAxis.Title.Text = rm.GetString("GridViewPointsQColumn");
      zg1.GraphPane.YAxis.Title.Text = rm.GetString("GridViewPointsTColumn");
      zg1.Invalidate();
		}
		
		/// <summary>
		/// Bound to the "ChangeLanguage" command by the attribute; relabels this form and, when it
		/// already exists, the details form, without creating it.
		/// </summary>
		[CommandHandler("ChangeLanguage")]
    public void OnChangeLanguage(Object sender, EventArgs args)
    {
      ChangeLanguage(LanguageResources.Manager);
      if (pCurveInfoForm != null)
      {
        pCurveInfoForm.ChangeLanguage(LanguageResources.Manager);
      }
    }

    /// <summary>
    /// Runs the formula editor modally over this form; ParentOpensFormula is passed on as its
    /// ParentOpensFile. Any exception from the editor is swallowed.
    /// </summary>
    private void startCurveFormulaForm(bool ParentOpensFormula)
    {
      try
      {        
        CurveFormulaForm frm = new CurveFormulaForm(mDocument);
        frm.ParentOpensFile = ParentOpensFormula;
        frm.ShowDialog(this);
      }
      catch (Exception) { }
    }
    /// <summary>
    /// Handles command-line arguments, including the program path, once the form is first shown.
    /// Only the first ".xml", ".crv" or ".csv" argument is acted on: an existing ".xml" file opens
    /// the formula editor, an existing curve file is loaded, and a missing file shows an internal
    /// error. A curve file that throws while loading moves on to the next argument.
    /// </summary>
    private void CurveGraphForm_Shown(object sender, EventArgs e)
    {
      string[] args = Environment.GetCommandLineArgs();
      foreach (string arg in args)
      {
        if (arg.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase))
        {
          if (File.Exists(arg))
          {
            bool ParentOpensFormula = false;
            startCurveFormulaForm(ParentOpensFormula);
          }
          else
          {
            MessageBox.Show(this, LanguageResources.GetString("InternalError"),
              LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
          }
          return;
        }
        else if (arg.EndsWith(".crv", StringComparison.InvariantCultureIgnoreCase) ||
                  arg.EndsWith(".csv", StringComparison.InvariantCultureIgnoreCase))
        {
          try
          {
            if (File.Exists(arg))
            {
              AddNewCurveFromFileToDocument(arg);
            }
            else
            {
              MessageBox.Show(this, LanguageResources.GetString("InternalError"),
                LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);

            }
          }
          catch (Exception)
          {
            continue;
          }
          return;
        }
      }
    }
    /// <summary>
    /// Disposes the designer components container before the base disposal.
    /// </summary>
    protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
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
			this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CurveGraphForm));
      this.splitContainer1 = new System.Windows.Forms.SplitContainer();
      this.Curveslist = new System.Windows.Forms.ListView();
      this.columnName = new System.Windows.Forms.ColumnHeader();
      this.columnFileName = new System.Windows.Forms.ColumnHeader();
      this.columnDescription = new System.Windows.Forms.ColumnHeader();
      this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
      this.mContextMenu_NewCurve = new System.Windows.Forms.ToolStripMenuItem();
      this.mContextMenu_ShowDetails = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
      this.mContextMenu_Close = new System.Windows.Forms.ToolStripMenuItem();
      this.menuStrip = new System.Windows.Forms.MenuStrip();
      this.menuItem_File = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_New = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_New_Formula = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_New_InputTable = new System.Windows.Forms.ToolStripMenuItem();
      this.mContextMenu_Open = new System.Windows.Forms.ToolStripMenuItem();
      this.mContextMenu_Formula = new System.Windows.Forms.ToolStripMenuItem();
      this.mContextMenu_InputTable = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
      this.menuItem_File_CloseCurve = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
      this.menuItem_File_Save = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_Save_InputTableView = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_Save_ProductView = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_SaveAs = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_SaveAs_InputTableView = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_SaveAs_ProductView = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_SaveAs_DccFile = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
      this.menuItem_File_PageSetup = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_PrintPreview = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_File_Print = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
      this.menuItem_File_Exit = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_View = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_View_ShowCurveDetails = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_View_ShowFormulaEditor = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_XAxisScale = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_XAxisScale_Linear = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_XAxisScale_Logarithmic = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_YAxisScale = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_YAxisScale_Linear = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_YAxisScale_Logarithmic = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_DrawGridLines = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_DrawGridLines_MajorGridLines = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_GraphOptions_DrawGridLines_MinorGridLines = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device_ConnectionConfig = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device_SendCurve = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device_ExtractCurve = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device_ExtractCurve_Curve1 = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device_ExtractCurve_Curve2 = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device_ExtractCurve_Curve3 = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Device_ExtractCurve_Curve4 = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Language = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Help = new System.Windows.Forms.ToolStripMenuItem();
      this.menuItem_Help_HelpContent = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
      this.menuItem_Help_About = new System.Windows.Forms.ToolStripMenuItem();
      this.zg1 = new ZedGraph.ZedGraphControl();
      this.openCurveDialog1 = new System.Windows.Forms.OpenFileDialog();
      this.saveCurveDialog1 = new System.Windows.Forms.SaveFileDialog();
      this.saveCurveDialogOnlyFileName = new System.Windows.Forms.SaveFileDialog();
      this.openToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.splitContainer1.Panel1.SuspendLayout();
      this.splitContainer1.Panel2.SuspendLayout();
      this.splitContainer1.SuspendLayout();
      this.contextMenuStrip1.SuspendLayout();
      this.menuStrip.SuspendLayout();
      this.SuspendLayout();
      // 
      // splitContainer1
      // 
      this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.splitContainer1.Location = new System.Drawing.Point(0, 0);
      this.splitContainer1.Name = "splitContainer1";
      this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
      // 
      // splitContainer1.Panel1
      // 
      this.splitContainer1.Panel1.Controls.Add(this.Curveslist);
      this.splitContainer1.Panel1.Controls.Add(this.menuStrip);
      // 
      // splitContainer1.Panel2
      // 
      this.splitContainer1.Panel2.Controls.Add(this.zg1);
      this.splitContainer1.Size = new System.Drawing.Size(538, 463);
      this.splitContainer1.SplitterDistance = 112;
      this.splitContainer1.TabIndex = 0;
      // 
      // Curveslist
      // 
      this.Curveslist.CheckBoxes = true;
      this.Curveslist.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnName,
            this.columnFileName,
            this.columnDescription});
      this.Curveslist.ContextMenuStrip = this.contextMenuStrip1;
      this.Curveslist.Dock = System.Windows.Forms.DockStyle.Fill;
      this.Curveslist.FullRowSelect = true;
      this.Curveslist.GridLines = true;
      this.Curveslist.HideSelection = false;
      this.Curveslist.Location = new System.Drawing.Point(0, 21);
      this.Curveslist.MultiSelect = false;
      this.Curveslist.Name = "Curveslist";
      this.Curveslist.Size = new System.Drawing.Size(538, 91);
      this.Curveslist.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.Curveslist.TabIndex = 1;
      this.Curveslist.UseCompatibleStateImageBehavior = false;
      this.Curveslist.View = System.Windows.Forms.View.Details;
      this.Curveslist.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.Curveslist_ItemChecked);
      this.Curveslist.SelectedIndexChanged += new System.EventHandler(this.Curveslist_SelectedIndexChanged);
      this.Curveslist.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.Curveslist_ItemCheck);
      // 
      // columnName
      // 
      this.columnName.Text = "Curve Name";
      this.columnName.Width = 150;
      // 
      // columnFileName
      // 
      this.columnFileName.Text = "File Name";
      this.columnFileName.Width = 150;
      // 
      // columnDescription
      // 
      this.columnDescription.Text = "Curve Description";
      this.columnDescription.Width = 258;
      // 
      // contextMenuStrip1
      // 
      this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mContextMenu_NewCurve,
            this.mContextMenu_ShowDetails,
            this.toolStripSeparator2,
            this.mContextMenu_Close});
      this.contextMenuStrip1.Name = "contextMenuStrip1";
      this.contextMenuStrip1.Size = new System.Drawing.Size(168, 76);
      // 
      // mContextMenu_NewCurve
      // 
      this.mContextMenu_NewCurve.Name = "mContextMenu_NewCurve";
      this.mContextMenu_NewCurve.Size = new System.Drawing.Size(167, 22);
      this.mContextMenu_NewCurve.Text = "New Curve";
      this.mContextMenu_NewCurve.Click += new System.EventHandler(this.ContextMenu_NewCurve_Click);
      // 
      // mContextMenu_ShowDetails
      // 
      this.mContextMenu_ShowDetails.Name = "mContextMenu_ShowDetails";
      this.mContextMenu_ShowDetails.Size = new System.Drawing.Size(167, 22);
      this.mContextMenu_ShowDetails.Text = "Show Curve Details";
      this.mContextMenu_ShowDetails.Click += new System.EventHandler(this.ShowCurveDetailsButton_Click);
      // 
      // toolStripSeparator2
      // 
      this.toolStripSeparator2.Name = "toolStripSeparator2";
      this.toolStripSeparator2.Size = new System.Drawing.Size(164, 6);
      // 
      // mContextMenu_Close
      // 
      this.mContextMenu_Close.Image = global::Studio.Tools.CCT.Properties.Resources.DeleteHS;
      this.mContextMenu_Close.Name = "mContextMenu_Close";
      this.mContextMenu_Close.Size = new System.Drawing.Size(167, 22);
      this.mContextMenu_Close.Text = "Close";
      this.mContextMenu_Close.Click += new System.EventHandler(this.ContextMenuClose_Click);
      // 
      // menuStrip
      // 
      this.menuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_File,
            this.menuItem_View,
            this.menuItem_GraphOptions,
            this.menuItem_Device,
            this.menuItem_Language,
            this.menuItem_Help});
      this.menuStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow;
      this.menuStrip.Location = new System.Drawing.Point(0, 0);
      this.menuStrip.Name = "menuStrip";
      this.menuStrip.Size = new System.Drawing.Size(538, 21);
      this.menuStrip.TabIndex = 9;
      this.menuStrip.Text = "menuStrip";
      // 
      // menuItem_File
      // 
      this.menuItem_File.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      this.menuItem_File.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_File_New,
            this.mContextMenu_Open,
            this.toolStripSeparator3,
            this.menuItem_File_CloseCurve,
            this.toolStripSeparator4,
            this.menuItem_File_Save,
            this.menuItem_File_SaveAs,
            this.toolStripSeparator5,
            this.menuItem_File_PageSetup,
            this.menuItem_File_PrintPreview,
            this.menuItem_File_Print,
            this.toolStripSeparator6,
            this.menuItem_File_Exit});
      this.menuItem_File.Image = ((System.Drawing.Image)(resources.GetObject("menuItem_File.Image")));
      this.menuItem_File.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.menuItem_File.Name = "menuItem_File";
      this.menuItem_File.Size = new System.Drawing.Size(35, 17);
      this.menuItem_File.Text = "&File";
      // 
      // menuItem_File_New
      // 
      this.menuItem_File_New.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_File_New_Formula,
            this.menuItem_File_New_InputTable});
      this.menuItem_File_New.Image = global::Studio.Tools.CCT.Properties.Resources.NewDocumentHS;
      this.menuItem_File_New.Name = "menuItem_File_New";
      this.menuItem_File_New.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_New.Text = "&New";
      // 
      // menuItem_File_New_Formula
      // 
      this.menuItem_File_New_Formula.Image = global::Studio.Tools.CCT.Properties.Resources.GenerateHS;
      this.menuItem_File_New_Formula.Name = "menuItem_File_New_Formula";
      this.menuItem_File_New_Formula.Size = new System.Drawing.Size(129, 22);
      this.menuItem_File_New_Formula.Text = "Formula";
      this.menuItem_File_New_Formula.Click += new System.EventHandler(this.FormulaEditorButton_Click);
      // 
      // menuItem_File_New_InputTable
      // 
      this.menuItem_File_New_InputTable.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
      this.menuItem_File_New_InputTable.Name = "menuItem_File_New_InputTable";
      this.menuItem_File_New_InputTable.Size = new System.Drawing.Size(129, 22);
      this.menuItem_File_New_InputTable.Text = "Input Table";
      this.menuItem_File_New_InputTable.Click += new System.EventHandler(this.mNewDataPoints_MenuTSMI_Click);
      // 
      // mContextMenu_Open
      // 
      this.mContextMenu_Open.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mContextMenu_Formula,
            this.mContextMenu_InputTable});
      this.mContextMenu_Open.Image = global::Studio.Tools.CCT.Properties.Resources.OpenHS;
      this.mContextMenu_Open.Name = "mContextMenu_Open";
      this.mContextMenu_Open.Size = new System.Drawing.Size(137, 22);
      this.mContextMenu_Open.Text = "&Open";
      // 
      // mContextMenu_Formula
      // 
      this.mContextMenu_Formula.Image = global::Studio.Tools.CCT.Properties.Resources.GenerateHS;
      this.mContextMenu_Formula.Name = "mContextMenu_Formula";
      this.mContextMenu_Formula.Size = new System.Drawing.Size(129, 22);
      this.mContextMenu_Formula.Text = "Formula";
      this.mContextMenu_Formula.Click += new System.EventHandler(this.formulaToolStripMenuItem_Click);
      // 
      // mContextMenu_InputTable
      // 
      this.mContextMenu_InputTable.Name = "mContextMenu_InputTable";
      this.mContextMenu_InputTable.Size = new System.Drawing.Size(129, 22);
      this.mContextMenu_InputTable.Text = "Input Table";
      this.mContextMenu_InputTable.Click += new System.EventHandler(this.OpenUserCurveMenuItem_Click);
      // 
      // toolStripSeparator3
      // 
      this.toolStripSeparator3.Name = "toolStripSeparator3";
      this.toolStripSeparator3.Size = new System.Drawing.Size(134, 6);
      // 
      // menuItem_File_CloseCurve
      // 
      this.menuItem_File_CloseCurve.Image = global::Studio.Tools.CCT.Properties.Resources.DeleteHS;
      this.menuItem_File_CloseCurve.Name = "menuItem_File_CloseCurve";
      this.menuItem_File_CloseCurve.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_CloseCurve.Text = "&Close Curve";
      this.menuItem_File_CloseCurve.Click += new System.EventHandler(this.CloseMenuItem_Click);
      // 
      // toolStripSeparator4
      // 
      this.toolStripSeparator4.Name = "toolStripSeparator4";
      this.toolStripSeparator4.Size = new System.Drawing.Size(134, 6);
      // 
      // menuItem_File_Save
      // 
      this.menuItem_File_Save.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_File_Save_InputTableView,
            this.menuItem_File_Save_ProductView});
      this.menuItem_File_Save.Image = global::Studio.Tools.CCT.Properties.Resources.SaveHS;
      this.menuItem_File_Save.Name = "menuItem_File_Save";
      this.menuItem_File_Save.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_Save.Text = "&Save";
      this.menuItem_File_Save.DropDownOpening += new System.EventHandler(this.SaveMenuItem_DropDownOpening);
      // 
      // menuItem_File_Save_InputTableView
      // 
      this.menuItem_File_Save_InputTableView.Name = "menuItem_File_Save_InputTableView";
      this.menuItem_File_Save_InputTableView.Size = new System.Drawing.Size(154, 22);
      this.menuItem_File_Save_InputTableView.Text = "&Input Table View";
      this.menuItem_File_Save_InputTableView.Click += new System.EventHandler(this.saveUserViewToolStripMenuItem_Click);
      // 
      // menuItem_File_Save_ProductView
      // 
      this.menuItem_File_Save_ProductView.Name = "menuItem_File_Save_ProductView";
      this.menuItem_File_Save_ProductView.Size = new System.Drawing.Size(154, 22);
      this.menuItem_File_Save_ProductView.Text = "&Product View";
      this.menuItem_File_Save_ProductView.Click += new System.EventHandler(this.saveProductViewToolStripMenuItem_Click);
      // 
      // menuItem_File_SaveAs
      // 
      this.menuItem_File_SaveAs.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_File_SaveAs_InputTableView,
            this.menuItem_File_SaveAs_ProductView,
            this.menuItem_File_SaveAs_DccFile});
      this.menuItem_File_SaveAs.Name = "menuItem_File_SaveAs";
      this.menuItem_File_SaveAs.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_SaveAs.Text = "Save &As...";
      this.menuItem_File_SaveAs.DropDownOpening += new System.EventHandler(this.SaveMenuItem_DropDownOpening);
      // 
      // menuItem_File_SaveAs_InputTableView
      // 
      this.menuItem_File_SaveAs_InputTableView.Name = "menuItem_File_SaveAs_InputTableView";
      this.menuItem_File_SaveAs_InputTableView.Size = new System.Drawing.Size(154, 22);
      this.menuItem_File_SaveAs_InputTableView.Text = "Input Table View";
      this.menuItem_File_SaveAs_InputTableView.Click += new System.EventHandler(this.saveAsUserViewToolStripMenuItem_Click);
      // 
      // menuItem_File_SaveAs_ProductView
      // 
      this.menuItem_File_SaveAs_ProductView.Name = "menuItem_File_SaveAs_ProductView";
      this.menuItem_File_SaveAs_ProductView.Size = new System.Drawing.Size(154, 22);
      this.menuItem_File_SaveAs_ProductView.Text = "Product View";
      this.menuItem_File_SaveAs_ProductView.Click += new System.EventHandler(this.saveAsProductViewToolStripMenuItem_Click);
      // 
      // menuItem_File_SaveAs_DccFile
      // 
      this.menuItem_File_SaveAs_DccFile.Name = "menuItem_File_SaveAs_DccFile";
      this.menuItem_File_SaveAs_DccFile.Size = new System.Drawing.Size(154, 22);
      this.menuItem_File_SaveAs_DccFile.Text = "Dcc File";
      this.menuItem_File_SaveAs_DccFile.Click += new System.EventHandler(this.saveAsDccFileToolStripMenuItem_Click_1);
      // 
      // toolStripSeparator5
      // 
      this.toolStripSeparator5.Name = "toolStripSeparator5";
      this.toolStripSeparator5.Size = new System.Drawing.Size(134, 6);
      // 
      // menuItem_File_PageSetup
      // 
      this.menuItem_File_PageSetup.Name = "menuItem_File_PageSetup";
      this.menuItem_File_PageSetup.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_PageSetup.Text = "Page Setup";
      this.menuItem_File_PageSetup.Click += new System.EventHandler(this.pageSetupToolStripMenuItem_Click);
      // 
      // menuItem_File_PrintPreview
      // 
      this.menuItem_File_PrintPreview.Name = "menuItem_File_PrintPreview";
      this.menuItem_File_PrintPreview.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_PrintPreview.Text = "Print Preview";
      this.menuItem_File_PrintPreview.Click += new System.EventHandler(this.printPreviewToolStripMenuItem_Click);
      // 
      // menuItem_File_Print
      // 
      this.menuItem_File_Print.Name = "menuItem_File_Print";
      this.menuItem_File_Print.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_Print.Text = "Print...";
      this.menuItem_File_Print.Click += new System.EventHandler(this.printToolStripMenuItem_Click);
      // 
      // toolStripSeparator6
      // 
      this.toolStripSeparator6.Name = "toolStripSeparator6";
      this.toolStripSeparator6.Size = new System.Drawing.Size(134, 6);
      // 
      // menuItem_File_Exit
      // 
      this.menuItem_File_Exit.Name = "menuItem_File_Exit";
      this.menuItem_File_Exit.Size = new System.Drawing.Size(137, 22);
      this.menuItem_File_Exit.Text = "&Exit";
      this.menuItem_File_Exit.Click += new System.EventHandler(this.ExitMenuItem_Click);
      // 
      // menuItem_View
      // 
      this.menuItem_View.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      this.menuItem_View.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_View_ShowCurveDetails,
            this.menuItem_View_ShowFormulaEditor});
      this.menuItem_View.Image = ((System.Drawing.Image)(resources.GetObject("menuItem_View.Image")));
      this.menuItem_View.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.menuItem_View.Name = "menuItem_View";
      this.menuItem_View.Size = new System.Drawing.Size(41, 17);
      this.menuItem_View.Text = "&View";
      // 
      // menuItem_View_ShowCurveDetails
      // 
      this.menuItem_View_ShowCurveDetails.Image = global::Studio.Tools.CCT.Properties.Resources.GraphHS;
      this.menuItem_View_ShowCurveDetails.Name = "menuItem_View_ShowCurveDetails";
      this.menuItem_View_ShowCurveDetails.Size = new System.Drawing.Size(172, 22);
      this.menuItem_View_ShowCurveDetails.Text = "Show &Curve Details";
      this.menuItem_View_ShowCurveDetails.Click += new System.EventHandler(this.ShowCurveDetailsButton_Click);
      // 
      // menuItem_View_ShowFormulaEditor
      // 
      this.menuItem_View_ShowFormulaEditor.Image = global::Studio.Tools.CCT.Properties.Resources.GenerateHS;
      this.menuItem_View_ShowFormulaEditor.Name = "menuItem_View_ShowFormulaEditor";
      this.menuItem_View_ShowFormulaEditor.Size = new System.Drawing.Size(172, 22);
      this.menuItem_View_ShowFormulaEditor.Text = "Show &Formula Editor";
      this.menuItem_View_ShowFormulaEditor.Click += new System.EventHandler(this.FormulaEditorButton_Click);
      // 
      // menuItem_GraphOptions
      // 
      this.menuItem_GraphOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      this.menuItem_GraphOptions.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_GraphOptions_XAxisScale,
            this.menuItem_GraphOptions_YAxisScale,
            this.menuItem_GraphOptions_DrawGridLines});
      this.menuItem_GraphOptions.Image = ((System.Drawing.Image)(resources.GetObject("menuItem_GraphOptions.Image")));
      this.menuItem_GraphOptions.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.menuItem_GraphOptions.Name = "menuItem_GraphOptions";
      this.menuItem_GraphOptions.Size = new System.Drawing.Size(88, 17);
      this.menuItem_GraphOptions.Text = "&Graph Options";
      // 
      // menuItem_GraphOptions_XAxisScale
      // 
      this.menuItem_GraphOptions_XAxisScale.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_GraphOptions_XAxisScale_Linear,
            this.menuItem_GraphOptions_XAxisScale_Logarithmic});
      this.menuItem_GraphOptions_XAxisScale.Name = "menuItem_GraphOptions_XAxisScale";
      this.menuItem_GraphOptions_XAxisScale.Size = new System.Drawing.Size(148, 22);
      this.menuItem_GraphOptions_XAxisScale.Text = "&X Axis Scale";
      // 
      // menuItem_GraphOptions_XAxisScale_Linear
      // 
      this.menuItem_GraphOptions_XAxisScale_Linear.Name = "menuItem_GraphOptions_XAxisScale_Linear";
      this.menuItem_GraphOptions_XAxisScale_Linear.Size = new System.Drawing.Size(128, 22);
      this.menuItem_GraphOptions_XAxisScale_Linear.Text = "L&inear";
      this.menuItem_GraphOptions_XAxisScale_Linear.Click += new System.EventHandler(this.SetXLinearButton_Click);
      // 
      // menuItem_GraphOptions_XAxisScale_Logarithmic
      // 
      this.menuItem_GraphOptions_XAxisScale_Logarithmic.Name = "menuItem_GraphOptions_XAxisScale_Logarithmic";
      this.menuItem_GraphOptions_XAxisScale_Logarithmic.Size = new System.Drawing.Size(128, 22);
      this.menuItem_GraphOptions_XAxisScale_Logarithmic.Text = "L&ogarithmic";
      this.menuItem_GraphOptions_XAxisScale_Logarithmic.Click += new System.EventHandler(this.SetXLogarithmicButton_Click);
      // 
      // menuItem_GraphOptions_YAxisScale
      // 
      this.menuItem_GraphOptions_YAxisScale.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_GraphOptions_YAxisScale_Linear,
            this.menuItem_GraphOptions_YAxisScale_Logarithmic});
      this.menuItem_GraphOptions_YAxisScale.Name = "menuItem_GraphOptions_YAxisScale";
      this.menuItem_GraphOptions_YAxisScale.Size = new System.Drawing.Size(148, 22);
      this.menuItem_GraphOptions_YAxisScale.Text = "&Y Axis Scale";
      // 
      // menuItem_GraphOptions_YAxisScale_Linear
      // 
      this.menuItem_GraphOptions_YAxisScale_Linear.Name = "menuItem_GraphOptions_YAxisScale_Linear";
      this.menuItem_GraphOptions_YAxisScale_Linear.Size = new System.Drawing.Size(128, 22);
      this.menuItem_GraphOptions_YAxisScale_Linear.Text = "L&inear";
      this.menuItem_GraphOptions_YAxisScale_Linear.Click += new System.EventHandler(this.SetYLinearButton_Click);
      // 
      // menuItem_GraphOptions_YAxisScale_Logarithmic
      // 
      this.menuItem_GraphOptions_YAxisScale_Logarithmic.Name = "menuItem_GraphOptions_YAxisScale_Logarithmic";
      this.menuItem_GraphOptions_YAxisScale_Logarithmic.Size = new System.Drawing.Size(128, 22);
      this.menuItem_GraphOptions_YAxisScale_Logarithmic.Text = "L&ogarithmic";
      this.menuItem_GraphOptions_YAxisScale_Logarithmic.Click += new System.EventHandler(this.SetYLogarithmicButton_Click);
      // 
      // menuItem_GraphOptions_DrawGridLines
      // 
      this.menuItem_GraphOptions_DrawGridLines.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_GraphOptions_DrawGridLines_MajorGridLines,
            this.menuItem_GraphOptions_DrawGridLines_MinorGridLines});
      this.menuItem_GraphOptions_DrawGridLines.Name = "menuItem_GraphOptions_DrawGridLines";
      this.menuItem_GraphOptions_DrawGridLines.Size = new System.Drawing.Size(148, 22);
      this.menuItem_GraphOptions_DrawGridLines.Text = "Draw &Grid Lines";
      // 
      // menuItem_GraphOptions_DrawGridLines_MajorGridLines
      // 
      this.menuItem_GraphOptions_DrawGridLines_MajorGridLines.Name = "menuItem_GraphOptions_DrawGridLines_MajorGridLines";
      this.menuItem_GraphOptions_DrawGridLines_MajorGridLines.Size = new System.Drawing.Size(150, 22);
      this.menuItem_GraphOptions_DrawGridLines_MajorGridLines.Text = "M&ajor Grid Lines";
      this.menuItem_GraphOptions_DrawGridLines_MajorGridLines.Click += new System.EventHandler(this.DrawMajorGridLinesButton_Click);
      // 
      // menuItem_GraphOptions_DrawGridLines_MinorGridLines
      // 
      this.menuItem_GraphOptions_DrawGridLines_MinorGridLines.Name = "menuItem_GraphOptions_DrawGridLines_MinorGridLines";
      this.menuItem_GraphOptions_DrawGridLines_MinorGridLines.Size = new System.Drawing.Size(150, 22);
      this.menuItem_GraphOptions_DrawGridLines_MinorGridLines.Text = "M&inor Grid Lines";
      this.menuItem_GraphOptions_DrawGridLines_MinorGridLines.Click += new System.EventHandler(this.DrawMinorGridLinesButton_Click);
      // 
      // menuItem_Device
      // 
      this.menuItem_Device.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      this.menuItem_Device.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_Device_ConnectionConfig,
            this.menuItem_Device_SendCurve,
            this.menuItem_Device_ExtractCurve});
      this.menuItem_Device.Image = ((System.Drawing.Image)(resources.GetObject("menuItem_Device.Image")));
      this.menuItem_Device.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.menuItem_Device.Name = "menuItem_Device";
      this.menuItem_Device.Size = new System.Drawing.Size(51, 17);
      this.menuItem_Device.Text = "&Device";
      // 
      // menuItem_Device_ConnectionConfig
      // 
      this.menuItem_Device_ConnectionConfig.Name = "menuItem_Device_ConnectionConfig";
      this.menuItem_Device_ConnectionConfig.Size = new System.Drawing.Size(196, 22);
      this.menuItem_Device_ConnectionConfig.Text = "&Connection Configuration";
      this.menuItem_Device_ConnectionConfig.Click += new System.EventHandler(this.configurationToolStripMenuItem_Click);
      // 
      // menuItem_Device_SendCurve
      // 
      this.menuItem_Device_SendCurve.Name = "menuItem_Device_SendCurve";
      this.menuItem_Device_SendCurve.Size = new System.Drawing.Size(196, 22);
      this.menuItem_Device_SendCurve.Text = "&Send Curve";
      this.menuItem_Device_SendCurve.Click += new System.EventHandler(this.SendCurveToolStripMenuItem_Click);
      // 
      // menuItem_Device_ExtractCurve
      // 
      this.menuItem_Device_ExtractCurve.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_Device_ExtractCurve_Curve1,
            this.menuItem_Device_ExtractCurve_Curve2,
            this.menuItem_Device_ExtractCurve_Curve3,
            this.menuItem_Device_ExtractCurve_Curve4});
      this.menuItem_Device_ExtractCurve.Name = "menuItem_Device_ExtractCurve";
      this.menuItem_Device_ExtractCurve.Size = new System.Drawing.Size(196, 22);
      this.menuItem_Device_ExtractCurve.Text = "&Extract Curve";
      // 
      // menuItem_Device_ExtractCurve_Curve1
      // 
      this.menuItem_Device_ExtractCurve_Curve1.Name = "menuItem_Device_ExtractCurve_Curve1";
      this.menuItem_Device_ExtractCurve_Curve1.Size = new System.Drawing.Size(112, 22);
      this.menuItem_Device_ExtractCurve_Curve1.Text = "Curve 1";
      this.menuItem_Device_ExtractCurve_Curve1.Click += new System.EventHandler(this.UploadCurveToolStripMenuItem_Click);
      // 
      // menuItem_Device_ExtractCurve_Curve2
      // 
      this.menuItem_Device_ExtractCurve_Curve2.Name = "menuItem_Device_ExtractCurve_Curve2";
      this.menuItem_Device_ExtractCurve_Curve2.Size = new System.Drawing.Size(112, 22);
      this.menuItem_Device_ExtractCurve_Curve2.Text = "Curve 2";
      this.menuItem_Device_ExtractCurve_Curve2.Click += new System.EventHandler(this.UploadCurveToolStripMenuItem_Click);
      // 
      // menuItem_Device_ExtractCurve_Curve3
      // 
      this.menuItem_Device_ExtractCurve_Curve3.Name = "menuItem_Device_ExtractCurve_Curve3";
      this.menuItem_Device_ExtractCurve_Curve3.Size = new System.Drawing.Size(112, 22);
      this.menuItem_Device_ExtractCurve_Curve3.Text = "Curve 3";
      this.menuItem_Device_ExtractCurve_Curve3.Click += new System.EventHandler(this.UploadCurveToolStripMenuItem_Click);
      // 
      // menuItem_Device_ExtractCurve_Curve4
      // 
      this.menuItem_Device_ExtractCurve_Curve4.Name = "menuItem_Device_ExtractCurve_Curve4";
      this.menuItem_Device_ExtractCurve_Curve4.Size = new System.Drawing.Size(112, 22);
      this.menuItem_Device_ExtractCurve_Curve4.Text = "Curve 4";
      this.menuItem_Device_ExtractCurve_Curve4.Click += new System.EventHandler(this.UploadCurveToolStripMenuItem_Click);
      // 
      // menuItem_Language
      // 
      this.menuItem_Language.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      this.menuItem_Language.Name = "menuItem_Language";
      this.menuItem_Language.Size = new System.Drawing.Size(66, 17);
      this.menuItem_Language.Text = "&Language";
      // 
      // menuItem_Help
      // 
      this.menuItem_Help.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      this.menuItem_Help.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem_Help_HelpContent,
            this.toolStripSeparator1,
            this.menuItem_Help_About});
      this.menuItem_Help.Image = ((System.Drawing.Image)(resources.GetObject("menuItem_Help.Image")));
      this.menuItem_Help.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.menuItem_Help.Name = "menuItem_Help";
      this.menuItem_Help.Size = new System.Drawing.Size(40, 17);
      this.menuItem_Help.Text = "&Help";
      // 
      // menuItem_Help_HelpContent
      // 
      this.menuItem_Help_HelpContent.Image = global::Studio.Tools.CCT.Properties.Resources.Help;
      this.menuItem_Help_HelpContent.Name = "menuItem_Help_HelpContent";
      this.menuItem_Help_HelpContent.Size = new System.Drawing.Size(137, 22);
      this.menuItem_Help_HelpContent.Text = "Help &Content";
      this.menuItem_Help_HelpContent.Click += new System.EventHandler(this.HelpContentMenuItem_Click);
      // 
      // toolStripSeparator1
      // 
      this.toolStripSeparator1.Name = "toolStripSeparator1";
      this.toolStripSeparator1.Size = new System.Drawing.Size(134, 6);
      // 
      // menuItem_Help_About
      // 
      this.menuItem_Help_About.Name = "menuItem_Help_About";
      this.menuItem_Help_About.Size = new System.Drawing.Size(137, 22);
      this.menuItem_Help_About.Text = "&About";
      this.menuItem_Help_About.Click += new System.EventHandler(this.AboutMenuItem_Click);
      // 
      // zg1
      // 
      this.zg1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.zg1.EditButtons = System.Windows.Forms.MouseButtons.Left;
      this.zg1.EditModifierKeys = System.Windows.Forms.Keys.Alt;
      this.zg1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.zg1.IsAutoScrollRange = false;
      this.zg1.IsEnableHEdit = false;
      this.zg1.IsEnableHPan = true;
      this.zg1.IsEnableHZoom = true;
      this.zg1.IsEnableVEdit = false;
      this.zg1.IsEnableVPan = true;
      this.zg1.IsEnableVZoom = true;
      this.zg1.IsPrintFillPage = true;
      this.zg1.IsPrintKeepAspectRatio = true;
      this.zg1.IsScrollY2 = false;
      this.zg1.IsShowContextMenu = true;
      this.zg1.IsShowCopyMessage = true;
      this.zg1.IsShowCursorValues = false;
      this.zg1.IsShowHScrollBar = false;
      this.zg1.IsShowPointValues = false;
      this.zg1.IsShowVScrollBar = false;
      this.zg1.IsSynchronizeXAxes = false;
      this.zg1.IsSynchronizeYAxes = false;
      this.zg1.IsZoomOnMouseCenter = false;
      this.zg1.LinkButtons = System.Windows.Forms.MouseButtons.Left;
      this.zg1.LinkModifierKeys = System.Windows.Forms.Keys.Alt;
      this.zg1.Location = new System.Drawing.Point(0, 0);
      this.zg1.Margin = new System.Windows.Forms.Padding(4);
      this.zg1.Name = "zg1";
      this.zg1.PanButtons = System.Windows.Forms.MouseButtons.Left;
      this.zg1.PanButtons2 = System.Windows.Forms.MouseButtons.Middle;
      this.zg1.PanModifierKeys = System.Windows.Forms.Keys.Shift;
      this.zg1.PanModifierKeys2 = System.Windows.Forms.Keys.None;
      this.zg1.PointDateFormat = "g";
      this.zg1.PointValueFormat = "G";
      this.zg1.ScrollMaxX = 0;
      this.zg1.ScrollMaxY = 0;
      this.zg1.ScrollMaxY2 = 0;
      this.zg1.ScrollMinX = 0;
      this.zg1.ScrollMinY = 0;
      this.zg1.ScrollMinY2 = 0;
      this.zg1.Size = new System.Drawing.Size(538, 347);
      this.zg1.TabIndex = 1;
      this.zg1.ZoomButtons = System.Windows.Forms.MouseButtons.Left;
      this.zg1.ZoomButtons2 = System.Windows.Forms.MouseButtons.None;
      this.zg1.ZoomModifierKeys = System.Windows.Forms.Keys.None;
      this.zg1.ZoomModifierKeys2 = System.Windows.Forms.Keys.None;
      this.zg1.ZoomStepFraction = 0.1D;
      this.zg1.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.zg1_MouseDoubleClick);
      this.zg1.PointValueEvent += new ZedGraph.ZedGraphControl.PointValueHandler(this.zg1_PointValueEvent);
      // 
      // openCurveDialog1
      // 
      this.openCurveDialog1.DefaultExt = "crv";
      this.openCurveDialog1.Filter = "Curve files (*.crv)|*crv|CSV files (*.csv)|*csv|All files (*.*)|*.*";
      this.openCurveDialog1.InitialDirectory = "Curves";
      this.openCurveDialog1.Title = "Open Curve";
      // 
      // saveCurveDialog1
      // 
      this.saveCurveDialog1.AddExtension = false;
      this.saveCurveDialog1.Filter = "Curve files (*.crv)|*crv|CSV files (*.csv)|*csv|All files (*.*)|*.*";
      this.saveCurveDialog1.InitialDirectory = "Curves";
      this.saveCurveDialog1.Title = "Save Curve";
      this.saveCurveDialog1.FileOk += new System.ComponentModel.CancelEventHandler(this.saveFileDialog1_FileOk);
      // 
      // saveCurveDialogOnlyFileName
      // 
      this.saveCurveDialogOnlyFileName.AddExtension = false;
      this.saveCurveDialogOnlyFileName.Filter = "Curve files (*.crv)|*crv|CSV files (*.csv)|*csv|All files (*.*)|*.*";
      this.saveCurveDialogOnlyFileName.InitialDirectory = "Curves";
      this.saveCurveDialogOnlyFileName.Title = "Save Curve";
      // 
      // openToolStripMenuItem1
      // 
      this.openToolStripMenuItem1.Name = "openToolStripMenuItem1";
      this.openToolStripMenuItem1.Size = new System.Drawing.Size(32, 19);
      // 
      // CurveGraphForm
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(538, 463);
      this.CloseButton = false;
      this.Controls.Add(this.splitContainer1);
      this.DockAreas = ((WinFormsUI.Docking.DockAreas)((((((WinFormsUI.Docking.DockAreas.DockLeft | WinFormsUI.Docking.DockAreas.DockRight) 
            | WinFormsUI.Docking.DockAreas.DockTop) 
            | WinFormsUI.Docking.DockAreas.DockBottom) 
            | WinFormsUI.Docking.DockAreas.Document))));
      this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
      this.Name = "CurveGraphForm";
      this.ShowHint = WinFormsUI.Docking.DockState.Document;
      this.ShowIcon = false;
      this.ShowInTaskbar = false;
      this.TabText = "CurveGraphForm.TabText";
      this.Text = "CurveGraphForm.Text";
      this.Shown += new System.EventHandler(this.CurveGraphForm_Shown);
      this.splitContainer1.Panel1.ResumeLayout(false);
      this.splitContainer1.Panel1.PerformLayout();
      this.splitContainer1.Panel2.ResumeLayout(false);
      this.splitContainer1.ResumeLayout(false);
      this.contextMenuStrip1.ResumeLayout(false);
      this.menuStrip.ResumeLayout(false);
      this.menuStrip.PerformLayout();
      this.ResumeLayout(false);

		}
		#endregion
	}
}
