Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data

''' <summary>
''' The early termination date of a team member's contract (140 ContractDateValidator, as ProcedureTeamPropsForm and
''' TerminationAgreementForm call it): the date typed in the box must come before the end of the last supplementary
''' agreement. The row still holds the saved date (here none) while the user types.
''' </summary>
Public Class TerminationDateTests

    <Fact>
    Public Sub The_typed_date_is_checked_against_the_last_supplements_end()
        Dim culture = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
        Try
            Dim row = New ManagerProcedureTeamDS().ManagerProcedureTeam.NewManagerProcedureTeamRow()
            row.additional_contract = "[{""dateFinish"":""2024-06-01""}]"
            Using box As New MaskedTextBox("00.00.0000")
                box.Text = "01.07.2024"
                Dim context As New ValidationContext()
                App.ContractValidation.ContractDateValidator.ValidateAdditionalContractDate(row, box, context)
                Assert.False(context.Validated)

                box.Text = "01.05.2024"
                context = New ValidationContext()
                App.ContractValidation.ContractDateValidator.ValidateAdditionalContractDate(row, box, context)
                Assert.True(context.Validated)
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class
