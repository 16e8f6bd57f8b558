' Runs string-identified commands for the selection control: column resizing, selecting or
' clearing every row, and toggling the current row. Each command edits the is_select flag in the
' DataTable rows reached through SelectionItemsState. A wait cursor is shown while a command runs,
' and any exception is shown in an error box instead of being passed on.
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class SelectionItemsController
    Inherits AMABaseController

    Public Sub New(ByVal parentView As IView)
        MyBase.New(parentView)

    End Sub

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

    Public Class Commands
        Public Const SelectAll As String = "SelectAll"
        Public Const UnselectAll As String = "UnselectAll"

        Public Const SelectCurrentRow As String = "SelectCurrentRow"
    End Class


    ''' <summary>
    ''' Unknown command ids do nothing. The Finally block restores the cursor even after an error.
    ''' </summary>
    Public Overloads Overrides Sub DoCommand(ByVal commandId As String)

        ParentControl.Cursor = Cursors.WaitCursor

        Try
            Select Case commandId

                Case "ResizeCtrl"
                    OBVEVO.UIBase.BaseXceedListControl.SetXceedColumnWidth(ParentControl.ListItems.Grid, 4)

                Case Commands.SelectAll

                    SetAllSelection(True)

                Case Commands.UnselectAll
                    SetAllSelection(False)

                Case Commands.SelectCurrentRow
                    ToggleCurrentSelection()
            End Select

        Catch ex As Exception

            Alert.ShowErrorBox(ex)

        Finally
            ParentControl.Cursor = Cursors.Default
        End Try

    End Sub

    Protected Sub ToggleCurrentSelection()
        ' With no current row, a click changes nothing.
        If Not SelectionItemsState.IsSelected Then
            Return
        End If

        ' Reads the flag from the DataRow behind the grid row and writes back its opposite, so
        ' False becomes True.
        Dim isSelected As Boolean = CBool(SelectionItemsState.CurrentExpense.Item(SelectionItemsControl.IsSelectColumn))

        SelectionItemsState.CurrentExpense.Item(SelectionItemsControl.IsSelectColumn) = Not isSelected
    End Sub


    Protected Sub SetAllSelection(ByVal value As Boolean)
        For Each row As DataRow In SelectionItemsState.Rows
            ' Rows whose table has no selection column are left unchanged.
            If row.Table.Columns.Contains(SelectionItemsControl.IsSelectColumn) Then
                row.Item(SelectionItemsControl.IsSelectColumn) = value
            End If
        Next
    End Sub

End Class
End Namespace
