using System;
using System.Collections;
using System.Globalization;
using System.Windows.Forms;

namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
  /// <summary>
  /// Compares two list view items by the text of one column, as text, number or date, in the
  /// given order. SortOrder.None leaves the items unsorted.
  /// </summary>
  public class ListViewColumnSorter : IComparer
  {
    public ListViewColumnSorter()
    {
      SortColumn = 0;
      Order = SortOrder.None;
      ColumnType = ListViewColumnType.STRING;
    }

    public int SortColumn { get; set; }

    public SortOrder Order { get; set; }

    public ListViewColumnType ColumnType { get; set; }

    public int Compare(object x, object y)
    {
      if (Order == SortOrder.None)
      {
        return 0;
      }
      string textX = GetText(x as ListViewItem);
      string textY = GetText(y as ListViewItem);
      int result;
      switch (ColumnType)
      {
        case ListViewColumnType.INT:
          long numberX, numberY;
          long.TryParse(textX, NumberStyles.Any, CultureInfo.CurrentCulture, out numberX);
          long.TryParse(textY, NumberStyles.Any, CultureInfo.CurrentCulture, out numberY);
          result = numberX.CompareTo(numberY);
          break;
        case ListViewColumnType.DATE:
          DateTime dateX, dateY;
          DateTime.TryParse(textX, CultureInfo.CurrentCulture, DateTimeStyles.None, out dateX);
          DateTime.TryParse(textY, CultureInfo.CurrentCulture, DateTimeStyles.None, out dateY);
          result = dateX.CompareTo(dateY);
          break;
        default:
          result = string.Compare(textX, textY, StringComparison.CurrentCultureIgnoreCase);
          break;
      }
      return Order == SortOrder.Ascending ? result : -result;
    }

    private string GetText(ListViewItem item)
    {
      if (item == null || SortColumn < 0 || SortColumn >= item.SubItems.Count)
      {
        return string.Empty;
      }
      return item.SubItems[SortColumn].Text;
    }
  }
}
