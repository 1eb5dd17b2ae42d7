/*
 * Main window of a Windows Forms data-model editor. It opens a model file through a CDModGUI
 * instance and hosts the tree editor, FUNINF tables and cyber-security tables as maximized MDI
 * children. Static flags and counters, also set by other forms, make open, save, close, exit and
 * drop either refuse to act or ask for confirmation first. The UI language is switched at runtime
 * by reapplying component resources down the control tree and storing the culture code under
 * "Language" through CRegKey. At load the stored language is read, command-line arguments may
 * override it, and Shown then logs in to development support, shows the guidelines and opens a
 * file named on the command line.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using P30DModEditor.Utils;
using P30DModEditor.Helper;
using static CsDMod.dataModel;
using P30DModEditor.Properties;

namespace P30DModEditor
{
  public class FORM_Main : System.Windows.Forms.Form
  {
    /// <summary>
    /// Looks up message strings with the thread's CurrentUICulture at call time, so strings fetched
    /// after ChangeCulture follow the newly chosen language.
    /// </summary>
    public ResourceManager LocRM = new ResourceManager("P30DModEditor.P30DMEdt", typeof(FORM_Main).Assembly);

    /// <summary>
    /// Start folder for the Save folder browser when the loaded file's directory is null or does
    /// not exist.
    /// </summary>
    private string defaultPath = @"c:\";
    /// <summary>
    /// Static, so all forms share one count through iUnstoredChanges, whose setter keeps it at zero
    /// or above.
    /// </summary>
    private static int m_iUnstoredChanges; // >0 DaĂÂźtei nicht gespeichert; 0 DaĂÂźtei gespeichert
    /// <summary>
    /// While true, open, save, close, drop and the table commands show a notice and do nothing, and
    /// closing the main window is cancelled.
    /// </summary>
    private static bool m_bDialogueToClose;

    public ComponentResourceManager CompRM = new ComponentResourceManager(typeof(FORM_Main));
    /// <summary>
    /// Set by addDModChangedToStatusBar and cleared by removeDModChangedFromStatusBar or a
    /// successful save; with iUnstoredChanges it decides whether discarding the model needs
    /// confirmation.
    /// </summary>
    public static bool bDModIsEdited;

    /// <summary>
    /// Created in FORM_Main_Load and replaced by a fresh instance in closeToolStripMenuItem_Click;
    /// every file, save and table operation goes through it.
    /// </summary>
    private CDModGUI m_DModGUI;
    /// <summary>
    /// Holds Environment.GetCommandLineArgs, whose first entry is the program itself, so Length
    /// &gt; 1 means the user passed an argument.
    /// </summary>
    private string[] m_PrgmArgs;
    private CRnDSupport m_RnDSupport;
    /// <summary>
    /// Becomes true only after a successful development-support login in FORM_Main_Shown, and is
    /// then passed to the table windows.
    /// </summary>
    private bool m_bShowRnDSupport;
    private FORM_CyberSecurityAssignments FormCyberSecAssigments;
    private CsDMod.dataModel m_DMod;
    /// <summary>
    /// Set by the table helpers and by compare; at load time it is still null, so the ChangeCulture
    /// call in readLastProgramSettings returns at once.
    /// </summary>
    private System.Windows.Forms.Form m_ParentForm;
    private FORM_EditFUNINF FormFUNINF;
    /// <summary>
    /// Static, so only one tree editor exists at a time; openFile and close dispose of it before
    /// the next model is loaded.
    /// </summary>
    public static FORM_EditDMod FormEdtDMod;
    /// <summary>
    /// Filled by reference through m_DModGUI.loadBaseDModTable and handed to the comparison.
    /// </summary>
    private Dictionary<CsDMod.dataModel.CMPKey, CsDMod.dataModel.CMPDescr> m_DictBaseDMod;
    /// <summary>
    /// Created on the first dictionary open and reused for later ones.
    /// </summary>
    private FORM_DlgDictionary m_FormDlgDictionary;
    /// <summary>
    /// Receives the form's key events and calls SetFunction through the SetRnDEnabledCall delegate
    /// when its key sequence completes.
    /// </summary>
    private Helper.KeyStroke ks;

    public delegate void SetRnDEnabledCall(bool set);

    /// <summary>
    /// Only enCulture makes saveProgramSettings write anything; enNone stores nothing.
    /// </summary>
    public enum TenProgramSettingsType
    {
      enNone = 0,
      enCulture = 1
    };

    /// <summary>
    /// A negative value is stored as 0, so decrementing below zero stays at zero, e.g. setting -1
    /// leaves the count at 0.
    /// </summary>
    public static int iUnstoredChanges
    {
      get { return m_iUnstoredChanges; }
      set
      {
        if (value < 0)
        {
          m_iUnstoredChanges = 0;
        }
        else
        {
          m_iUnstoredChanges = value;
        }
      }
    }

    public static bool bDialogueToClose
    {
      get { return m_bDialogueToClose; }
      set { m_bDialogueToClose = value; }
    }

    /// <summary>
    /// Given to FORM_EditDMod as a delegate so the editor can drive both status icons. (false,
    /// true) adds only the item icon; any call with bDModChanged true drops the item icon and shows
    /// the file icon, so (true, true) ends with the file icon only; (false, false) clears both and
    /// resets bDModIsEdited.
    /// </summary>
    private void setStatusBarChangeInfo(Boolean bDModChanged, Boolean bItemChanged)
    {
      if (bItemChanged == true)
      {
        addItemChangedToStatusBar();
      }
      if (bDModChanged == true)
      {
        removeItemChangedFromStatusBar();
        addDModChangedToStatusBar();
      }

      if ((bItemChanged == false) && (bDModChanged == false))
      {
        removeItemChangedFromStatusBar();
        removeDModChangedFromStatusBar();
      }
    }

    private const bool cbIgnoreCase = true;

    public void addItemChangedToStatusBar()
    {
      assignStatusBarSymbol(this.tsItemEdited, P30DMEdt.Pencil_ico);


    }

    /// <summary>
    /// Setting bDModIsEdited makes open, close, drop and exit ask before discarding the model.
    /// </summary>
    public void addDModChangedToStatusBar()
    {
      assignStatusBarSymbol(this.tsFileEdited, P30DMEdt.DocumentEdited03_ico);
      bDModIsEdited = true;

    }

    /// <summary>
    /// Clearing uses a blank icon instead of removing the image.
    /// </summary>
    public void removeItemChangedFromStatusBar()
    {
      assignStatusBarSymbol(this.tsItemEdited, P30DMEdt.empty_48x48_ico);
    }

    /// <summary>
    /// Also resets bDModIsEdited, so no discard prompt follows unless iUnstoredChanges is non-zero.
    /// </summary>
    public void removeDModChangedFromStatusBar()
    {
      assignStatusBarSymbol(this.tsFileEdited, P30DMEdt.empty_48x48_ico);
      bDModIsEdited = false;
    }

    /// <summary>
    /// Scales an icon to fit the label height, shrinking only. Example: label height 24 and a 48x48
    /// icon give Scale 0.5 and a 24x24 image; a label taller than the icon keeps the icon's own
    /// size.
    /// </summary>
    public void assignStatusBarSymbol(ToolStripStatusLabel _StatusBar, System.Drawing.Icon _icon)
    {
      int imgSize = _StatusBar.Size.Height;
      Icon ico = _icon;
      float Scale = (float)imgSize / ico.Height;
      System.Drawing.Size iS = new System.Drawing.Size(ico.Width, ico.Height);
      if (Scale < 1.0F)
      {
        iS.Height = (int)(ico.Height * Scale);
        iS.Width = (int)(ico.Height * Scale); // square!
      }
      // Icon(ico, iS) takes the icon entry nearest that size, and the thumbnail call then renders
      // the bitmap at exactly iS.
      Image img = new Icon(ico, iS).ToBitmap().GetThumbnailImage(iS.Width, iS.Height, null, System.IntPtr.Zero);
      _StatusBar.Image = img;
    }

    /// <summary>
    /// user32 imports used by FindAndMoveMsgBox to find a top-level window by its title, read its
    /// rectangle and move it.
    /// </summary>
    [DllImport("user32.dll")]
    private static extern IntPtr FindWindow(IntPtr classname, string title);

    [DllImport("user32.dll")]
    private static extern void MoveWindow(IntPtr hwnd, int X, int Y, int nWidth, int nHeight, bool rePaint);

    [DllImport("user32.dll")]
    static extern bool GetWindowRect(IntPtr hwnd, out System.Drawing.Rectangle rect);



    /// <summary>
    /// Both cultures are forced to en-GB before InitializeComponent so the designer resources load
    /// in English; the saved or command-line language is applied later in Load and Shown.
    /// File-dependent Edit items stay disabled until a model opens.
    /// </summary>
    public FORM_Main()
    {
      System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-GB");
      System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("en-GB");
      InitializeComponent();
      EnableToolItem(false);
      SetRnDEnabledCall scall = new SetRnDEnabledCall(SetFunction);
      //All fast keys are the same as in CRnDSupport (g,{,1,2,3,5,b,},G)
      ks = new Helper.KeyStroke(true, scall);
      // Lets the form see key presses before the focused child control does, so the keystroke
      // handlers receive them.
      KeyPreview = true;
    }

    /// <summary>
    /// Callback through which FormGuidelines reports the user's choice into accepted.
    /// </summary>
    private void SetAccepted(bool ok)
    {
      accepted = ok;
    }

    /// <summary>
    /// Starts false and keeps its last value, so CheckGuidelines returns false unless the dialog
    /// reported acceptance.
    /// </summary>
    private bool accepted;

    /// <summary>
    /// Guideline.
    /// </summary>
    private bool CheckGuidelines(string text)
    {
      // Shows the guidelines modally and returns what the dialog reported through SetAccepted; if
      // ShowDialog throws, the error text is shown, the form is enabled again and the last value
      // of accepted is returned.
      FormGuidelines formGuidelines = new FormGuidelines(new FormGuidelines.SetAcceptedDelegate(SetAccepted), text, this);
      try
      {
        formGuidelines.ShowDialog();
      }
      catch (Exception ex)
      {
        DisplayMessage(ex.Message + " " + ex.StackTrace, "");
        Enabled = true;
      }

      return accepted;
    }

    /// <summary>
    /// Open D-MOD file
    /// </summary>
    private void openToolStripMenuItem1_Click(object sender, EventArgs e)
    {
      // Checks run in this order: another dialog is open, then unsaved changes need confirmation,
      // then the file picker. Any refusal returns before the picker appears.
      if(bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        return;
      }

      if ((iUnstoredChanges != 0) || (bDModIsEdited == true))
      {
        // Es gibt ungespeicherte Ă¤nderungen
        if (QueryAbortMessage(LocRM.GetString("MSGShallUnstoredChangesSkipped"), LocRM.GetString("DLGMainTitle")) != DialogResult.OK) // Es gibt ungespeicherte Ă¤nderungen... Abbrechen?
        {
          return;
        }
      }

      openFileDialog1.Title = LocRM.GetString("DLGOpenFileDlgTitle");     // "Select file to open"
      // The first filter entry lists only names matching g?x?????.6?? or g?x?????.5??, that is a g
      // first, an x third and an eight-character stem; the second lists all files.
      openFileDialog1.Filter = LocRM.GetString("DLGDataModel") +
          " (g*.6??, g*.5??)|g?x?????.6??;g?x?????.5??|" + LocRM.GetString("DLGallFiles") + "|*.*";

      openFileDialog1.DefaultExt = "";
      openFileDialog1.FilterIndex = 1;
      // Clearing FileName first means a cancelled picker leaves it empty, so the check below opens
      // nothing.
      openFileDialog1.FileName = "";

      openFileDialog1.ShowDialog();

      if (openFileDialog1.FileName != "")
      {
        string strCurrentFile = openFileDialog1.FileName.ToString();

        // Wait cursor shows while openFile runs synchronously on the UI thread.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
        openFile(strCurrentFile);
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
      }
    }

    /// <summary>
    /// Shared by the Open menu and drag and drop. Success needs return 0 and a non-empty
    /// strDataModel; otherwise the branches are tested in order, so an empty strDataModel reports
    /// "not found" even for codes -4, -6 or -7. Example: iRet -6 with a name set gives the
    /// invalid-file message, and a positive iRet falls to the last branch with a "--" prefix.
    /// </summary>
    private void openFile(string strCurrentFile)
    {
      m_DModGUI.setDModFile(strCurrentFile);
      m_DModGUI.AllowFreeDModName();
      int iRet = m_DModGUI.openDModFile();

      if ((!string.IsNullOrEmpty(m_DModGUI.strDataModel)) &&
          (iRet == 0))
      {
        // The previous tree editor is closed and disposed so editDataModelToolStripMenuItem_Click
        // below can build a new one for this file.
        if (FormEdtDMod != null)
        {
          FormEdtDMod.Close();
          FormEdtDMod.Dispose();
          FormEdtDMod = null;
        }
        DisplayFileNameInStatusBar(m_DModGUI.strDataModel);

        // Clears the external save-path request so the next save uses the dialogs unless CDModGUI
        // raises it again.
        m_DModGUI.clearExternalRequestForSavingSpec();
        // Reuses the menu handler with null arguments; it shows the tree editor unless m_DModGUI
        // reports the form as already initialized.
        editDataModelToolStripMenuItem_Click(null, null);
        EnableToolItem(true);

      }
      else if ((iRet < 0) && (string.IsNullOrEmpty(strCurrentFile))) // current DMod file must not be null
      {
        QueryAbortMessage(LocRM.GetString("MSGNotDataModelDefined"), LocRM.GetString("MSGError"));   // Please select the Data Model to be loaded
      }
      else if (string.IsNullOrEmpty(m_DModGUI.strDataModel))
      {
        DisplayMessage(LocRM.GetString("MSGDModFileNotFound") + ":\n" + strCurrentFile, LocRM.GetString("MSGError")); // Datei nicht gefunden
      }
      else if (iRet == -4)
      {
        DisplayMessage(LocRM.GetString("MSGNotAValidDModName"), LocRM.GetString("MSGError")); // D-Mod nicht geoeffnet
      }
      else if (iRet == -6)
      {
        DisplayMessage(LocRM.GetString("MSGNotAValidDModFile"), LocRM.GetString("MSGError")); // D-Mod nicht geoeffnet
      }
      else if (iRet == -7)
      {
        DisplayMessage(strCurrentFile + ":\n" + LocRM.GetString("MSGNotSupported"), LocRM.GetString("MSGInfo"));
      }
      else if ((iRet < 0))
      {
        DisplayMessage(LocRM.GetString("MSGDModNotLoaded"), LocRM.GetString("MSGError")); // D-Mod nicht geoeffnet
      }
      else
      {
        DisplayMessage("--" + LocRM.GetString("MSGDModNotLoaded"), LocRM.GetString("MSGError")); // D-Mod nicht geoeffnet x
      }
    }


    /// <summary>
    /// Toggles only the four Edit items that need a loaded model; the dictionary items stay enabled
    /// at all times.
    /// </summary>
    private void EnableToolItem(bool en)
    {
      tsmiCompareDataModels.Enabled = en;
      tsmiCyberSecurityAssigments.Enabled = en;
      tsmiEditDataModel.Enabled = en;
      tsmiEditFUNINF.Enabled = en;
    }

    /// <summary>
    /// Save As
    /// </summary>
    private void saveAsToolStripMenuItem1_Click(object sender, System.EventArgs e)
    {
      bool saveAs = true;

      SaveGfile(saveAs);
    }

    private void saveToolStripMenuItem1_Click(object sender, System.EventArgs e)
    {
      bool saveAs = false;

      SaveGfile(saveAs);
    }

    /// <summary>
    /// Shared by Save and Save As. Only iUnstoredChanges triggers a prompt here, not bDModIsEdited,
    /// because a file-level edit is what the save itself clears.
    /// </summary>
    private void SaveGfile(bool saveAs)
    {
      if (bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        return;
      }
      if (iUnstoredChanges != 0)
      {
        // Es gibt ungespeicherte Ă¤nderungen
        if (QueryAbortMessage(LocRM.GetString("MSGThereAreUnstoredChanges"), LocRM.GetString("DLGMainTitle")) != DialogResult.OK) // es gibt ungespeicherte Ă¤nderungen... Abbrechen?
        {
          return;
        }
      }

      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }

      saveFileDialog1.Title = LocRM.GetString("DLGsaveUsrDefDMod");
      saveFileDialog1.RestoreDirectory = true;
      // The dialog is preset to the loaded file spec, and strInDir is its folder, used as the
      // start folder of both dialogs.
      saveFileDialog1.FileName = m_DModGUI.getDModSpec();
      string strInDir = Path.GetDirectoryName(m_DModGUI.getDModSpec());
      string _strInitialDirectory = saveFileDialog1.InitialDirectory;
      DialogResult Result = DialogResult.None;
      // When CDModGUI asks to save to its own spec, confirming with OK skips both dialogs and
      // writes straight to that preset path.
      if (m_DModGUI.ExternalRequestForSavingSpec)
      {
        Result = QueryAbortMessage(LocRM.GetString("MSGExternalRequestForSavingSpec") +
            "\n" + saveFileDialog1.FileName, LocRM.GetString("MSGInfo"));
      }

      string strOutFile = saveFileDialog1.FileName;
      // Without that confirmation, Save picks only a folder and builds the name from strOutName
      // plus strOutExt, e.g. "D:\models" with "abc" and ".612" gives "D:\models\abc.612"; Save As
      // lets the user pick the full path.
      if (Result != DialogResult.OK)
      {
        if (!saveAs)
        {
          folderBrowserDialog1 = new FolderBrowserDialog();
          folderBrowserDialog1.Description = LocRM.GetString("DLGsaveUsrDefDMod");// "Save data model in..."
          folderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop;

          // Path.GetDirectoryName returns null for a root or null path, so those cases and folders
          // that no longer exist fall back to defaultPath.
          if (strInDir != null && Directory.Exists(strInDir))
          {
            folderBrowserDialog1.SelectedPath = strInDir;
          }
          else
          {
            folderBrowserDialog1.SelectedPath = defaultPath;
          }

          Result = folderBrowserDialog1.ShowDialog();

          if (Result == DialogResult.OK)
          {
            strOutFile = Path.Combine(folderBrowserDialog1.SelectedPath, m_DModGUI.strOutName + m_DModGUI.strOutExt);
            saveFileDialog1.FileName = strOutFile;
          }
        }
        else
        {
          saveFileDialog1.Filter = LocRM.GetString("DLGDataModel") +
              " (*.6??, *.5??)|*.6??;*.5??|FennoZa S1 Studio (*.mtd)|*.mtd|" +
              LocRM.GetString("DLGallFiles") + "|*.*";
          saveFileDialog1.RestoreDirectory = true;
          saveFileDialog1.InitialDirectory = strInDir;

          Result = saveFileDialog1.ShowDialog();
          // Restores the earlier InitialDirectory so later uses of the shared dialog don't inherit
          // this folder.
          saveFileDialog1.InitialDirectory = _strInitialDirectory;

          strOutFile = saveFileDialog1.FileName;
        }
      }
      // Writing needs OK from the chosen dialog and then OK from the saving disclaimer; a negative
      // return from saveDModFile counts as a failed write.
      if (Result == DialogResult.OK)
      {
        if (!checkDModToBeSaved(strOutFile))
        {
          return;
        }

        if (m_DModGUI.saveDModFile(strOutFile) < 0)
        {
          DisplayMessage(LocRM.GetString("MSGDModNotSaved") + ":\n" + strOutFile, LocRM.GetString("MSGError")); // D-Mod nicht gespeichert
          return;
        }
        else
        {
          // After a good write the file-changed icon and flag are cleared and the status bar shows
          // the new path.
          removeDModChangedFromStatusBar();
          bDModIsEdited = false;
          DisplayFileNameInStatusBar(strOutFile);
        }
      }
    }

    /// <summary>
    /// Writes "&lt;localized loaded label&gt;: &lt;path&gt;"; RefreshFileNameTooltip depends on
    /// this ": " separator.
    /// </summary>
    public void DisplayFileNameInStatusBar(string strDataModel)
    {
      this.toolStripStatusLabel2.Text = LocRM.GetString("DLGloaded") + ": " + strDataModel;
    }
    /// <summary>
    /// Swaps the label prefix for the current language and keeps the path. Example: "Loaded:
    /// C:\a.612" has ": " at index 6, so t is "C:\a.612"; a path's "C:\" never matches because no
    /// space follows the colon. An empty label or a missing separator leaves the text as it is.
    /// </summary>
    public void RefreshFileNameTooltip()
    {
      int position = toolStripStatusLabel2.Text.IndexOf(": ");
      if (position <= 0)
      {
        return;
      }
      string t = toolStripStatusLabel2.Text.Substring(position + 2, toolStripStatusLabel2.Text.Length - position - 2);
      this.toolStripStatusLabel2.Text = LocRM.GetString("DLGloaded") + ": " + t;
    }

    /// <summary>
    /// Closing with unsaved changes asks first; Cancel keeps the window open.
    /// </summary>
    private void exitToolStripMenuItem1_Click(object sender, EventArgs e)
    {
      if (iUnstoredChanges != 0 || bDModIsEdited == true)
      {
        if (QueryAbortMessage(LocRM.GetString("MSGShallUnstoredChangesSkipped"), LocRM.GetString("DLGMainTitle")) != DialogResult.OK) // es gibt ungespeicherte Ă¤nderungen... Abbrechen?
        {
          return;
        }
      }
      this.Close();
    }

    /// <summary>
    /// Closing is always cancelled while another dialog is open; otherwise it goes ahead unless
    /// there are unsaved changes and the user does not answer OK.
    /// </summary>
    private void FORM_Main_FormClosing(object sender, FormClosingEventArgs e)
    {
      if (bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        e.Cancel = true;
      }
      else
      {
        if (iUnstoredChanges != 0 || bDModIsEdited == true)
        {
          if (QueryAbortMessage(LocRM.GetString("MSGShallUnstoredChangesSkipped"), LocRM.GetString("DLGMainTitle")) != DialogResult.OK) // es gibt ungespeicherte Ă¤nderungen... Abbrechen?
          {
            e.Cancel = true;
          }
          else
          {
            e.Cancel = false;
          }
        }
      }
    }


    /// <summary>
    /// Starts a background thread that polls FindWindow for a top-level window whose title matches
    /// exactly and then moves it to (x, y). Callers start it before MessageBox.Show because Show
    /// blocks until the box is dismissed; the thread keeps polling until such a window exists.
    /// </summary>
    private void FindAndMoveMsgBox(int x, int y, Boolean repaint, string title)
    {
      System.Threading.Thread t = new System.Threading.Thread(() =>
      {
        IntPtr hwnd = IntPtr.Zero;
        IntPtr msgBoxH;

        do
        {
          msgBoxH = FindWindow(IntPtr.Zero, title);
          hwnd = msgBoxH;

        } while (msgBoxH == IntPtr.Zero);

        System.Drawing.Rectangle mbRect;
        GetWindowRect(hwnd, out mbRect);
        // GetWindowRect fills a RECT of left, top, right and bottom, so Rectangle's Width and
        // Height fields hold right and bottom; subtracting X and Y gives the real size, e.g. left
        // 100 and right 500 give a width of 400.
        MoveWindow(hwnd, x, y, mbRect.Width - mbRect.X, mbRect.Height - mbRect.Y, repaint);
        return;
      });
      t.Start();

    }


    /// <summary>
    /// The category is both the box title and the key for the icon, matched against the localized
    /// error, info and attention strings; any other title gets a warning icon.
    /// </summary>
    private void DisplayMessage(string strMsg, string strCategory)
    {
      System.Windows.Forms.MessageBoxIcon myIcon = System.Windows.Forms.MessageBoxIcon.Warning;
      if (strCategory == LocRM.GetString("MSGError")) // "FEHLER!"
      {
        myIcon = System.Windows.Forms.MessageBoxIcon.Error;
      }
      else if (strCategory == LocRM.GetString("MSGInfo")) // Info
      {
        myIcon = System.Windows.Forms.MessageBoxIcon.Information;
      }
      else if (strCategory == LocRM.GetString("MSGAttention")) // Achtung!
      {
        myIcon = System.Windows.Forms.MessageBoxIcon.Warning;
      }
      else
      {
        myIcon = System.Windows.Forms.MessageBoxIcon.Warning;
      }

      // Centres a box of about 400x150 on the form, e.g. form at (100, 50) sized 1000x700 gives x
      // = 100 + 300 = 400 and y = 50 + 275 = 325.
      int x = Location.X + (Width - 400) / 2;
      int y = Location.Y + (Height - 150) / 2;
      FindAndMoveMsgBox(x, y, true, strCategory);

      MessageBox.Show(strMsg, strCategory,
          MessageBoxButtons.OK, myIcon);
    }

    /// <summary>
    /// Same title, icon and placement rules as DisplayMessage, but with OK and Cancel; callers
    /// treat any answer other than OK as abort.
    /// </summary>
    private System.Windows.Forms.DialogResult QueryAbortMessage(string strMsg, string strCategory)
    {
      System.Windows.Forms.MessageBoxIcon myIcon = System.Windows.Forms.MessageBoxIcon.Warning;
      if (strCategory == LocRM.GetString("MSGError")) // "FEHLER!"
      {
        myIcon = System.Windows.Forms.MessageBoxIcon.Error;
      }
      else if (strCategory == LocRM.GetString("MSGInfo")) // "Info"
      {
        myIcon = System.Windows.Forms.MessageBoxIcon.Information;
      }
      else
      {
        myIcon = System.Windows.Forms.MessageBoxIcon.Warning;
      }

      int x = Location.X + (this.Width - 400) / 2;
      int y = Location.Y + (this.Height - 150) / 2;
      FindAndMoveMsgBox(x, y, true, strCategory);
      return (MessageBox.Show(strMsg, strCategory,
          MessageBoxButtons.OKCancel, myIcon));
    }


    /// <summary>
    /// Passes the target file name, without path and in lower case, along with the model's version,
    /// device and regional-language data to the saving disclaimer; returns true only when that
    /// dialog ends with OK.
    /// </summary>
    public bool checkDModToBeSaved(string _strDModFileName)
    {
      string strDModFileNameNoPath = Path.GetFileName(_strDModFileName);
      strDModFileNameNoPath = strDModFileNameNoPath.ToLower();

      string strDModSpecDat = m_DModGUI.getDModSpecRegular();
      string strDModVer = m_DModGUI.getDModVersion();
      string strDevice = m_DModGUI.getDeviceType();
      string strRgnLngName = m_DModGUI.getRgnlLngName();
      string strRgnLngCode = m_DModGUI.getRgnlLngCode();
      string strRgnLngFileID = m_DModGUI.getRgnlLngFileID();

      FORM_SavingDisclaimer formSavingDisclaimer =
          new FORM_SavingDisclaimer(strDModVer, strDevice, strRgnLngName, strRgnLngCode,
          strRgnLngFileID, strDModSpecDat, strDModFileNameNoPath, this);
      formSavingDisclaimer.ShowDialog();

      return (formSavingDisclaimer.getResult() == DialogResult.OK);
    }

    /// <summary>
    /// Each language handler runs the same three steps: tick the menu entry, apply the culture to
    /// this form and store it, then repaint open child windows.
    /// </summary>
    private void englishToolStripMenuItem1_Click(object sender, System.EventArgs e)
    {
      string strCulture = "en-GB";
      ChangeCultureMenu(strCulture);
      ChangeCulture(this, strCulture);
      UpdateForms();
    }

    private void frenchToolStripMenuItem1_Click(object sender, System.EventArgs e)
    {
      string strCulture = "fr-FR";
      ChangeCultureMenu(strCulture);
      ChangeCulture(this, strCulture);
      UpdateForms();
    }

    private void germanToolStripMenuItem1_Click(object sender, System.EventArgs e)
    {
      string strCulture = "de-DE";
      ChangeCultureMenu(strCulture);
      ChangeCulture(this, strCulture);
      UpdateForms();
    }

    private void spanishToolStripMenuItem1_Click(object sender, System.EventArgs e)
    {
      string strCulture = "es-ES";
      ChangeCultureMenu(strCulture);
      ChangeCulture(this, strCulture);
      UpdateForms();
    }

    private void polishToolStripMenuItem_Click(object sender, System.EventArgs e)
    {
      string strCulture = "pl-PL";
      ChangeCultureMenu(strCulture);
      ChangeCulture(this, strCulture);
      UpdateForms();
    }

    private void russianToolStripMenuItem_Click(object sender, System.EventArgs e)
    {
      string strCulture = "ru-RU";
      ChangeCultureMenu(strCulture);
      ChangeCulture(this, strCulture);
      UpdateForms();
    }

    /// <summary>
    /// Clears all six ticks and sets the one for the code; any unknown code ticks English, but this
    /// method never changes the culture itself.
    /// </summary>
    private void ChangeCultureMenu(string strCulture)
    {
      englishToolStripMenuItem1.Checked = false;
      frenchToolStripMenuItem1.Checked = false;
      germanToolStripMenuItem1.Checked = false;
      spanishToolStripMenuItem1.Checked = false;
      polishToolStripMenuItem.Checked = false;
      russianToolStripMenuItem.Checked = false;


      if (strCulture == "en-GB")
      {
        englishToolStripMenuItem1.Checked = true;
      }
      else if (strCulture == "de-DE")
      {
        germanToolStripMenuItem1.Checked = true;
      }
      else if (strCulture == "fr-FR")
      {
        frenchToolStripMenuItem1.Checked = true;
      }
      else if (strCulture == "es-ES")
      {
        spanishToolStripMenuItem1.Checked = true;
      }
      else if (strCulture == "pl-PL")
      {
        polishToolStripMenuItem.Checked = true;
      }
      else if (strCulture == "ru-RU")
      {
        russianToolStripMenuItem.Checked = true;
      }

      else
      {
        englishToolStripMenuItem1.Checked = true;
      }
    }

    /// <summary>
    /// Sets only CurrentUICulture, then reapplies this form type's resources to every control and
    /// finally to the form's own "$this" entry. A null form, or any exception such as an unknown
    /// culture code, returns before the code is stored in the registry and in m_DModGUI.strCulture.
    /// </summary>
    public void ChangeCulture(System.Windows.Forms.Form frm, string cultureCode)
    {
      if (frm == null)
      {
        return;
      }

      try
      {
        System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.GetCultureInfo(cultureCode);
        System.Threading.Thread.CurrentThread.CurrentUICulture = culture;
        System.ComponentModel.ComponentResourceManager res = new System.ComponentModel.ComponentResourceManager(frm.GetType());
        ApplyResourceToControl(res, frm, culture);
        res.ApplyResources(frm, "$this", culture);


        //jedes mal wird neues ZeichenString ergänzt. also einmal wahrscheinlich reicht
        if (frm.Name == "FORM_Main" && !frm.Text.Contains(frm.ProductVersion))
        {
          // "$this" may reset Text to the resource title, so " V" plus the product version is
          // appended only when the title doesn't already contain it.
          frm.Text += "  V" + frm.ProductVersion;
        }

        // Refresh File Tooltip in Menu
        RefreshFileNameTooltip();
      }
      catch
      {
        return;
      }


      // Stored only after the resources were applied without error, so a failed switch never
      // reaches the registry.
      CRegKey tmpRegKey = new CRegKey();
      tmpRegKey.Write("Language", cultureCode);


      m_DModGUI.strCulture = cultureCode;
    }

    /// <summary>
    /// Repaints whichever child windows are open, skipping null ones, so they redraw after a
    /// language change.
    /// </summary>
    private void UpdateForms()
    {
      if (FormEdtDMod != null)
      {
        FormEdtDMod.Refresh();
        FormEdtDMod.Update();
      }

      if (FormCyberSecAssigments != null)
      {
        FormCyberSecAssigments.Update();
        FormCyberSecAssigments.Refresh();
      }

      if (FormFUNINF != null)
      {
        FormFUNINF.Update();
        FormFUNINF.Refresh();
      }

    }


    /// <summary>
    /// Runs in Load before the command line is read, so a culture argument can override the stored
    /// one. At that point m_ParentForm is null, so ChangeCulture returns at once; only the menu
    /// tick and strCulture are set here, and Shown applies the culture to the controls.
    /// </summary>
    public void readLastProgramSettings()
    {
      CRegKey tmpRegKey = new CRegKey();

      string strLastCulture = tmpRegKey.Read("Language");

      if (string.IsNullOrEmpty(strLastCulture))
      {
        return;
      }

      ChangeCultureMenu(strLastCulture);
      ChangeCulture(m_ParentForm, strLastCulture);

      if (m_DModGUI != null)
      {
        m_DModGUI.strCulture = strLastCulture;
      }

    }

    /// <summary>
    /// Writes the value under "Language" only for enCulture.
    /// </summary>
    public void saveProgramSettings(TenProgramSettingsType _SettingsType, string _settings)
    {
      CRegKey tmpRegKey = new CRegKey();
      if (_SettingsType == TenProgramSettingsType.enCulture)
      {
        tmpRegKey.Write("Language", _settings);
      }
      tmpRegKey = null;
    }

    /// <summary>Applies language resources to a control and all its child controls</summary>
    private static void ApplyResourceToControl(ComponentResourceManager res, Control control, System.Globalization.CultureInfo lang)
    {
      if (control.GetType() == typeof(System.Windows.Forms.MenuStrip))
      {
        MenuStrip menu = (MenuStrip)control;
        ApplyResourceToToolStripItemCollection(menu.Items, res, lang);
      }

      foreach (Control child in control.Controls)
      {
        ApplyResourceToControl(res, child, lang);
        res.ApplyResources(child, child.Name, lang);
      }
      res.ApplyResources(control, control.Name, lang);
    }

    /// <summary>Applies language resources to a toolbar, menu, etc</summary>
    static void ApplyResourceToToolStripItemCollection(ToolStripItemCollection col, ComponentResourceManager res, System.Globalization.CultureInfo lang)
    {
      for (int i = 0; i < col.Count; i++)
      {
        ToolStripMenuItem item = col[i] as ToolStripMenuItem;
        if (item.GetType() == typeof(System.Windows.Forms.ToolStripMenuItem))
        {
          ApplyResourceToToolStripItemCollection(((ToolStripMenuItem)item).DropDownItems, res, lang);
        }
        res.ApplyResources(item, item.Name, lang);
      }
    }

    /// <summary>
    /// Order matters: create m_DModGUI, read the stored language, let checkCommandLine override it,
    /// then set both thread cultures and store the result. An invalid culture string makes the
    /// CultureInfo constructor throw, and clearCulture drops it without storing.
    /// </summary>
    private void FORM_Main_Load(object sender, System.EventArgs e)
    {
      m_PrgmArgs = Environment.GetCommandLineArgs();

      m_DModGUI = new CDModGUI();

      readLastProgramSettings();

      m_DModGUI.checkCommandLine(m_PrgmArgs);
      if (!string.IsNullOrEmpty(m_DModGUI.strCulture))
      {
        try
        {
          System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(m_DModGUI.strCulture);
          System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(m_DModGUI.strCulture);

          saveProgramSettings(TenProgramSettingsType.enCulture, m_DModGUI.strCulture);
        }
        catch (Exception)
        {
          m_DModGUI.clearCulture();
        }
      }

      // A model named on the command line enables the Edit items before the file is actually
      // opened in Shown.
      if (!string.IsNullOrEmpty(m_DModGUI.strDataModel))
      {
        EnableToolItem(true);
      }
      this.toolStripStatusLabel2.Text = "";

      // Clears the menu's ImageList, so only the Image set on each item is shown.
      this.menuStrip1.ImageList = null;
    }

    /// <summary>
    /// Runs once the window is visible: applies the culture to controls and menu, adds the version
    /// to the title, handles the development login, shows the guidelines, then opens any file given
    /// on the command line.
    /// </summary>
    private void FORM_Main_Shown(object sender, EventArgs e)
    {
      if (!string.IsNullOrEmpty(m_DModGUI.strCulture))
      {
        try
        {
          System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(m_DModGUI.strCulture);
          System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(m_DModGUI.strCulture);
          ChangeCulture(this, m_DModGUI.strCulture);
          ChangeCultureMenu(m_DModGUI.strCulture);
        }
        catch (Exception)
        {
          m_DModGUI.clearCulture();
        }
      }

      //jedes mal wird neues ZeichenString ergänzt. also einmal wahrscheinlich reicht
      if (!this.Text.Contains(this.ProductVersion))
      {
        string strMainTitle = this.Text + "  V" + this.ProductVersion;
        this.Text = strMainTitle;
      }

      // The Development menu is enabled and shown only when the login dialog returns OK; otherwise
      // the support flag is turned off.
      if (m_DModGUI.bDevelopmentSupport)
      {
        m_RnDSupport = new CRnDSupport(m_DModGUI.getDModLink());
        DialogResult dialog = m_RnDSupport.Login(this);
        menuStrip1.Items[developmentToolStripMenuItem.Name].Enabled = (dialog == System.Windows.Forms.DialogResult.OK);
        menuStrip1.Items[developmentToolStripMenuItem.Name].Visible = (dialog == System.Windows.Forms.DialogResult.OK);
        if (dialog != System.Windows.Forms.DialogResult.OK)
        {
          m_DModGUI.bDevelopmentSupport = false;
        }
        else
        {
          m_bShowRnDSupport = (dialog == System.Windows.Forms.DialogResult.OK);
          m_DModGUI.setRnDSupport(m_bShowRnDSupport);
        }
      }
      else
      {
        menuStrip1.Items[developmentToolStripMenuItem.Name].Enabled = false;
        menuStrip1.Items[developmentToolStripMenuItem.Name].Visible = false;
      }

      // Guideline
      if (!menuStrip1.Items[developmentToolStripMenuItem.Name].Visible)
      {
        if (!CheckGuidelines(""))
        {
          Close();
          return;
        }
      }

      // Opens without setDModFile, unlike openFile, so it relies on the file state
      // checkCommandLine stored. A name that checkCommandLine marked invalid is reported and
      // nothing opens.
      if (m_PrgmArgs.Length > 1)
      {
        if (!string.IsNullOrEmpty(m_DModGUI.strInvalidFileName))
        {
          DisplayMessage(LocRM.GetString("MSGDModFileNotFound") + ":\n" + m_DModGUI.strInvalidFileName,
              LocRM.GetString("DLGMainTitle")); // Argument .g?x?.?????.S... nicht gefunden  oder nicht lesbar
          return;
        }
        else if (string.IsNullOrEmpty(m_DModGUI.strDataModel))
        {
          return;
        }
        int iRet = -1;
        m_DModGUI.AllowFreeDModName();
        iRet = m_DModGUI.openDModFile();

        // The error branches are ordered differently from openFile: here -4 reports the named file
        // as not found and clears the status label.
        if ((iRet == 0) &&
            (!string.IsNullOrEmpty(m_DModGUI.strDataModel)))
        {
          DisplayFileNameInStatusBar(m_DModGUI.strDataModel);
          editDataModelToolStripMenuItem_Click(null, null);
        }
        else if (iRet == -4)
        {
          DisplayMessage(LocRM.GetString("MSGDModFileNotFound") + ":\n" + m_DModGUI.strDataModel,
              LocRM.GetString("DLGMainTitle")); // Argument .g?x?.?????.S... nicht gefunden  oder nicht lesbar
          this.toolStripStatusLabel2.Text = "";
        }
        else if ((iRet < 0) && (string.IsNullOrEmpty(m_DModGUI.strDataModel)))
        {
          DisplayMessage(LocRM.GetString("MSGNotDataModelDefined"), LocRM.GetString("MSGError")); // Bitte das zu öffnende Datenmodell auswählen
        }
        else if (string.IsNullOrEmpty(m_DModGUI.strDataModel))
        {
          DisplayMessage(LocRM.GetString("MSGDModFileNotFound") + ":\n" + m_DModGUI.strDataModel, LocRM.GetString("MSGError")); // Datei nicht gefunden
        }
        else if (iRet == -6)
        {
          DisplayMessage(LocRM.GetString("MSGNotAValidDModFile"), LocRM.GetString("MSGError")); // D-Mod nicht geoeffnet
        }
        else if (iRet == -7)
        {
          DisplayMessage(m_DModGUI.strDataModel + ":\n" + LocRM.GetString("MSGNotSupported"), LocRM.GetString("MSGInfo"));
        }
        else if ((iRet < 0))
        {
          DisplayMessage(LocRM.GetString("MSGDModNotLoaded"), LocRM.GetString("MSGError")); // D-Mod nicht geoeffnet
        }
        else
        {
          DisplayMessage("--" + LocRM.GetString("MSGDModNotLoaded"), LocRM.GetString("MSGError")); // D-Mod nicht geoeffnet x
        }


      }

      //All fast keys are the same as in CRnDSupport (g,{,1,2,3,5,b,},G)
      SetRnDEnabledCall scall = new SetRnDEnabledCall(SetFunction);
      // Replaces the helper built in the constructor, so key sequences start fresh after Shown.
      ks = new Helper.KeyStroke(true, scall);
    }

    /// <summary>
    /// Uses the login state stored in Shown and the complete-support flag from m_DModGUI.
    /// </summary>
    public int showCyberSecurityTables(System.Windows.Forms.Form _f, CsDMod.dataModel _DMod)
    {
      return showCyberSecurityTables(_f, _DMod, m_bShowRnDSupport, m_DModGUI.ShowRnDSupportComplete);
    }

    /// <summary>
    /// Returns 0 when refused because another dialog is open, and -1 when the model is null or
    /// getAnzMP reports 0; otherwise stores the model and parent and opens a new maximized child
    /// window on each call.
    /// </summary>
    public int showCyberSecurityTables(System.Windows.Forms.Form _f, CsDMod.dataModel _DMod, bool _bShowRnDSupport, bool _bShowRnDSupportComplete)
    {
      if (bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        return 0;
      }

      if (_DMod == null) { return -1; }
      if (_DMod.getAnzMP() == 0) { return -1; }
      m_DMod = _DMod;
      m_ParentForm = _f;

      FormCyberSecAssigments = new FORM_CyberSecurityAssignments(m_DMod, m_DModGUI, m_ParentForm, "", _bShowRnDSupport, _bShowRnDSupportComplete);
      FormCyberSecAssigments.MdiParent = this;
      FormCyberSecAssigments.WindowState = FormWindowState.Maximized;
      FormCyberSecAssigments.Show();

      return 0;
    }

    public int showFUNINFTables(System.Windows.Forms.Form _f, CsDMod.dataModel _DMod)
    {
      return showFUNINFTables(_f, _DMod, m_bShowRnDSupport);
    }

    /// <summary>
    /// Same rules and return values as showCyberSecurityTables, for the FUNINF tables.
    /// </summary>
    public int showFUNINFTables(System.Windows.Forms.Form _f, CsDMod.dataModel _DMod, bool _bShowRnDSupport)
    {
      if (bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        return 0;
      }

      if (_DMod == null) { return -1; }
      if (_DMod.getAnzMP() == 0) { return -1; }
      m_DMod = _DMod;
      m_ParentForm = _f;

      FormFUNINF = new FORM_EditFUNINF(m_DMod, m_DModGUI, m_ParentForm, "", _bShowRnDSupport);
      FormFUNINF.MdiParent = this;
      FormFUNINF.WindowState = FormWindowState.Maximized;
      FormFUNINF.Show();

      return 0;
    }

    /// <summary>
    /// Needs a loaded model and no other open dialog, and does nothing once m_DModGUI reports the
    /// form as initialized. It registers setStatusBarChangeInfo so the editor can update the status
    /// icons.
    /// </summary>
    private void editDataModelToolStripMenuItem_Click(object sender, System.EventArgs e)
    {
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }

      if (bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        return;
      }

      if (m_DModGUI.IsFormInitialized)
      {
        return;
      }

      FormEdtDMod = new FORM_EditDMod(m_DModGUI.getProturaFontName(), this);
      FormEdtDMod.createDModTree(m_DModGUI);
      FormEdtDMod.setDlgtStatusBarChangeInfo(new FORM_EditDMod.TDLGTsetStatusBarChangeInfo(this.setStatusBarChangeInfo));
      FormEdtDMod.MdiParent = this;
      FormEdtDMod.WindowState = FormWindowState.Maximized;
      FormEdtDMod.Show();
    }

    private void aboutToolStripMenuItem_Click(object sender, System.EventArgs e)
    {
      FORM_About formAbout = new FORM_About(this);
      formAbout.ShowDialog();
    }


    /// <summary>
    /// Needs a completed development login (m_RnDSupport set and Development menu visible) and a
    /// loaded model.
    /// </summary>
    private void printInvisibleTaggedParametersToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (m_RnDSupport == null || menuStrip1.Items[developmentToolStripMenuItem.Name].Visible == false)
      {
        DisplayMessage(LocRM.GetString("MSGAuthorizationRequired"), LocRM.GetString("MSGInfo")); // Authorization required
        return;
      }
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }
      m_RnDSupport.printInvisibleTaggedParameters(this);
    }

    private void informationToolStripMenuItem_Click(object sender, EventArgs e)
    {
      FORM_PrgmInfo formPrgmInfo = new FORM_PrgmInfo(this);
      formPrgmInfo.ShowDialog();
    }

    /// <summary>
    /// Does nothing without a loaded model; with unsaved changes it asks first, then disposes of
    /// the tree editor, clears the status bar and icons and starts again with a fresh CDModGUI.
    /// </summary>
    private void closeToolStripMenuItem_Click(object sender, System.EventArgs e)
    {
      if (bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        return;
      }
      if (m_DModGUI == null)
      {
        return;
      }
      if (!m_DModGUI.IsDModLoaded)
      {
        return;
      }

      if (iUnstoredChanges != 0 || bDModIsEdited == true)
      {
        // Es gibt ungespeicherte Ă¤nderungen
        if (QueryAbortMessage(LocRM.GetString("MSGShallUnstoredChangesSkipped"), LocRM.GetString("DLGMainTitle")) != DialogResult.OK) // es gibt ungespeicherte Ă¤nderungen... Abbrechen?
        {
          return;
        }
      }
      if (FormEdtDMod != null)
      {
        FormEdtDMod.Close();
        FormEdtDMod.Dispose();
        FormEdtDMod = null;
      }
      DisplayFileNameInStatusBar("");
      m_DModGUI = null;

      // Clears both icons and bDModIsEdited; this touches no member of m_DModGUI, so running it
      // between the two assignments is harmless.
      setStatusBarChangeInfo(false, false);

      m_DModGUI = new CDModGUI();
    }

    /// <summary>
    /// Same login and loaded-model rules as the invisible-parameter print.
    /// </summary>
    private void searchParamtersToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (m_RnDSupport == null || menuStrip1.Items[developmentToolStripMenuItem.Name].Visible == false)
      {
        DisplayMessage(LocRM.GetString("MSGAuthorizationRequired"), LocRM.GetString("MSGInfo")); // Authorization required
        return;
      }
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }
      m_RnDSupport.showMPbyAtttributes(this);
    }

    private void CyberSecurityAssigmentsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (m_RnDSupport == null || menuStrip1.Items[developmentToolStripMenuItem.Name].Visible == false)
      {
        DisplayMessage(LocRM.GetString("MSGAuthorizationRequired"), LocRM.GetString("MSGInfo")); // Authorization required
        return;
      }
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }

      // m_RnDSupport is known to be non-null here, so the tables open with support shown.
      showCyberSecurityTables(this, m_DModGUI.getDModLink(), (m_RnDSupport != null), m_DModGUI.ShowRnDSupportComplete);
    }

    private void helpToolStripMenuItem_Click(object sender, EventArgs e)
    {

    }

    /// <summary>
    /// Opens the cyber-security tables using the login state from Shown.
    /// </summary>
    private void EditCyberSecurityAssignmentsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }
      showCyberSecurityTables(this, m_DModGUI.getDModLink(), m_bShowRnDSupport, m_DModGUI.ShowRnDSupportComplete);
    }

    private void EditFUNINF_Click(object sender, EventArgs e)
    {
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }
      showFUNINFTables(this, m_DModGUI.getDModLink(), m_bShowRnDSupport);
    }


    private void developmentToolStripMenuItem_Click(object sender, EventArgs e)
    {

    }

    /// <summary>
    /// Accepts only file drops and shows them as a copy; with AllowDrop set, this lets DragDrop
    /// fire.
    /// </summary>
    private void FORM_Main_DragEnter(object sender, DragEventArgs e)
    {
      if (e.Data.GetDataPresent(DataFormats.FileDrop))
        e.Effect = DragDropEffects.Copy;
      else
        e.Effect = DragDropEffects.None;
    }

    /// <summary>
    /// Only the first dropped file is opened, after the same dialog and unsaved-change checks as
    /// the Open menu.
    /// </summary>
    private void FORM_Main_DragDrop(object sender, DragEventArgs e)
    {
      string[] files = (string[])e.Data.GetData(DataFormats.FileDrop);
      if (files.Length == 0)
      {
        return;
      }
      if (bDialogueToClose)
      {
        DisplayMessage(LocRM.GetString("MSGDialogueToClose"), LocRM.GetString("DLGMainTitle"));  // Another dialogue is open. Action canceled.
        return;
      }

      if ((iUnstoredChanges != 0) || (bDModIsEdited == true))
      {
        // Es gibt ungespeicherte Änderungen
        if (QueryAbortMessage(LocRM.GetString("MSGShallUnstoredChangesSkipped"), LocRM.GetString("DLGMainTitle")) != DialogResult.OK) // Es gibt ungespeicherte Ă¤nderungen... Abbrechen?
        {
          return;
        }
      }

      string file = files[0];
      openFile(file);
    }


    private void renewCheckSumToolStripMenuItem_Click(object sender, EventArgs e)
    {

      openFileDialog1.Title = LocRM.GetString("DLGOpenFileDlgTitle");     // "Select file to open"
      // Unlike the Open filter, this one lists every .6?? and .5?? file, not only names matching
      // the g?x pattern.
      openFileDialog1.Filter = LocRM.GetString("DLGDataModel") + " (*.6??, *.5??)|*.6??;*.5??|"
          + LocRM.GetString("DLGallFiles") + "|*.*";

      openFileDialog1.DefaultExt = "";
      openFileDialog1.FilterIndex = 1;
      openFileDialog1.FileName = "";

      openFileDialog1.ShowDialog();

      if (openFileDialog1.FileName != "")
      {
        string strDataModel = openFileDialog1.FileName.ToString();

        int status = m_DModGUI.renewCheckSum(strDataModel, strDataModel + ".OldCS", strDataModel);
        switch (status)
        {
          case 0:
            DisplayMessage("CheckSum successful substituted. \nOld file: " + strDataModel + ".OldCS\nNewFile: " +
             strDataModel, "Renew Checksum...");
            break;
          case -1:
            DisplayMessage("Rename of target file failed", "Renew Checksum...");
            break;
          case -2:
            DisplayMessage("Renew of CheckSum failed due to a memory error", "Renew Checksum...");
            break;
          case -3:
            DisplayMessage("Renew of CheckSum failed due to a file copy error", "Renew Checksum...");
            break;
          case -10:
            DisplayMessage("Renew of CheckSum failed due file names", "Renew Checksum...");
            break;
          case -11:
            DisplayMessage("Renew of CheckSum failed: calculation of new CheckSum failed", "Renew Checksum...");
            break;
          case -12:
            DisplayMessage("Renew of CheckSum failed: rename of original file failed", "Renew Checksum...");
            break;
          default:
            DisplayMessage("Renew of CheckSum failed", "Renew Checksum...");
            break;
        }
      }
    }


    /// <summary>
    /// Loads the base table and compares it with the loaded model; when no parent window has been
    /// set, this form is used.
    /// </summary>
    private void compareDataModelsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }

      Dictionary<CMPKey, CMPDescr> dImp = loadBaseDModTable();

      if (m_ParentForm == null)
      {
        m_ParentForm = this;
      }

      CCompareDMod cCompareDMod = new CCompareDMod(m_DModGUI, m_ParentForm, dImp);
      cCompareDMod.executeCompare();
    }

    /// <summary>
    /// CDModGUI fills m_DictBaseDMod by reference, and the same dictionary is returned.
    /// </summary>
    private Dictionary<CsDMod.dataModel.CMPKey, CsDMod.dataModel.CMPDescr> loadBaseDModTable()
    {
      m_DModGUI.loadBaseDModTable(ref m_DictBaseDMod);
      return m_DictBaseDMod;
    }

    /// <summary>
    /// Needs a loaded model, a version of at least 660 when it parses as an integer, and
    /// cyber-security data in the model. Example: "650" is refused, "670" continues, and a
    /// non-numeric version skips the version check. The tables open with no development options.
    /// </summary>
    private void cyberSecurityAssigmentsToolStripMenuItem1_Click(object sender, EventArgs e)
    {
      if (!m_DModGUI.IsDModLoaded)
      {
        DisplayMessage(LocRM.GetString("MSGLoadDModFirst"), LocRM.GetString("MSGInfo")); // Bitte zuerst eine D-Mod laden
        return;
      }
      string strDModVersion = m_DModGUI.getDModVersion();
      int iDModVersion = 0;
      if (int.TryParse(strDModVersion, out iDModVersion))
      {
        if (iDModVersion < 660)
        {
          DisplayMessage(LocRM.GetString("MSGNotSupportedForThisVersion"), LocRM.GetString("MSGInfo")); // not supported for this version DM
          return;
        }
      }
      if (!m_DModGUI.IsCSDataAdded())
      {
        DisplayMessage(LocRM.GetString("MSGNotSupported"), LocRM.GetString("MSGInfo"));
        return;
      }
      showCyberSecurityTables(this, m_DModGUI.getDModLink(), false, false);
    }


    /// <summary>
    /// Open Dictionary
    /// </summary>
    private void openDictionaryMenuItem1_Click(object sender, System.EventArgs e)
    {
      openFileDialog1.Title = LocRM.GetString("DLGOpenDictionaryTitle");     // "Select file to open"
      openFileDialog1.Filter = LocRM.GetString("DLGDMDict") + " (*.txt)|*.txt|" + LocRM.GetString("DLGallFiles") + "|*.*";

      openFileDialog1.DefaultExt = "";
      openFileDialog1.FilterIndex = 1;
      openFileDialog1.FileName = "";

      openFileDialog1.ShowDialog();


      if (openFileDialog1.FileName != "")
      {
        if (m_FormDlgDictionary == null)
        {
          m_FormDlgDictionary = new FORM_DlgDictionary(m_DModGUI.getProturaFontName(), this);
        }

        if (m_FormDlgDictionary == null)
        {
          return;
        }

        int iRet = -1;
        string strError = "";

        string strCurrentFile = openFileDialog1.FileName.ToString();
        if (strCurrentFile.EndsWith("txt", true, System.Globalization.CultureInfo.InvariantCulture))
        {
          iRet = m_FormDlgDictionary.openDmdictDictionary(strCurrentFile, out strError);
        }
        if (iRet == 0)
        {
          m_FormDlgDictionary.ShowDictionary();
        }
      }
    }



    private void FORM_Main_KeyUp(object sender, KeyEventArgs e)
    {
      if (null != ks)
      {
        ks.KeyDownEvent(sender, e);
      }
    }

    private void FORM_Main_KeyDown(object sender, KeyEventArgs e)
    {
      if (null != ks)
      {
        ks.KeyUpEvent(sender, e);
      }
    }


    /// <summary>
    /// Switches on both development-support flags of the current m_DModGUI when the keystroke
    /// helper reports its sequence.
    /// </summary>
    private void SetFunction(bool set)
    {
      m_DModGUI.bDevelopmentSupport = true;
      m_DModGUI.bDevelopmentSupportComplete = true;
    }

    /// <summary>
    /// Releases the designer's component container along with the form.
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
    /// Builds the menus, status strip and file dialogs and wires all event handlers. IsMdiContainer
    /// lets the editors open as child windows, and AllowDrop enables drag and drop of files.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FORM_Main));
      this.menuStrip1 = new System.Windows.Forms.MenuStrip();
      this.fileToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.openToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.saveToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.saveAsToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.closeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.exitToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.editToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.tsmiEditDataModel = new System.Windows.Forms.ToolStripMenuItem();
      this.tsmiEditFUNINF = new System.Windows.Forms.ToolStripMenuItem();
      this.tsmiCompareDataModels = new System.Windows.Forms.ToolStripMenuItem();
      this.importDataModelToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.dictionaryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.openToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.saveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.applyDictionaryToDataModelToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.tsmiCyberSecurityAssigments = new System.Windows.Forms.ToolStripMenuItem();
      this.optionsToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.languageToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.englishToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.frenchToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.germanToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.polishToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.russianToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.spanishToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.developmentToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.printAllInvisibleTaggedParametersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.searchParamtersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.cyberSecurityAssigmentsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.renewCheckSumToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.compareDataModelsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.informationToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.statusStrip1 = new System.Windows.Forms.StatusStrip();
      this.toolStripStatusLabel2 = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabel3 = new System.Windows.Forms.ToolStripStatusLabel();
      this.tsFileEdited = new System.Windows.Forms.ToolStripStatusLabel();
      this.tsItemEdited = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
      this.toolStripStatusLabel4 = new System.Windows.Forms.ToolStripStatusLabel();
      this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
      this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
      this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
      this.menuStrip1.SuspendLayout();
      this.statusStrip1.SuspendLayout();
      this.SuspendLayout();
      // 
      // menuStrip1
      // 
      this.menuStrip1.BackColor = System.Drawing.SystemColors.ActiveCaption;
      this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem1,
            this.editToolStripMenuItem1,
            this.optionsToolStripMenuItem1,
            this.developmentToolStripMenuItem,
            this.helpToolStripMenuItem});
      resources.ApplyResources(this.menuStrip1, "menuStrip1");
      this.menuStrip1.Name = "menuStrip1";
      // 
      // fileToolStripMenuItem1
      // 
      this.fileToolStripMenuItem1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.openToolStripMenuItem1,
            this.saveToolStripMenuItem1,
            this.saveAsToolStripMenuItem1,
            this.closeToolStripMenuItem,
            this.exitToolStripMenuItem1});
      this.fileToolStripMenuItem1.Name = "fileToolStripMenuItem1";
      resources.ApplyResources(this.fileToolStripMenuItem1, "fileToolStripMenuItem1");
      // 
      // openToolStripMenuItem1
      // 
      this.openToolStripMenuItem1.Image = global::P30DModEditor.Properties.Resources.IMGopen;
      this.openToolStripMenuItem1.Name = "openToolStripMenuItem1";
      resources.ApplyResources(this.openToolStripMenuItem1, "openToolStripMenuItem1");
      this.openToolStripMenuItem1.Click += new System.EventHandler(this.openToolStripMenuItem1_Click);
      // 
      // saveToolStripMenuItem1
      // 
      resources.ApplyResources(this.saveToolStripMenuItem1, "saveToolStripMenuItem1");
      this.saveToolStripMenuItem1.Name = "saveToolStripMenuItem1";
      this.saveToolStripMenuItem1.Click += new System.EventHandler(this.saveToolStripMenuItem1_Click);
      // 
      // saveAsToolStripMenuItem1
      // 
      this.saveAsToolStripMenuItem1.Image = global::P30DModEditor.Properties.Resources.Save4;
      this.saveAsToolStripMenuItem1.Name = "saveAsToolStripMenuItem1";
      resources.ApplyResources(this.saveAsToolStripMenuItem1, "saveAsToolStripMenuItem1");
      this.saveAsToolStripMenuItem1.Click += new System.EventHandler(this.saveAsToolStripMenuItem1_Click);
      // 
      // closeToolStripMenuItem
      // 
      this.closeToolStripMenuItem.Image = global::P30DModEditor.Properties.Resources.CloseFolder;
      this.closeToolStripMenuItem.Name = "closeToolStripMenuItem";
      resources.ApplyResources(this.closeToolStripMenuItem, "closeToolStripMenuItem");
      this.closeToolStripMenuItem.Click += new System.EventHandler(this.closeToolStripMenuItem_Click);
      // 
      // exitToolStripMenuItem1
      // 
      this.exitToolStripMenuItem1.Image = global::P30DModEditor.Properties.Resources.IMGExit;
      this.exitToolStripMenuItem1.Name = "exitToolStripMenuItem1";
      resources.ApplyResources(this.exitToolStripMenuItem1, "exitToolStripMenuItem1");
      this.exitToolStripMenuItem1.Click += new System.EventHandler(this.exitToolStripMenuItem1_Click);
      // 
      // editToolStripMenuItem1
      // 
      this.editToolStripMenuItem1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiEditDataModel,
            this.tsmiEditFUNINF,
            this.tsmiCompareDataModels,
            this.importDataModelToolStripMenuItem,
            this.dictionaryToolStripMenuItem,
            this.tsmiCyberSecurityAssigments});
      this.editToolStripMenuItem1.Name = "editToolStripMenuItem1";
      resources.ApplyResources(this.editToolStripMenuItem1, "editToolStripMenuItem1");
      // 
      // tsmiEditDataModel
      // 
      this.tsmiEditDataModel.Name = "tsmiEditDataModel";
      resources.ApplyResources(this.tsmiEditDataModel, "tsmiEditDataModel");
      this.tsmiEditDataModel.Click += new System.EventHandler(this.editDataModelToolStripMenuItem_Click);
      // 
      // tsmiEditFUNINF
      // 
      this.tsmiEditFUNINF.Name = "tsmiEditFUNINF";
      resources.ApplyResources(this.tsmiEditFUNINF, "tsmiEditFUNINF");
      this.tsmiEditFUNINF.Click += new System.EventHandler(this.EditFUNINF_Click);
      // 
      // tsmiCompareDataModels
      // 
      this.tsmiCompareDataModels.Name = "tsmiCompareDataModels";
      resources.ApplyResources(this.tsmiCompareDataModels, "tsmiCompareDataModels");
      this.tsmiCompareDataModels.Click += new System.EventHandler(this.compareDataModelsToolStripMenuItem_Click);
      // 
      // importDataModelToolStripMenuItem
      // 
      resources.ApplyResources(this.importDataModelToolStripMenuItem, "importDataModelToolStripMenuItem");
      this.importDataModelToolStripMenuItem.Name = "importDataModelToolStripMenuItem";
      // 
      // dictionaryToolStripMenuItem
      // 
      this.dictionaryToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.openToolStripMenuItem,
            this.saveToolStripMenuItem,
            this.editToolStripMenuItem,
            this.applyDictionaryToDataModelToolStripMenuItem});
      resources.ApplyResources(this.dictionaryToolStripMenuItem, "dictionaryToolStripMenuItem");
      this.dictionaryToolStripMenuItem.Name = "dictionaryToolStripMenuItem";
      // 
      // openToolStripMenuItem
      // 
      this.openToolStripMenuItem.Name = "openToolStripMenuItem";
      resources.ApplyResources(this.openToolStripMenuItem, "openToolStripMenuItem");
      this.openToolStripMenuItem.Click += new System.EventHandler(this.openDictionaryMenuItem1_Click);
      // 
      // saveToolStripMenuItem
      // 
      resources.ApplyResources(this.saveToolStripMenuItem, "saveToolStripMenuItem");
      this.saveToolStripMenuItem.Name = "saveToolStripMenuItem";
      // 
      // editToolStripMenuItem
      // 
      resources.ApplyResources(this.editToolStripMenuItem, "editToolStripMenuItem");
      this.editToolStripMenuItem.Name = "editToolStripMenuItem";
      // 
      // applyDictionaryToDataModelToolStripMenuItem
      // 
      resources.ApplyResources(this.applyDictionaryToDataModelToolStripMenuItem, "applyDictionaryToDataModelToolStripMenuItem");
      this.applyDictionaryToDataModelToolStripMenuItem.Name = "applyDictionaryToDataModelToolStripMenuItem";
      // 
      // tsmiCyberSecurityAssigments
      // 
      this.tsmiCyberSecurityAssigments.Name = "tsmiCyberSecurityAssigments";
      resources.ApplyResources(this.tsmiCyberSecurityAssigments, "tsmiCyberSecurityAssigments");
      this.tsmiCyberSecurityAssigments.Click += new System.EventHandler(this.cyberSecurityAssigmentsToolStripMenuItem1_Click);
      // 
      // optionsToolStripMenuItem1
      // 
      this.optionsToolStripMenuItem1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.languageToolStripMenuItem1});
      this.optionsToolStripMenuItem1.Name = "optionsToolStripMenuItem1";
      resources.ApplyResources(this.optionsToolStripMenuItem1, "optionsToolStripMenuItem1");
      // 
      // languageToolStripMenuItem1
      // 
      this.languageToolStripMenuItem1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.englishToolStripMenuItem1,
            this.frenchToolStripMenuItem1,
            this.germanToolStripMenuItem1,
            this.polishToolStripMenuItem,
            this.russianToolStripMenuItem,
            this.spanishToolStripMenuItem1});
      this.languageToolStripMenuItem1.Image = global::P30DModEditor.Properties.Resources.OpenBook_01;
      this.languageToolStripMenuItem1.Name = "languageToolStripMenuItem1";
      resources.ApplyResources(this.languageToolStripMenuItem1, "languageToolStripMenuItem1");
      // 
      // englishToolStripMenuItem1
      // 
      this.englishToolStripMenuItem1.Name = "englishToolStripMenuItem1";
      resources.ApplyResources(this.englishToolStripMenuItem1, "englishToolStripMenuItem1");
      this.englishToolStripMenuItem1.Click += new System.EventHandler(this.englishToolStripMenuItem1_Click);
      // 
      // frenchToolStripMenuItem1
      // 
      this.frenchToolStripMenuItem1.Name = "frenchToolStripMenuItem1";
      resources.ApplyResources(this.frenchToolStripMenuItem1, "frenchToolStripMenuItem1");
      this.frenchToolStripMenuItem1.Click += new System.EventHandler(this.frenchToolStripMenuItem1_Click);
      // 
      // germanToolStripMenuItem1
      // 
      this.germanToolStripMenuItem1.Name = "germanToolStripMenuItem1";
      resources.ApplyResources(this.germanToolStripMenuItem1, "germanToolStripMenuItem1");
      this.germanToolStripMenuItem1.Click += new System.EventHandler(this.germanToolStripMenuItem1_Click);
      // 
      // polishToolStripMenuItem
      // 
      this.polishToolStripMenuItem.Name = "polishToolStripMenuItem";
      resources.ApplyResources(this.polishToolStripMenuItem, "polishToolStripMenuItem");
      this.polishToolStripMenuItem.Click += new System.EventHandler(this.polishToolStripMenuItem_Click);
      // 
      // russianToolStripMenuItem
      // 
      this.russianToolStripMenuItem.Name = "russianToolStripMenuItem";
      resources.ApplyResources(this.russianToolStripMenuItem, "russianToolStripMenuItem");
      this.russianToolStripMenuItem.Click += new System.EventHandler(this.russianToolStripMenuItem_Click);
      // 
      // spanishToolStripMenuItem1
      // 
      this.spanishToolStripMenuItem1.Name = "spanishToolStripMenuItem1";
      resources.ApplyResources(this.spanishToolStripMenuItem1, "spanishToolStripMenuItem1");
      this.spanishToolStripMenuItem1.Click += new System.EventHandler(this.spanishToolStripMenuItem1_Click);
      // 
      // developmentToolStripMenuItem
      // 
      this.developmentToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.printAllInvisibleTaggedParametersToolStripMenuItem,
            this.searchParamtersToolStripMenuItem,
            this.cyberSecurityAssigmentsToolStripMenuItem,
            this.renewCheckSumToolStripMenuItem,
            this.compareDataModelsToolStripMenuItem});
      this.developmentToolStripMenuItem.Name = "developmentToolStripMenuItem";
      resources.ApplyResources(this.developmentToolStripMenuItem, "developmentToolStripMenuItem");
      this.developmentToolStripMenuItem.Click += new System.EventHandler(this.developmentToolStripMenuItem_Click);
      // 
      // printAllInvisibleTaggedParametersToolStripMenuItem
      // 
      this.printAllInvisibleTaggedParametersToolStripMenuItem.Name = "printAllInvisibleTaggedParametersToolStripMenuItem";
      resources.ApplyResources(this.printAllInvisibleTaggedParametersToolStripMenuItem, "printAllInvisibleTaggedParametersToolStripMenuItem");
      this.printAllInvisibleTaggedParametersToolStripMenuItem.Click += new System.EventHandler(this.printInvisibleTaggedParametersToolStripMenuItem_Click);
      // 
      // searchParamtersToolStripMenuItem
      // 
      this.searchParamtersToolStripMenuItem.Name = "searchParamtersToolStripMenuItem";
      resources.ApplyResources(this.searchParamtersToolStripMenuItem, "searchParamtersToolStripMenuItem");
      this.searchParamtersToolStripMenuItem.Click += new System.EventHandler(this.searchParamtersToolStripMenuItem_Click);
      // 
      // cyberSecurityAssigmentsToolStripMenuItem
      // 
      this.cyberSecurityAssigmentsToolStripMenuItem.Name = "cyberSecurityAssigmentsToolStripMenuItem";
      resources.ApplyResources(this.cyberSecurityAssigmentsToolStripMenuItem, "cyberSecurityAssigmentsToolStripMenuItem");
      this.cyberSecurityAssigmentsToolStripMenuItem.Click += new System.EventHandler(this.CyberSecurityAssigmentsToolStripMenuItem_Click);
      // 
      // renewCheckSumToolStripMenuItem
      // 
      this.renewCheckSumToolStripMenuItem.Name = "renewCheckSumToolStripMenuItem";
      resources.ApplyResources(this.renewCheckSumToolStripMenuItem, "renewCheckSumToolStripMenuItem");
      this.renewCheckSumToolStripMenuItem.Click += new System.EventHandler(this.renewCheckSumToolStripMenuItem_Click);
      // 
      // compareDataModelsToolStripMenuItem
      // 
      this.compareDataModelsToolStripMenuItem.Name = "compareDataModelsToolStripMenuItem";
      resources.ApplyResources(this.compareDataModelsToolStripMenuItem, "compareDataModelsToolStripMenuItem");
      this.compareDataModelsToolStripMenuItem.Click += new System.EventHandler(this.compareDataModelsToolStripMenuItem_Click);
      // 
      // helpToolStripMenuItem
      // 
      this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aboutToolStripMenuItem,
            this.informationToolStripMenuItem});
      this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
      resources.ApplyResources(this.helpToolStripMenuItem, "helpToolStripMenuItem");
      this.helpToolStripMenuItem.Click += new System.EventHandler(this.helpToolStripMenuItem_Click);
      // 
      // aboutToolStripMenuItem
      // 
      this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
      resources.ApplyResources(this.aboutToolStripMenuItem, "aboutToolStripMenuItem");
      this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
      // 
      // informationToolStripMenuItem
      // 
      this.informationToolStripMenuItem.Name = "informationToolStripMenuItem";
      resources.ApplyResources(this.informationToolStripMenuItem, "informationToolStripMenuItem");
      this.informationToolStripMenuItem.Click += new System.EventHandler(this.informationToolStripMenuItem_Click);
      // 
      // statusStrip1
      // 
      this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel2,
            this.toolStripStatusLabel3,
            this.tsFileEdited,
            this.tsItemEdited,
            this.toolStripStatusLabel1,
            this.toolStripStatusLabel4});
      resources.ApplyResources(this.statusStrip1, "statusStrip1");
      this.statusStrip1.Name = "statusStrip1";
      // 
      // toolStripStatusLabel2
      // 
      this.toolStripStatusLabel2.AutoToolTip = true;
      this.toolStripStatusLabel2.Name = "toolStripStatusLabel2";
      resources.ApplyResources(this.toolStripStatusLabel2, "toolStripStatusLabel2");
      // 
      // toolStripStatusLabel3
      // 
      this.toolStripStatusLabel3.Name = "toolStripStatusLabel3";
      resources.ApplyResources(this.toolStripStatusLabel3, "toolStripStatusLabel3");
      // 
      // tsFileEdited
      // 
      this.tsFileEdited.Name = "tsFileEdited";
      resources.ApplyResources(this.tsFileEdited, "tsFileEdited");
      // 
      // tsItemEdited
      // 
      resources.ApplyResources(this.tsItemEdited, "tsItemEdited");
      this.tsItemEdited.Name = "tsItemEdited";
      // 
      // toolStripStatusLabel1
      // 
      this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
      resources.ApplyResources(this.toolStripStatusLabel1, "toolStripStatusLabel1");
      // 
      // toolStripStatusLabel4
      // 
      this.toolStripStatusLabel4.Name = "toolStripStatusLabel4";
      resources.ApplyResources(this.toolStripStatusLabel4, "toolStripStatusLabel4");
      // 
      // openFileDialog1
      // 
      this.openFileDialog1.FileName = "openFileDialog1";
      // 
      // FORM_Main
      // 
      this.AllowDrop = true;
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.statusStrip1);
      this.Controls.Add(this.menuStrip1);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
      this.IsMdiContainer = true;
      this.MainMenuStrip = this.menuStrip1;
      this.Name = "FORM_Main";
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FORM_Main_FormClosing);
      this.Load += new System.EventHandler(this.FORM_Main_Load);
      this.Shown += new System.EventHandler(this.FORM_Main_Shown);
      this.DragDrop += new System.Windows.Forms.DragEventHandler(this.FORM_Main_DragDrop);
      this.DragEnter += new System.Windows.Forms.DragEventHandler(this.FORM_Main_DragEnter);
      this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FORM_Main_KeyDown);
      this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FORM_Main_KeyUp);
      this.menuStrip1.ResumeLayout(false);
      this.menuStrip1.PerformLayout();
      this.statusStrip1.ResumeLayout(false);
      this.statusStrip1.PerformLayout();
      this.ResumeLayout(false);
      this.PerformLayout();

    }

    #endregion

    /// <summary>
    /// Stays null unless components are added, which is why Dispose checks it.
    /// </summary>
    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.OpenFileDialog openFileDialog1;
    /// <summary>
    /// Shows the loaded path, with AutoToolTip so long paths can be read; RefreshFileNameTooltip
    /// rewrites its prefix.
    /// </summary>
    public System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel2;
    private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem1;
    private System.Windows.Forms.StatusStrip statusStrip1;
    private System.Windows.Forms.ToolStripMenuItem optionsToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem languageToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem saveAsToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem englishToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem openToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem frenchToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem germanToolStripMenuItem1;
    private System.Windows.Forms.MenuStrip menuStrip1;
    private System.Windows.Forms.ToolStripMenuItem spanishToolStripMenuItem1;
    private System.Windows.Forms.SaveFileDialog saveFileDialog1;
    private System.Windows.Forms.ToolStripMenuItem tsmiEditDataModel;
    private System.Windows.Forms.ToolStripMenuItem dictionaryToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem openToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
    /// <summary>
    /// Shows the file-changed icon set by assignStatusBarSymbol.
    /// </summary>
    private System.Windows.Forms.ToolStripStatusLabel tsFileEdited;
    private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel3;
    /// <summary>
    /// Shows the item-changed icon, blanked by removeItemChangedFromStatusBar.
    /// </summary>
    private System.Windows.Forms.ToolStripStatusLabel tsItemEdited;
    private System.Windows.Forms.ToolStripMenuItem applyDictionaryToDataModelToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem importDataModelToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
    private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;
    private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel4;
    private System.Windows.Forms.ToolStripMenuItem developmentToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem printAllInvisibleTaggedParametersToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem polishToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem russianToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem informationToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem closeToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem searchParamtersToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem cyberSecurityAssigmentsToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem tsmiEditFUNINF;
    private System.Windows.Forms.ToolStripMenuItem renewCheckSumToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem tsmiCompareDataModels;
    private System.Windows.Forms.ToolStripMenuItem tsmiCyberSecurityAssigments;
    private System.Windows.Forms.ToolStripMenuItem compareDataModelsToolStripMenuItem;
    private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
    private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem1;
  }
}
