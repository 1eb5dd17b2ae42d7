/*
 * Lets a caller give the view a new directory listing and close its window.
 */
namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
  using System.Collections.Generic;
  using Studio.Data.Model;
  using Studio.View.Library;

  public interface IDialogDeviceDownloadExtPlatformView : IView
  {
    void FolderChanged(List<ExtPlatformDirectoryInfo> list);

    void CloseWindow();
  }
}
