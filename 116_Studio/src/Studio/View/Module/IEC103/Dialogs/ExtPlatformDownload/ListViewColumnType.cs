/*
 * Tags a list column's data as string, integer or date, implicitly numbered 0 to 2.
 */
namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
  public enum ListViewColumnType
  {
    STRING,
    INT,
    DATE,
  }
}
