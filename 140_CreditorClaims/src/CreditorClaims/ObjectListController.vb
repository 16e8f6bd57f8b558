' Abstract base controller for object list views that decides which commands are enabled and sends
' them to overridable add, edit and delete hooks. Subclasses supply ToolBarActions, which the
' control uses to build its toolbar, and fill in DoAdd, DoEdit and DoDelete. DoCommand first
' checks EnabledCommand, so edit and delete commands do nothing unless the view state has a
' current row.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public MustInherit Class ObjectListController
    Inherits AMABaseController

    Public Class CommandNames

        Public Const AddCommandName As String = "Add"
        Public Const EditCommandName As String = "Edit"
        Public Const DeleteCommandName As String = "Delete"

    End Class

    Public Class Actions2
        ''' <summary>
        ''' Shared Action instances whose command names match the "Add", "Edit" and "Delete" cases
        ''' handled in DoCommand.
        ''' </summary>
        Public Shared AddAction As New OBVEVO.UIBase.Action("Add", "Добавить", "new.gif")
        Public Shared EditAction As New OBVEVO.UIBase.Action("Edit", "Редактировать", "edit.gif")
        Public Shared DeleteAction As New OBVEVO.UIBase.Action("Delete", "Удалить", "del.gif")
    End Class

    ''' <summary>
    ''' Read by ObjectListControl.InitView to build the action toolbar.
    ''' </summary>
    Public MustOverride ReadOnly Property ToolBarActions() As OBVEVO.UIBase.Action()

    Public Sub New(ByVal V As IView)
        MyBase.New(V)
    End Sub

    Public ReadOnly Property ParentControl() As ObjectListControl
        Get
            Return CType(Me.View, ObjectListControl)
        End Get
    End Property

    Public ReadOnly Property ObjectListState() As ObjectListViewState
        Get
            Return CType(Me.View.State, ObjectListViewState)
        End Get
    End Property

    Public Overrides Function EnabledCommand(ByVal Command As String) As Boolean
        Select Case Command

            ' Edit and delete commands need a selected row; "Add" and "BInsert" fall to the base
            ' rule.
            Case "BDelete", "BEnter", "Edit", "Delete"
                Return ObjectListState.CurrentRow IsNot Nothing

            Case Else
                Return MyBase.EnabledCommand(Command)
        End Select
    End Function


    Public Overrides Function CheckedCommand(ByVal Command As String) As Boolean
        ' No command of this controller is ever shown as checked.
        Return False
    End Function

    Private Function IsGroupShows(ByVal Grid As OBVEVO.UIBase.BaseXceedListControl, ByVal Column As String) As Boolean
        ' With no group templates there is no grouping, so the result is False; otherwise only the
        ' first template's GroupBy is compared.
        If Grid.Grid.GroupTemplates.Count = 0 Then
            Return False
        End If
        Return Grid.Grid.GroupTemplates(0).GroupBy = Column
    End Function


#Region " ************ Command Manager ************ "

    Public Overrides Sub DoCommand(ByVal Command As String)
        ' A disabled command is ignored without any message.
        If EnabledCommand(Command) Then
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                Select Case Command
                    ' These commands are accepted but do nothing here, and they are not passed to
                    ' the base class.
                    Case "RClick", "ResizeCtrl"
                    Case "BDelete", "Delete"
                        DoDelete()
                    Case "BInsert", "Add"
                        DoAdd()
                    Case "DClick", "BEnter", "Edit"
                        DoEdit()
                    Case Else
                        MyBase.DoCommand(Command)
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Empty hooks for subclasses; the default is to do nothing.
    ''' </summary>
    Protected Overridable Sub DoAdd()
    End Sub

    Protected Overridable Sub DoEdit()
    End Sub

    Protected Overridable Sub DoDelete()
    End Sub

#End Region

End Class
End Namespace
