' Controller and state for a user lookup dialog. The controller handles grid commands: it confirms
' the dialog on double-click or Enter, ignores the others this lookup does not use and passes the
' rest to the base. The state tracks the current grid row, notifies the form's toolbar whenever
' that row changes and maps the row back to a typed user row.
Imports OBVEVO.Common

Public Class UserLookupController : Inherits AMABaseController
    Public Sub New(view As IView)
        MyBase.new(view)
    End Sub

    Public ReadOnly Property ParentControl As FormUserLookup
        Get
            Return CType(Me.View, FormUserLookup)
        End Get
    End Property

    Public Class Commands
        Public Const Search As String = "Search"
    End Class

    Public Class Actions
        ''' <summary>
        ''' Because this field is Shared, every controller instance exposes the same Search action
        ''' object through ToolbarActions.
        ''' </summary>
        Public Shared Search As New Action(Commands.Search, "", "", ActionTypes.TextBox)
    End Class

    Public Overrides Function EnabledCommand(command As String) As Boolean
        Return MyBase.EnabledCommand(command)
    End Function

    Public Overrides Sub DoCommand(command As String)
        ' A disabled command returns before the wait cursor is set, so no cursor restore is needed
        ' on this path.
        If EnabledCommand(command) = False Then Return
        Me.ParentControl.Cursor = Cursors.WaitCursor

        Try
            Select Case command
                Case "DClick", "BEnter"
                    DoSelectUser()
                Case "RClick", "BDelete", "BInsert", "ResizeCtrl", "Search"
                    ' These commands are accepted but ignored here; Finally still restores the
                    ' cursor after this Return.
                    Return
                Case Else
                    MyBase.DoCommand(command)
            End Select

        Catch ex As Exception
            ' Errors from a command are shown to the user instead of propagating to the view.
            Alert.ShowErrorBox(ex, Nothing)
        Finally
            Me.ParentControl.Cursor = Cursors.Default
        End Try
    End Sub

    Public ToolbarActions() As Action = {Actions.Search}


    Private Sub DoSelectUser()
        ' DialogResult is set before Close so that the caller can read OK as the confirmed
        ' selection.
        Me.ParentControl.DialogResult = DialogResult.OK
        Me.ParentControl.Close()
    End Sub
End Class

Public Class UserLookupState : Inherits BaseState
    Public LastUserId As Long = -1
    Private mCurrentRow As Xceed.Grid.DataRow

    Public Sub New(view As IView)
        MyBase.new(view)
    End Sub

    Public ReadOnly Property ParentControl As FormUserLookup
        Get
            Return CType(Me.View, FormUserLookup)
        End Get
    End Property

    Public Property CurrentRow As Xceed.Grid.DataRow
        Get
            Return mCurrentRow
        End Get
        Set(value As Xceed.Grid.DataRow)
            mCurrentRow = value
            ' Every assignment, including Nothing or the same row again, raises
            ' CurrentItemChanged_ToolBar for the form's toolbar.
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", Me.ParentControl.UserSelectorToolbar)
        End Set
    End Property

    Public ReadOnly Property CurrentUser As OBVEVO.Data.UserDS.UserRow
        Get
            ' Takes the table row at the grid row's Index, so it relies on the grid order matching
            ' the bound UserDataTable and needs a current row; check IsSelected first.
            Return CType(CType(Me.CurrentRow.GridControl.DataSource, OBVEVO.Data.UserDS.UserDataTable)(Me.CurrentRow.Index), OBVEVO.Data.UserDS.UserRow)
        End Get
    End Property

    Public ReadOnly Property IsSelected As Boolean
        Get
            Return Me.CurrentRow IsNot Nothing
        End Get
    End Property
End Class
