' Holds the selection control's runtime data: the original source rows, the grid and the current
' grid row. It also derives the table rows, the current table row and the chosen source rows from
' these. SelectionRows relies on table row i matching SourceRows(i).
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class SelectionItemsState
    Inherits BaseState

    Public SourceRows As DataRow()

    Private _currentRow As Xceed.Grid.DataRow

    Public ReadOnly Property ParentControl() As SelectionItemsControl
        Get
            Return CType(View, SelectionItemsControl)
        End Get
    End Property

    Public Property CurrentRow() As Xceed.Grid.DataRow
        Get
            Return _currentRow
        End Get
        Set(ByVal Value As Xceed.Grid.DataRow)
            _currentRow = Value
        End Set
    End Property

    Public ReadOnly Property Rows() As DataRow()
        Get
            ' Builds a new array on each read. The grid's DataSource must be a DataTable,
            ' otherwise the cast or the Rows access throws.
            Return CType(GridControl.DataSource, DataTable).Rows.Cast(Of DataRow)().ToArray()
        End Get
    End Property

    Public ReadOnly Property CurrentExpense() As DataRow
        Get
            ' Needs a current row, so check IsSelected first or this throws
            ' NullReferenceException.
            Return CType(CurrentRow.SourceObject, DataRowView).Row
        End Get
    End Property

    Public ReadOnly Property SelectionRows() As DataRow()
        Get
            Dim result As New List(Of DataRow)

            For rowIndex As Integer = 0 To Rows.Length - 1 Step 1

                ' For example, if rows 0 and 2 are flagged, the result holds SourceRows(0) and
                ' SourceRows(2).
                If CBool(Rows(rowIndex).Item(SelectionItemsControl.IsSelectColumn)) Then
                    result.Add(Me.SourceRows(rowIndex))
                End If
            Next

            Return result.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' True whenever a current row exists, whatever its flag says.
    ''' </summary>
    Public ReadOnly Property IsSelected() As Boolean
        Get
            Return Not CurrentRow Is Nothing
        End Get
    End Property

    Private _gridControl As Xceed.Grid.GridControl

    Private Property GridControl() As Xceed.Grid.GridControl
        Get
            Return _gridControl
        End Get
        Set(ByVal Value As Xceed.Grid.GridControl)
            _gridControl = Value
        End Set
    End Property

    Public Sub New(ByVal parentView As IView, ByVal grid As Xceed.Grid.GridControl)

        MyBase.New(parentView)

        GridControl = grid

    End Sub

End Class
End Namespace
