' Sorts ListView items by the text of one subitem column, with no regard to letter case. The
' caller sets SortColumn and Order before sorting.
Imports System.Collections
Imports System.Windows.Forms

Namespace ManagerProcedureForms
  Public Class ListViewItemComparer
    Implements IComparer
    Private m_ColumnClicked As Integer = 0
    Private m_SortOrder As SortOrder = SortOrder.None
    ''' <summary>
    ''' Case-insensitive comparer using the current culture; it is shared by every Compare call.
    ''' </summary>
    Private m_ObjectCompare As CaseInsensitiveComparer = New CaseInsensitiveComparer()

    ''' <summary>
    ''' Example: "abc" against "ABD" gives a negative result in Ascending order and a positive one
    ''' in Descending order. With SortOrder.None every pair compares equal. Both items must have a
    ''' subitem at SortColumn.
    ''' </summary>
    Private Function Compare(ByVal obj1 As Object, ByVal obj2 As Object) As Integer Implements IComparer.Compare
      Dim listviewX, listviewY As ListViewItem

      listviewX = DirectCast(obj1, ListViewItem)
      listviewY = DirectCast(obj2, ListViewItem)

      Dim intCompareResult As Integer

      intCompareResult = m_ObjectCompare.Compare(listviewX.SubItems(m_ColumnClicked).Text, _
                                                  listviewY.SubItems(m_ColumnClicked).Text)

      If m_SortOrder = SortOrder.Ascending Then
        Return intCompareResult
      ElseIf m_SortOrder = SortOrder.Descending Then
        Return (-intCompareResult)
      Else
        Return 0
      End If
    End Function

    ''' <summary>
    ''' Zero-based subitem index, where 0 is the item's own text; the value is not checked against
    ''' the column count.
    ''' </summary>
    Public Property SortColumn() As Integer
      Set(ByVal Value As Integer)
        m_ColumnClicked = Value
      End Set
      Get
        Return m_ColumnClicked
      End Get
    End Property

    ''' <summary>
    ''' Starts as None, so every pair compares equal until Order is set.
    ''' </summary>
    Public Property Order() As SortOrder
      Set(ByVal Value As SortOrder)
        m_SortOrder = Value
      End Set
      Get
        Return m_SortOrder
      End Get
    End Property

  End Class
End Namespace
