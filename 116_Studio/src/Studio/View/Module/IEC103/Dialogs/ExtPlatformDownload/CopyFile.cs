using Studio.Data.Model.Configuration;

namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
  /// <summary>
  /// One extracted file to copy into the project: from its temporary path to its place in the
  /// device's folder (null when it goes to a path the user picked).
  /// </summary>
  public class CopyFile
  {
    public CopyFile(string sourcePath, string destinationPath, DataFileFolder folder)
    {
      SourcePath = sourcePath;
      DestinationPath = destinationPath;
      Folder = folder;
    }

    public string SourcePath { get; private set; }

    public string DestinationPath { get; private set; }

    public DataFileFolder Folder { get; private set; }
  }
}
