' Builds, loads, edits and titles termination agreements that are kept as JSON in a
' ManagerProcedureTeam row's termination_agreement column. LoadAgreement deserializes that JSON.
' When the JSON is absent, LoadAgreement falls back to CreateAgreementOnDate, seeded from
' terminated_date. EditAgreement hands the row to a modal form and returns that form's model only
' on OK. BuildAgreementTitle turns a model, or its absence, into display text. All members are
' shared and keep no state.
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Domain.ManagerProcedureTeam
Imports Newtonsoft.Json
Imports OBVEVO.Common.NullSafeTypeConverter
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase
Imports ManagerProcedureForms

Namespace Accounting
Friend Class TerminationAgreementHelper


    ''' <summary>
    ''' Both dates start equal to the given date, so a Nothing argument yields an agreement with no
    ''' dates at all.
    ''' </summary>
    Public Shared Function CreateAgreementOnDate(ByVal AgreementDate As Date?) As TerminationAgreementInfo

        Dim info = New TerminationAgreementInfo() With
            {
                .Name = "Соглашение о расторжении договора",
                .AgreementDate = AgreementDate,
                .EffectiveDate = AgreementDate
            }

        Return info

    End Function

    Public Shared Function LoadAgreement(ByVal mpt As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As TerminationAgreementInfo
        Dim Termination As TerminationAgreementInfo

        'если соглашение не сохраняли, то создаем его на основе даты расторжения
        If mpt.Istermination_agreementNull() OrElse String.IsNullOrEmpty(mpt.termination_agreement) Then
            Dim AgreementDate As Date? = Nothing
            If Not mpt.Isterminated_dateNull() Then AgreementDate = mpt.terminated_date
            Return CreateAgreementOnDate(AgreementDate)
        End If

        Dim dto As TerminationAgreementInfo = JsonConvert.DeserializeObject(Of TerminationAgreementInfo)(mpt.termination_agreement)
        ' Whenever the row's terminated_date is set, it overrides the stored effective date. The
        ' stored AgreementDate, Number and Name stay as saved.
        If Not mpt.Isterminated_dateNull() Then dto.EffectiveDate = mpt.terminated_date
        Termination = dto
        Return Termination
    End Function

    Public Shared Function EditAgreement(ByVal mpt As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ByVal isCreditorClaim As Boolean, Optional owner As IWin32Window = Nothing) As TerminationAgreementInfo

        Using frm As New TerminationAgreementForm(mpt, isCreditorClaim)

            frm.ShowDialog(owner)
            ' The Return inside Using reads the model before the form is disposed. Any other
            ' dialog result ends in Nothing below.
            If (frm.DialogResult = DialogResult.OK) Then
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SaveTerminationAgreement, Nothing)
                Return frm.GetTerminationAgreementModel
            End If

        End Using

        Return Nothing
    End Function

    Public Shared Function BuildAgreementTitle(Optional ByVal model As TerminationAgreementInfo = Nothing) As String

        If model Is Nothing Then
            Return "Добавить соглашение о расторжении договора"

        Else
            Dim TextTermination = New Text.StringBuilder()

            TextTermination.Append(model.Name)

            ' For example, Number "12" with no AgreementDate gives the Name followed by " № 12". A
            ' date would add " от " plus the date in dd.MM.yyyy form.
            If Not String.IsNullOrEmpty(model.Number) Then TextTermination.AppendFormat(" № {0}", model.Number)
            If model.AgreementDate.HasValue Then TextTermination.AppendFormat(" от {0}", model.AgreementDate.Value.ToString("dd.MM.yyyy"))

            Return TextTermination.ToString()
        End If


    End Function
End Class
End Namespace
