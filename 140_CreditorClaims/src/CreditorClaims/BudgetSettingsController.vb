' Handles the commands of BudgetSettingsControl and reaches the view and its BudgetExpenseState
' through typed casts. DoCommand shows a wait cursor, runs the command, reports any exception in
' an error box, and restores the cursor in Finally.
Imports OBVEVO
Imports OBVEVO.Data
Namespace CreditorClaims
Public Class BudgetSettingsController
    Inherits OBVEVO.UIBase.AMABaseController

#Region " Constructors "

    Public Sub New(ByVal view As UIBase.IView)
        MyBase.New(view)
    End Sub

#End Region

#Region " Private Methods Implementation "

    Public ReadOnly Property ParentControl() As BudgetSettingsControl
        Get
            Return DirectCast(Me.View, BudgetSettingsControl)
        End Get
    End Property

    Public ReadOnly Property BudgetSettingsState() As BudgetExpenseState
        Get
            Return DirectCast(Me.View.State, BudgetExpenseState)
        End Get
    End Property

#End Region

#Region " Public Methods Implementation "

    ''' <summary>
    ''' "BEnter", "DClick" and "GridReport" are deliberately handled as no-ops, so they never reach
    ''' the base controller; unknown names fall through to MyBase.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal CommandName As String)
        ParentControl.Cursor = Cursors.WaitCursor
        Try
            Select Case CommandName
                Case "BEnter", "DClick"
                Case "ResizeCtrl"
                    
                    ' Recomputes the grid column widths whenever the control is resized.
                    UIBase.BaseXceedListControl.SetXceedColumnWidth(ParentControl.BudgetSettingsList.Grid, 11)
                    
                Case "GridReport"
                Case Else
                    MyBase.DoCommand(CommandName)
            End Select
        Catch ex As Exception
            Common.Alert.ShowErrorBox(ex)
        Finally
            ParentControl.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

End Class
End Namespace
