' Runs the grid commands for the budget settings view and shows a wait cursor while each one runs.
' Commands it does not handle go to AMABaseController, and any exception is shown in an error box
' instead of being passed on.
Imports OBVEVO.UIBase
Imports OBVEVO.Common

Namespace ManagerProcedureForms
Public Class BudgetSettingsController
    Inherits AMABaseController

#Region "Construct and Destruct"

    Public Sub New(ByVal view As IView)
        MyBase.New(view)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' DirectCast throws InvalidCastException if the view given to the constructor is not a
    ''' BudgetSettingsView.
    ''' </summary>
    Public Shadows ReadOnly Property ParentControl() As BudgetSettingsView
        Get
            Return DirectCast(View, BudgetSettingsView)
        End Get
    End Property

    Public ReadOnly Property BudgetSettingsState() As BudgetRowState
        Get
            Return DirectCast(View.State, BudgetRowState)
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Overrides Sub DoCommand(ByVal command As String)
        ParentControl.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Try
            ' "BEnter", "DClick" and "GridReport" are caught here on purpose so that they do
            ' nothing and never reach the base controller.
            Select Case command
                Case "BEnter", "DClick"
                Case "ResizeCtrl"
                    BaseXceedListControl.SetXceedColumnWidth(ParentControl.BudgetSettingsList.Grid, 11)
                Case "GridReport"
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
        Finally
            ' Finally puts the default cursor back even after an error or a no-op command.
            ParentControl.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

#End Region

End Class
End Namespace
