' Checks the early termination date typed in a masked box against limits taken from the team row
' or its procedure, and reports the outcome through a ValidationContext.
' ValidateAdditionalContractDate caps the date by the latest finish date among the additional
' contracts stored as JSON on the row. When none of them has a finish date, it caps the date by
' the contract expiration date. ValidateProcedureFinishDate caps it by the procedure's
' continuation or finish date. Both do nothing until the mask is complete.
Imports OBVEVO.Data
Imports OBVEVO.Common.Validation
Imports System.Windows.Forms
Imports OBVEVO.Domain.Procedures
Imports Newtonsoft.Json

Namespace App.ContractValidation
    Public Class ContractDateValidator

        ''' <summary>
        ''' Проверка даты досрочного расторжения договора
        ''' на соответствие бизнес-проверкам
        ''' </summary>
        ''' <param name="row"></param>
        ''' <param name="ib"></param>
        ''' <param name="range"></param>
        ''' <remarks></remarks>
        Public Shared Sub ValidateAdditionalContractDate(row As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ib As MaskedTextBox, range As ValidationContext)
            ' Nothing is marked while the mask is incomplete, so any earlier mark on ib stays as
            ' it was.
            If row IsNot Nothing AndAlso ib.MaskCompleted Then

                Dim additionalContracts As List(Of AdditionalContractInfo) = Nothing
                If Not row.Isadditional_contractNull AndAlso Not String.IsNullOrEmpty(row.additional_contract) Then
                    additionalContracts = JsonConvert.DeserializeObject(Of List(Of AdditionalContractInfo))(row.additional_contract)
                End If

                ' Each path appends exactly one suffix to the builder, naming which end date was
                ' the limit.
                Dim defaultErrorText = New Text.StringBuilder("Дата досрочного расторжения договора" & vbNewLine & "не может быть позднее даты окончания" & vbNewLine)
                If additionalContracts Is Nothing Then
                    ' Date.MinValue counts as no expiration date, so the field is marked valid
                    ' rather than checked against it.
                    If Not row.Isexpiration_dateNull AndAlso row.expiration_date <> Date.MinValue Then
                        range.ValidateDateMax(ib, row.expiration_date, defaultErrorText.Append("действия договора").ToString())
                    Else
                        range.MarkValid(ib)
                    End If
                Else
                    ' Contracts without a DateFinish are dropped and the rest are sorted latest
                    ' first, so element 0 holds the limiting date.
                    Dim lastContracts As List(Of AdditionalContractInfo) = (From ac In additionalContracts
                                                                            Where ac.DateFinish IsNot Nothing
                                                                            Order By CDate(ac.DateFinish) Descending).ToList
                    If lastContracts.Any Then
                        Dim mDateFinish As Date = CType(lastContracts(0).DateFinish, Date)
                        ' This check uses the date typed in ib. A date equal to the last finish
                        ' date is an error.
                        Dim typedDate As Date
                        ' Example: with finish dates D1 and D2, where D2 is later, mDateFinish is
                        ' D2. A typed date the day before D2 passes. D2 itself, any later date, or
                        ' text that does not parse as a date is an error.
                        If Date.TryParse(ib.Text, typedDate) AndAlso typedDate < mDateFinish Then
                            range.MarkValid(ib)
                        Else
                            ' The wording depends on how many contracts have a finish date: one
                            ' gives the single-agreement text, and two or more name the last
                            ' agreement.
                            Dim errorText As String = If(lastContracts.Count = 1, defaultErrorText.Append("действия дополнительного соглашения").ToString, defaultErrorText.Append("действия последнего дополнительного соглашения").ToString)
                            range.MarkError(ib, errorText)
                        End If
                    Else
                        ' When no contract has a finish date, the same expiration date check runs
                        ' as when there is no list at all.
                        If Not row.Isexpiration_dateNull AndAlso row.expiration_date <> Date.MinValue Then
                            range.ValidateDateMax(ib, row.expiration_date, defaultErrorText.Append("действия договора").ToString())
                        Else
                            range.MarkValid(ib)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Проверка даты досрочного расторжения договора
        ''' на соответствие бизнес-проверкам
        ''' </summary>
        ''' <param name="row"></param>
        ''' <param name="ib"></param>
        ''' <param name="range"></param>
        ''' <remarks></remarks>
        Public Shared Sub ValidateProcedureFinishDate(row As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ib As MaskedTextBox, range As ValidationContext)
            If row IsNot Nothing AndAlso ib.MaskCompleted Then
                ' FirstOrDefault gives Nothing when no procedure row matches, and then no check is
                ' made.
                Dim managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow = (From m As ManagerProcedureDS.ManagerProcedureRow In BO.ManagerProcedureBO.GetByManProcId(row.manproc_id).ManagerProcedure).FirstOrDefault
                If managerProcedureRow IsNot Nothing Then
                    ' The check runs when at least one of the two dates is set. With both null,
                    ' the field is left unmarked.
                    If Not (managerProcedureRow.Isprocedure_continueNull And managerProcedureRow.Isprocedure_finishNull) Then
                        ' The continuation date takes precedence; the finish date is used only
                        ' when the continuation date is null.
                        Dim borderDate = If(managerProcedureRow.Isprocedure_continueNull, managerProcedureRow.procedure_finish, managerProcedureRow.procedure_continue)
                        Dim defaultErrorText As String = "Дата досрочного расторжения договора" & vbNewLine & "не может быть позднее даты окончания процедуры"
                        range.ValidateDateMax(ib, borderDate, defaultErrorText)
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
