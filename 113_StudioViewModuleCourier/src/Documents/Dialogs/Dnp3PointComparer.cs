/*
 * Orders ListView rows by the Dnp3Point stored in each item's Tag: column 0 compares Mpi, column 1
 * compares Desc, and the direction comes from that column's entry in the sort-order array.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.Data.Driver.Courier;
using Studio.MsgBox;

namespace Studio.View.Module.Courier.Documents.Dialogs {
  public class Dnp3PointComparer : IComparer {
    private int mColumn;
    /// <summary>
    /// Indexed by column number; only entries 0 and 1 are read.
    /// </summary>
    private SortOrder[] mSortOrders;

    public Dnp3PointComparer(int column, SortOrder[] sortOrders) {
      this.mColumn = column;
      this.mSortOrders = sortOrders;
    }

    public int Compare(object a, object b) {
      ListViewItem itemA = a as ListViewItem;
      ListViewItem itemB = b as ListViewItem;
      Dnp3Point pointA = itemA.Tag as Dnp3Point;
      Dnp3Point pointB = itemB.Tag as Dnp3Point;

      switch (this.mColumn) {
        case 0 : {
          switch (this.mSortOrders[0]) {
            case SortOrder.Ascending: {
              return pointA.Mpi.CompareTo(pointB.Mpi);
            }
            
            case SortOrder.Descending: {
              // Swapping the operands gives descending order.
              return pointB.Mpi.CompareTo(pointA.Mpi);
            }
            
            // SortOrder.None treats all rows as equal.
            default : {
              return 0;
            }
          }
        }
        
        case 1 : {
          switch (this.mSortOrders[1]) {
            case SortOrder.Ascending: {
              return string.Compare(pointA.Desc, pointB.Desc);
            }

            case SortOrder.Descending: {
              return string.Compare(pointB.Desc, pointA.Desc);
            }

            default: {
              return 0;
            }
          }
        }
      }

      // Columns other than 0 and 1 treat all rows as equal.
      return 0;
    }
  }
}
