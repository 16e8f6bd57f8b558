' Builds, reads, edits and describes the termination agreement that a team row stores as JSON.
' GetTerminationAgreement either deserializes the stored JSON or falls back to CreateAgreement.
' EditTerminationAgreement runs a modal form and returns its model only on OK.
' GetAgreementDescription turns an agreement, or its absence, into a display caption.
Imports OBVEVO.Data
Imports OBVEVO.Domain.ManagerProcedureTeam
Imports Newtonsoft.Json

Namespace Accounts
    Friend Class TerminationAgreementHelper
        ''' <summary>
        ''' Both dates get the same value, so a null input gives an agreement with no dates at all.
        ''' </summary>
        Public Shared Function CreateAgreement(exDate As Date?) As TerminationAgreementInfo
            Dim exTA As New TerminationAgreementInfo() With {
                .Name = "Соглашение о расторжении договора",
                .AgreementDate = exDate,
                .EffectiveDate = exDate}
            Return exTA
        End Function
        Public Shared Function GetTerminationAgreement(row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As TerminationAgreementInfo
            ' A null column and an empty string are handled alike: with no saved JSON, a fresh
            ' default agreement is returned.
            If row.Istermination_agreementNull OrElse String.IsNullOrEmpty(row.termination_agreement) Then
                Dim borderDate As Date? = Nothing
                If Not row.Isterminated_dateNull Then
                    borderDate = row.terminated_date
                End If
                Return CreateAgreement(borderDate)
            Else
                Dim tAgreement As TerminationAgreementInfo = JsonConvert.DeserializeObject(Of TerminationAgreementInfo)(row.termination_agreement)
                ' Whenever the row has a termination date, it replaces the stored effective date,
                ' while the stored agreement date is kept.
                If Not row.Isterminated_dateNull Then tAgreement.EffectiveDate = row.terminated_date
                Return tAgreement
            End If
        End Function
        Public Shared Function EditTerminationAgreement(row As ManagerProcedureTeamDS.ManagerProcedureTeamRow, readOnlyMode As Boolean, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As TerminationAgreementInfo
            ' The Using block disposes the form whatever the dialog result.
            Using taForm As New CreditorClaims.TerminationAgreementForm(row, readOnlyMode)
                taForm.ShowDialog(owner)
                If taForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' Throws InvalidCastException if the base controller does not implement
                    ' MainController.
                    CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SaveTerminationAgreement, Nothing)
                    Return taForm.GetTerminationAgreementModel
                Else
                    ' Cancel or close returns Nothing and sends no statistic, so callers must
                    ' treat Nothing as no change.
                    Return Nothing
                End If
            End Using
        End Function
        Public Shared Function GetAgreementDescription(Optional tAgreement As TerminationAgreementInfo = Nothing) As String
            If tAgreement Is Nothing Then
                Return "Добавить соглашение о расторжении договора"
            Else
                ' Example: a Number of "5" and a set AgreementDate give the name, then " № 5",
                ' then " от " with the date as dd.MM.yyyy. An empty Number or a null date drops
                ' its part.
                Dim sb As New Text.StringBuilder
                sb.Append(tAgreement.Name)
                If Not String.IsNullOrEmpty(tAgreement.Number) Then sb.AppendFormat(" № {0}", tAgreement.Number)
                If tAgreement.AgreementDate IsNot Nothing Then sb.AppendFormat(" от {0}", tAgreement.AgreementDate.Value.ToString("dd.MM.yyyy"))
                Return sb.ToString
            End If
        End Function
    End Class
End Namespace
