' Shows a modal dialog that describes a contract by its contractor, contract line and amount, and
' lets the user edit an expiration date written as day-month-year. The OK button is enabled only
' while the date text passes the required and date checks, which run again on every edit. The
' shared Show function opens the dialog and returns the parsed date.
Option Strict On
Option Explicit On 

Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI

Public Class FormAskContractExpirationDate

    Public Sub New()
        MyBase.New()

        '(В) Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal ending As Date, ByVal contract As ManagerProcedureTeamDS.ManagerProcedureTeamRow)
        Me.New()

        ' The three parts are each joined with a comma and a line break, so the label shows them
        ' on three lines.
        lblInfo.Text = Data.BO.ManagerProcedureTeamBO.SafeGetContractor(contract, True) & "," & vbCrLf & Data.BO.ManagerProcedureTeamBO.SafeGetContractLine(contract) & "," & vbCrLf & Data.BO.ManagerProcedureTeamBO.SafeGetContractAmount(contract)
        txtDate.Text = Util.GetDate(ending, Util.DateFormat.dmY)
    End Sub

#Region " Служебные функции "

    Private Function Validated() As Boolean
        Dim validationContext As ValidationContext = New ValidationContext(tipValidation)
        validationContext.ValidateRequired(txtDate)
        validationContext.ValidateDate(txtDate)
        Return validationContext.Validated
    End Function

#End Region

#Region " Процедуры событий "

    Private Sub Validating(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.TextChanged
        btnOk.Enabled = Validated()
    End Sub

#End Region

#Region " Конструкторы форм "

    ''' <summary>
    ''' With isTest set, no dialog is shown and ending is returned unchanged. On Cancel the result
    ''' is Nothing, which for a Date is its default value rather than a null. Otherwise the edited
    ''' text is parsed back using the same day-month-year format.
    ''' </summary>
    Public Shared Function Show(ByVal Parent As IWin32Window, ByVal ending As Date, ByVal contract As ManagerProcedureTeamDS.ManagerProcedureTeamRow, Optional ByVal isTest As Boolean = False) As Date
        If isTest Then
            Return ending
        Else
            Using form As FormAskContractExpirationDate = New FormAskContractExpirationDate(ending, contract)

            If form.ShowDialog(Parent) = DialogResult.Cancel Then
                Return Nothing
            Else
                Return Util.ParseDate(form.txtDate.Text, Util.DateFormat.dmY)
            End If
            End Using
        End If
    End Function

#End Region

End Class
