' Orders ListView rows by the text of one chosen column, ascending or descending, for use as a
' ListView item sorter.
Imports System.Collections

Public Class cListViewComparer

  Implements IComparer

  Dim m_ColumnNumber As Integer
  Dim m_SortOrder As SortOrder

  Public Sub New(column_number As Integer, sort_order As SortOrder)
    m_ColumnNumber = column_number
    m_SortOrder = sort_order
  End Sub

  ' Compare the items in the appropriate column
  ' for objects x and y.
  Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
    Dim item_x As System.Windows.Forms.ListViewItem = CType(x, System.Windows.Forms.ListViewItem)
    Dim item_y As System.Windows.Forms.ListViewItem = CType(y, System.Windows.Forms.ListViewItem)
    ' Get the sub-item values.
    Dim string_x As String
    If item_x.SubItems.Count <= m_ColumnNumber Then
      string_x = ""
    Else
      string_x = item_x.SubItems(m_ColumnNumber).Text
    End If

    Dim string_y As String
    If item_y.SubItems.Count <= m_ColumnNumber Then
      string_y = ""
    Else
      string_y = item_y.SubItems(m_ColumnNumber).Text
    End If
    ' Compare them.
    Dim result As Integer = 0
    If m_SortOrder = System.Windows.Forms.SortOrder.Ascending Then
      result = String.Compare(string_x, string_y)
    Else
      result = String.Compare(string_y, string_x)
    End If

    Return result
  End Function

End Class
