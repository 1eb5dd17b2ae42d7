/*
 * Holds what is needed to open an existing file in an editor on a dock panel: folder type,
 * protocol, file name and an optional language provider. The two OpenFile methods pass the proxy
 * to the editor, either in its default language or in a named one, and use Invoke to move onto the
 * dock panel's UI thread when called from another thread. The shorter constructor chains with a
 * null language provider.
 */
using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Logger;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.Workers
{
  public class OpenExistingFileWorker : BackgroundOperation
  {
    public  const int               ERR_DM_DOES_NOT_EXIST = -201;

    private FileFolderEnum          mFolderType;
    private ProtocolTypeEnum        mProtocolType;
    private IDataFacade             mDataFacade;
    private IFilesManager           mFilesManager;
    private string                  mOpenFileName;
    private DockPanel               mDockPanel;
    private IFileProxy              mProxy;
    private IFileEditor             mEditor;
    private ILanguageProvider       mLanguageProvider;
    
    /// <summary>
    /// Chains to the full constructor with no language provider.
    /// </summary>
    public OpenExistingFileWorker(IDataFacade dataFacade, IFilesManager filesManager, FileFolderEnum folderType, ProtocolTypeEnum protocolType, string openFileName, DockPanel docPanel)
      : this(dataFacade, filesManager, folderType, protocolType, openFileName, docPanel, (ILanguageProvider)null)
    {
    }

    /// <param name="languageProvider">
    ///   could be used for situation when we want to open a CID file in a different language that its default one.
    /// </param>
    public OpenExistingFileWorker(IDataFacade dataFacade, IFilesManager filesManager, FileFolderEnum folderType, 
      ProtocolTypeEnum protocolType, string openFileName, DockPanel docPanel, ILanguageProvider languageProvider)
    {
      mLanguageProvider = languageProvider;
      mFolderType   = folderType;
      mProtocolType = protocolType;
      mDataFacade   = dataFacade;
      mFilesManager = filesManager;
      mOpenFileName = openFileName;
      mDockPanel    = docPanel;
    }

    void OpenFile()
    {
      // A call from another thread re-enters this method on the UI thread through the synchronous
      // Invoke, so the editor is opened exactly once, on the thread that owns the panel.
      if (mDockPanel.InvokeRequired)
      {
        mDockPanel.Invoke(new MethodInvoker(OpenFile));
        return;
      }
      mEditor.OpenFile(mDockPanel, mProxy);
    }

    /// <summary>
    /// A null or empty language falls back to the default-language overload; otherwise the call is
    /// marshalled with the language as its argument and then opens the file in that language.
    /// </summary>
    void OpenFile(string language)
    {
      if (string.IsNullOrEmpty(language))
      {
        OpenFile();
        return;
      }

      if (mDockPanel.InvokeRequired == true)
      {
        mDockPanel.Invoke(new Action<string>(OpenFile), new object[] { language });
        return;
      }

      mEditor.OpenFileInLanguage(mDockPanel, mProxy, language);
    }
  }
}
