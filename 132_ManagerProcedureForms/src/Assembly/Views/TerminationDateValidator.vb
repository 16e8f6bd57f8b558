' Checks the early-termination date typed into a masked box against upper bounds and records the
' outcome in a ValidationContext. ValidateTerminationDate prefers the latest DateFinish among
' additional contracts stored as JSON in the row, and falls back to the row's expiration_date.
' ValidateAgainstProcedureEnd loads the procedure and bounds the date by its continuation or
' finish date. Both methods return without touching the context when the row is missing or the
' mask is incomplete, so a half-typed date leaves earlier validation marks in place.
Imports Newtonsoft.Json
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures

Namespace Assembly.Views
Public Class TerminationDateValidator

    Public Shared Sub ValidateTerminationDate(ByVal ManagerProcedureTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow,
                                                      ByVal Terminated_date_contract As MaskedTextBox,
                                                      ByVal vc As ValidationContext)
        If ManagerProcedureTeamRow Is Nothing Then Exit Sub
        If Not Terminated_date_contract.MaskCompleted Then Exit Sub

        Dim additional_contract As List(Of AdditionalContractInfo) = Nothing

        ' A null or empty column leaves the list as Nothing, which goes straight to the expiration
        ' check below. JSON holding an empty array gives an empty list instead, and that list
        ' reaches the same check further down.
        If Not ManagerProcedureTeamRow.Isadditional_contractNull AndAlso
        Not String.IsNullOrEmpty(ManagerProcedureTeamRow.additional_contract) Then _
        additional_contract =
            JsonConvert.DeserializeObject(Of List(Of AdditionalContractInfo))(ManagerProcedureTeamRow.additional_contract)

        ' The builder is appended to exactly once, on whichever path reports against it, which
        ' completes this shared prefix.
        Dim message = New Text.StringBuilder("Дата досрочного расторжения договора" & vbNewLine &
                                            "не может быть позднее даты окончания" & vbNewLine)

        If additional_contract Is Nothing Then
            ' Comparing a Date to Nothing tests against the default Date value, so a default
            ' expiration date counts as no bound and the box is marked valid.
            If Not ManagerProcedureTeamRow.Isexpiration_dateNull AndAlso ManagerProcedureTeamRow.expiration_date <> Nothing Then
                vc.ValidateDateMax(Terminated_date_contract, ManagerProcedureTeamRow.expiration_date,
                                   message.Append("действия договора").ToString())
                Return
            End If
            vc.MarkValid(Terminated_date_contract)
            Return
        End If

        ' Sorting puts the latest finish date first, so element 0 below is the bound. Contracts
        ' without a DateFinish play no part.
        Dim dataValidContracts = From addCont In additional_contract
                                 Where addCont.DateFinish IsNot Nothing
                                 Order By addCont.DateFinish Descending
                                 Select addCont

        Dim listValidContract = dataValidContracts.ToList
        If listValidContract.Any Then
            Dim dateMaxTerminated = CDate(listValidContract(0).DateFinish)

            ' This compares the date typed in the box. Strictly earlier
            ' passes, and an equal date fails.
            Dim typedDate As Date
            ' Text that fails to parse also falls through to the error.
            If Date.TryParse(Terminated_date_contract.Text, typedDate) AndAlso
                typedDate < dateMaxTerminated Then

                vc.MarkValid(Terminated_date_contract)
                Return
            End If

            ' The count covers only contracts that have a DateFinish. One such contract gets the
            ' singular wording; more get the wording about the last agreement.
            Dim additionalText As String = If(listValidContract.Count = 1,
                                            message.Append("действия дополнительного соглашения").ToString,
                                            message.Append("действия последнего дополнительного соглашения").ToString)
            vc.MarkError(Terminated_date_contract, additionalText)
            Return
        End If

        If Not ManagerProcedureTeamRow.Isexpiration_dateNull AndAlso ManagerProcedureTeamRow.expiration_date <> Nothing Then
            vc.ValidateDateMax(Terminated_date_contract, ManagerProcedureTeamRow.expiration_date,
                                message.Append("действия договора").ToString())
            Return
        End If
        vc.MarkValid(Terminated_date_contract)
    End Sub

    Public Shared Sub ValidateAgainstProcedureEnd(ByVal ManagerProcedureTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow,
                                                        ByVal Terminated_date_contract As MaskedTextBox,
                                                        ByVal vc As ValidationContext)
        If ManagerProcedureTeamRow Is Nothing Then Exit Sub
        If Not Terminated_date_contract.MaskCompleted Then Exit Sub

        Dim managerprocedure As ManagerProcedureDS.ManagerProcedureRow =
           BO.ManagerProcedureBO.GetByManProcId(ManagerProcedureTeamRow.manproc_id).ManagerProcedure.FirstOrDefault

        ' With no procedure row, or with neither date set, the box is left unmarked rather than
        ' marked valid.
        If managerprocedure Is Nothing Then Exit Sub

        If managerprocedure.Isprocedure_continueNull And managerprocedure.Isprocedure_finishNull Then Exit Sub

        ' procedure_continue wins whenever it is set. procedure_finish is used only when no
        ' continuation date exists.
        Dim procedureFinish As Date = If(managerprocedure.Isprocedure_continueNull,
                                          managerprocedure.procedure_finish,
                                          managerprocedure.procedure_continue)

        Dim strerror = "Дата досрочного расторжения договора" & vbNewLine &
                    "не может быть позднее даты окончания процедуры"
        vc.ValidateDateMax(Terminated_date_contract, procedureFinish, strerror)


    End Sub
End Class
End Namespace
