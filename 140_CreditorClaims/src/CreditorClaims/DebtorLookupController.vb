Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' View must be a DebtorSelectorForm with a LookupState state, or the casts below throw.
''' </summary>
Public Class DebtorLookupController
    Inherits AMABaseController

    Public ReadOnly Property ParentControl() As DebtorSelectorForm
        Get
            Return CType(View, DebtorSelectorForm)
        End Get
    End Property

    Public ReadOnly Property MyState() As LookupState
        Get
            Return CType(View.State, LookupState)
        End Get
    End Property

    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(Instance, MainController).AMAState
        End Get
    End Property


    Public Sub New(ByVal ownerView As IView)
        MyBase.New(ownerView)
    End Sub

    Public Class CommandNames
        Public Const Search As String = "Search"
    End Class

    Public Overrides Sub DoCommand(ByVal commandId As String)

        ' Disabled commands are dropped before the cursor changes.
        If Not EnabledCommand(commandId) Then
            Exit Sub
        End If
        ParentControl.Cursor = Cursors.WaitCursor
        Try

            ' ResizeCtrl, RClick, BDelete, BInsert and Search stop here and never reach the base;
            ' other ids go to MyBase.DoCommand.
            Select Case commandId
                Case "ResizeCtrl"
                Case "DClick"
                    Me.Close_Click()
                Case "RClick", "BDelete", "BInsert"

                Case "BEnter"
                    Me.Enter_Click()
                Case CommandNames.Search
                Case Else

                    MyBase.DoCommand(commandId)
            End Select
        Catch ex As Exception
            ' Errors are shown, not rethrown, and the Finally block still restores the cursor.
            Alert.ShowErrorBox(ex)

        Finally
            ParentControl.Cursor = Cursors.Default
        End Try
    End Sub

#Region " My Sub"

    ''' <summary>
    ''' Double click goes through the form's OnOkClicked with Nothing arguments before closing;
    ''' Enter only sets DialogResult.OK.
    ''' </summary>
    Private Sub Close_Click()
        ParentControl.OnOkClicked(Nothing, Nothing)
        ParentControl.Close()
    End Sub

    Private Sub Enter_Click()
        ParentControl.DialogResult = DialogResult.OK
        ParentControl.Close()
    End Sub


#End Region

    Public _actions As OBVEVO.UIBase.Action() = New OBVEVO.UIBase.Action() {SearchActionHolder.SearchAction}

#Region "Debtor Sub - 30 -"

    Public Class SearchActionHolder
        ''' <summary>
        ''' Shared, so every controller instance reuses one Action object.
        ''' </summary>
        Public Shared SearchAction As OBVEVO.UIBase.Action = _
            New OBVEVO.UIBase.Action(CommandNames.Search, _
                "", "", _
                ActionTypes.DefaultAction)
    End Class

#End Region


End Class
End Namespace
