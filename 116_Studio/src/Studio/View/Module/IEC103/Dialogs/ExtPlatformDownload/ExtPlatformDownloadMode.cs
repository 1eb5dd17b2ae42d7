/*
 * Two download modes; Default is zero, so an unset value means Default.
 */
namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
  public enum ExtPlatformDownloadMode
  {
    Default = 0,
    Custom = 1,
  }
}
