' Runs the commands of the selection control: column resizing, checking or unchecking every row,
' and toggling the current row's is_select value. It reads the rows and current row through
' SelectionItemsState and writes the flags straight into the DataTable bound to the grid. While a
' command runs the control shows a wait cursor. Any exception is shown in an error box and is not
' passed on to the caller.
Imports System.Windows.Forms
Imports System.Data.SqlClient

Imports OBVEVO.Common.CS
Imports OBVEVO.Data.CS
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports OBVEVO.Interop

Namespace ManagerProcedureForms
Public Class SelectionItemsController
    Inherits AMABaseController

#Region " Constructors "

    Public Sub New(ByVal ownerView As IView)
        MyBase.New(ownerView)
    End Sub

#End Region

#Region " Private Properties "

    Public ReadOnly Property ParentControl() As SelectionItemsControl
        Get
            Return CType(View, SelectionItemsControl)
        End Get
    End Property

    Public ReadOnly Property SelectionItemsState() As SelectionItemsState
        Get
            Return CType(View.State, SelectionItemsState)
        End Get
    End Property

#End Region

#Region " Public Properties "

    Public Overrides Sub DoCommand(ByVal command As String)
        ParentControl.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case "ResizeCtrl"
                    ' "ResizeCtrl" is a literal sent by SelectionItemsControl when the list first
                    ' becomes visible, not one of the CommandNames constants.
                    BaseXceedListControl.SetXceedColumnWidth(ParentControl.ListItems.Grid, 4)
                Case CommandNames.SelectAllCommand
                    SetAllSelected(True)
                Case CommandNames.UnselectAllCommand
                    SetAllSelected(False)
                Case CommandNames.SelectCurrentRowCommand
                    ToggleCurrentSelection()
            End Select

        Catch ex As System.Exception
            ' Errors stop here, and the Finally block still restores the cursor.
            OBVEVO.Common.Alert.ShowErrorBox(ex, Nothing)
        Finally
            ParentControl.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Protected Methods "

    Protected Sub ToggleCurrentSelection()
        ' With no current grid row there is nothing to toggle, and CurrentExpense would fail.
        If Not Me.SelectionItemsState.IsSelected Then
            Exit Sub
        End If

        ' CurrentExpense maps the grid row index to the DataTable row, and the flag is flipped,
        ' for example False to True.
        Dim wasSelected As Boolean = CType(Me.SelectionItemsState.CurrentExpense(SelectionItemsControl.IsSelectColumnName), Boolean)
        Me.SelectionItemsState.CurrentExpense(SelectionItemsControl.IsSelectColumnName) = Not wasSelected
    End Sub

    Protected Sub SetAllSelected(ByVal selected As Boolean)
        For Each row As DataRow In Me.SelectionItemsState.Rows
            ' Rows without the reserved column are left unchanged instead of throwing.
            If row.Table.Columns.Contains(SelectionItemsControl.IsSelectColumnName) Then
                row(SelectionItemsControl.IsSelectColumnName) = selected
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Команды панели инструментов.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CommandNames

        Public Const SelectAllCommand As String = "SelectAll"
        Public Const UnselectAllCommand As String = "UnselectAll"
        Public Const SelectCurrentRowCommand As String = "SelectCurrentRow"

    End Class

End Class
End Namespace
