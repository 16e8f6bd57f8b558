' Holds the selection control's data: the caller's source rows, the grid and the current grid row.
' From these it derives the bound table's rows, the data row under the cursor and the source rows
' whose is_select is checked. These results depend on grid row indexes, table row positions and
' SourceRows positions all matching.
Imports System.Windows.Forms
Imports System.Data.SqlClient

Imports OBVEVO.Common.CS
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports OBVEVO.Data.CS
Imports Xceed.Grid
Imports Xceed.Selection
Imports Xceed.Grid.Editors
Imports Xceed.Grid.Collections

Namespace ManagerProcedureForms
Public Class SelectionItemsState
    Inherits BaseState

#Region " Public Properties "

    ''' <summary>
    ''' Set by SelectionItemsControl.LoadItems and kept in the same order and count as the rows of
    ''' the bound table.
    ''' </summary>
    Public SourceRows As System.Data.DataRow()

    Public ReadOnly Property ParentControl() As SelectionItemsControl
        Get
            Return CType(View, SelectionItemsControl)
        End Get
    End Property

    Public Property CurrentRow() As Xceed.Grid.DataRow
        Get
            Return Me._currentRow
        End Get
        Set(ByVal Value As Xceed.Grid.DataRow)
            Me._currentRow = Value
        End Set
    End Property

    Private _currentRow As Xceed.Grid.DataRow
    Private _gridControl As Xceed.Grid.GridControl

    Public ReadOnly Property Rows() As System.Data.DataRow()
        Get
            ' Builds a new array from the grid's DataSource on each access, which requires that
            ' source to be a DataTable.
            Return CType(Me.GridControl.DataSource, DataTable).Rows.Cast(Of System.Data.DataRow)().ToArray()
        End Get
    End Property

    Public ReadOnly Property CurrentExpense() As System.Data.DataRow
        Get
            ' Uses the grid row's index as the table position and throws when CurrentRow is
            ' Nothing, so callers check IsSelected first.
            Return Me.Rows(Me.CurrentRow.Index)
        End Get
    End Property

    Public ReadOnly Property SelectionRows() As System.Data.DataRow()
        Get
            Dim guids As New List(Of System.Data.DataRow)()

            For ИндексСтроки As Integer = 0 To Me.Rows.Length - 1
                ' For example, with table rows 0 and 2 checked, the result is SourceRows(0) and
                ' SourceRows(2), in that order.
                If Me.Rows(ИндексСтроки)(SelectionItemsControl.IsSelectColumnName) Then
                    guids.Add(Me.SourceRows(ИндексСтроки))
                End If
            Next

            Return guids.ToArray()
        End Get
    End Property

    Public ReadOnly Property IsSelected() As Boolean
        Get
            Return Not Me.CurrentRow Is Nothing
        End Get
    End Property

    Private Property GridControl() As Xceed.Grid.GridControl
        Get
            Return _gridControl
        End Get
        Set(ByVal Value As Xceed.Grid.GridControl)
            _gridControl = Value
        End Set
    End Property

#End Region

    Public Sub New(ByVal ownerView As IView, ByVal grid As Xceed.Grid.GridControl)
        MyBase.New(ownerView)

        Me.GridControl = grid
    End Sub

End Class

''' <summary>
''' Описание колонки списка.
''' </summary>
''' <remarks></remarks>
Public Class GridColumnSpec
    ''' <summary>
    ''' Used both as the DataTable column name and as the field read from each source row.
    ''' </summary>
    Public FieldName As String
    Public Caption As String
    ''' <summary>
    ''' A Boolean type makes the column a checkbox column, and other types make ordinary columns.
    ''' </summary>
    Public ColumnType As Type
    Public Width As Integer

    ''' <summary>
    ''' Конструктор класса.
    ''' </summary>
    ''' <param name="name">Имя колонки.</param>
    ''' <param name="headerText">Заголовок колонки.</param>
    ''' <param name="dataType">Тип колонки.</param>
    ''' <param name="columnWidth">Ширина колонки.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String, ByVal headerText As String, ByVal dataType As Type, ByVal columnWidth As Integer)
        Me.FieldName = name
        Me.Caption = headerText
        Me.ColumnType = dataType
        Me.Width = columnWidth
    End Sub

End Class
End Namespace
