/*
 * Holds the facade, files manager, optional dock panel, device and target path for creating a
 * default file, and defaults to the Settings folder type with the "DefaultSettings" language key
 * for the file name. OpenFile hands the proxy and the device's data model to the editor on the
 * dock panel, switching to the panel's UI thread first when it is called from another thread.
 */
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.Workers
{
  /// <summary>
  /// Summary description for CreateDefaultFileWorker.
  /// </summary>
  public class CreateDefaultFileWorker  : BackgroundOperation
  {
    private IDataFacade             mDataFacade;
    private IFilesManager           mFilesManager;

    private DataDevice              mDevice;
    private string                  mPath;
    private DockPanel               mDockPanel;
    private IFileProxy              mProxy;
    private IFileEditor             mEditor;

    #region Properties
    /// <summary>
    /// Set to FileFolderEnum.Settings by the constructor, and callers may change it afterwards.
    /// </summary>
    public FileFolderEnum FileType { get; set; } // by default it is Setting
    /// <summary>
    /// Set to "DefaultSettings" by the constructor, and callers may change it afterwards.
    /// </summary>
    public string FileNameLanguageKey { get; set; }
    #endregion


    #region Constructor
    public CreateDefaultFileWorker(IDataFacade dataFacade, IFilesManager filesManager, DockPanel panel, DataDevice device, string path)
    {
      mDataFacade     = dataFacade;
      mDevice         = device;
      mPath           = path;
      mFilesManager   = filesManager;
      mDockPanel      = panel;
      FileType        = FileFolderEnum.Settings;
      FileNameLanguageKey = "DefaultSettings";
    }

    /// <summary>
    /// Chains to the main constructor with no dock panel, so FileType and FileNameLanguageKey get
    /// the same defaults.
    /// </summary>
    public CreateDefaultFileWorker(IDataFacade dataFacade, IFilesManager filesManager, DataDevice device, string path) : 
      this(dataFacade, filesManager, null, device, path)
    {
    }
    #endregion


    void OpenFile()
    {
      // Windows Forms controls must be touched on the thread that created them, so a call from
      // another thread re-enters this method through the synchronous Invoke and then returns,
      // which makes the editor call run exactly once, on the UI thread.
      if (mDockPanel.InvokeRequired)
      {
        mDockPanel.Invoke(new MethodInvoker(OpenFile));
        return;
      }
      mEditor.OpenFileWithDataModel(mDockPanel, mProxy, mDevice.DataModel);
    }

  }
}
