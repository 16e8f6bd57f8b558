' Holds the parameters of one registry run and the elements that render the queue summaries, claim
' rows and payments. Every _Eval here casts its context to RegistryCurrentContext.
' ERegistryCurrentQueue totals one queue by reading each claim's payment history up to DateFinish.
' ERegistryCurrentRow renders one claim and emits an EClaimHistory child for each confirmed
' payment it was given.
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Data
Imports OBVEVO.Common.CS.Reports
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Data.BO
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions

Public Class RegistryCurrentContext
    ''' <summary>
    ''' Claims dated before DateStart are labelled with the past procedure name, the rest with the
    ''' current one.
    ''' </summary>
    Public DateStart As Date
    Public DateFinish As Date
    Public DateAssignedManager As Date
    ''' <summary>
    ''' Upper bound on claim_date for every row and total in the report, and a cap on the award
    ''' cutoff date.
    ''' </summary>
    Public DateProcedureEnd As Date
    Public Data As CreditorRegistryDS
    Public IsPhysicalProcedure As Boolean
    ''' <summary>
    ''' Switches on the collapsing of eleventh-queue manager awards into one row per contact.
    ''' </summary>
    Public GroupAward As Boolean
    Public ProcedureId As Guid
    Public PrintClaimDate As Boolean
    Public PrintClaimProcedure As Boolean
    Public OnlyNotPayedClaims As Boolean
    Public DeptorName As String
    Public ManagerTitle As String
    Public ManagerShortname As String
    ''' <summary>
    ''' Defaults to an empty string, while the other string fields start as Nothing.
    ''' </summary>
    Public CreditorName As String = String.Empty
End Class

''' <summary>
''' Renders one payment: its index, amount, remaining debt, and a text made of the payment date and
''' comment.
''' </summary>
Public Class EClaimHistory
    Inherits Element

    Protected _hist_row As CreditorClaimHistoryRow
    Protected _index As Integer
    Protected _isGroupOfAward As Boolean = False
    <ElementAttribute("index", "")>
    Protected index As Attribute
    <ElementAttribute("payment", "")>
    Protected payment As Attribute
    <ElementAttribute("payment_docs", "")>
    Protected payment_docs As Attribute
    <ElementAttribute("payments_sum", "")>
    Protected payments_sum As Attribute

    Protected Overrides Sub _Eval(ByVal context As Object)
        index.Value = _index
        payment.Value = _hist_row.sum_paid
        ' Если выводим группу "Вознаграждение финансовому управляющему", то не заполняем поле номера документа.
        If Not _isGroupOfAward Then
            payment_docs.Value = _hist_row.date_paid.ToShortDateString()
        End If

        payments_sum.Value = _hist_row.sum_rest
        ' In a grouped award row the comment already lists the payment dates built by DoGrouping,
        ' so no ", " separator is added before it.
        If Not String.IsNullOrEmpty(_hist_row.comment) Then
            If Not _isGroupOfAward Then
                payment_docs.Value += ", "
            End If
            payment_docs.Value += _hist_row.comment
        End If

    End Sub

    Public Sub New(ByVal hist As CreditorClaimHistoryRow, ByVal index As Integer, Optional isGroupOfAward As Boolean = False)
        MyBase.New("claim_history", ElementKind.tag)

        _hist_row = hist
        _index = index
        _isGroupOfAward = isGroupOfAward
    End Sub

End Class

''' <summary>
''' Renders one claim as a registry row. Its payments come either from a dataset or from an array,
''' depending on which constructor was used.
''' </summary>
Public Class ERegistryCurrentRow
    Inherits Element

    ''' <summary>
    ''' Public because ERegistryCurrent.SortRows reads its queue and dates and rewrites number_line
    ''' before evaluation.
    ''' </summary>
    Public _claim_row As CreditorClaimRow
    Protected _history As CreditorRegistryDS
    Protected _historyArray As CreditorClaimHistoryRow()
    Protected _isGroupOfAward As Boolean = False
    <ElementAttribute("queue", "")>
    Protected queue As Attribute
    <ElementAttribute("number", "")>
    Protected number As Attribute
    <ElementAttribute("name_address", "")>
    Protected name_address As Attribute
    <ElementAttribute("date_incl", "")>
    Protected date_incl As Attribute
    <ElementAttribute("debt_char", "")>
    Protected debt_char As Attribute
    <ElementAttribute("incl_found", "")>
    Protected incl_found As Attribute
    <ElementAttribute("curr_debt", "")>
    Protected curr_debt As Attribute
    <ElementAttribute("commitment", "")>
    Protected commitment As Attribute
    <ElementAttribute("claim_date", "")>
    Protected claim_date As Attribute
    <ElementAttribute("claim_reason", "")>
    Protected claim_reason As Attribute
    <ElementAttribute("claim_procedure", "")>
    Protected claim_procedure As Attribute

    Protected Overrides Sub _Eval(ByVal context As Object)
        queue.Value = _claim_row._queue
        If Not _claim_row.Isnumber_lineNull Then
            number.Value = _claim_row.number_line
        Else
            number.Value = ""
        End If
        name_address.Value = _claim_row._name

        Dim contact_address As String
        ' The address is fetched for every row at evaluation time and is appended only when it is
        ' non-empty.
        contact_address = OBVEVO.Data.BO.ContactBO.GetContactAddress(_claim_row._contact_id)
        If Not String.IsNullOrEmpty(contact_address) Then
            name_address.Value += ", " + contact_address
        End If
        If Not _claim_row.Isdate_inNull Then
            date_incl.Value = _claim_row.date_in.ToShortDateString()
        End If
        commitment.Value = _claim_row.commitment

        debt_char.Value = _claim_row.claim
        incl_found.Value = _claim_row.reason

        curr_debt.Value = _claim_row.claim_sum
        If Not _claim_row.Isclaim_dateNull Then
            claim_date.Value = _claim_row.claim_date.ToShortDateString()
        End If
        claim_reason.Value = _claim_row.claim

        Dim context_reg = CType(context, RegistryCurrentContext)
        ' An undated claim, or one dated on or after DateStart, gets the current procedure name.
        If Not _claim_row.Isclaim_dateNull AndAlso context_reg.DateStart > _claim_row.claim_date Then
            claim_procedure.Value = DBCommon.GetPastProcedureName(context_reg.ProcedureId)
        Else
            claim_procedure.Value = DBCommon.GetCurrentProcedureName(context_reg.ProcedureId)
        End If

        ' idx counts only confirmed payments, so indexes run 0, 1, 2… without gaps.
        Dim idx As Integer = 0
        ' A Nothing dataset means the array constructor was used.
        If _history Is Nothing Then
            For Each _history_row In _historyArray
                If _history_row._outcome_is_confirmed = True Then
                    Me.AppendChild(New EClaimHistory(_history_row, idx, _isGroupOfAward))
                    idx += 1
                End If
            Next
        Else
            For Each _history_row In _history.CreditorClaimHistory

                If _history_row._outcome_is_confirmed = True Then
                    Me.AppendChild(New EClaimHistory(_history_row, idx, _isGroupOfAward))
                    idx += 1
                End If
            Next
        End If
    End Sub

    Public Sub New(ByVal row As CreditorClaimRow, ByVal history As CreditorRegistryDS)
        MyBase.New("registry_current_row", ElementKind.tag)

        _claim_row = row
        _history = history
    End Sub


    ''' <summary>
    ''' Used by DoGrouping with a one-element array, or an empty array when there are no payments.
    ''' </summary>
    Public Sub New(ByVal row As CreditorClaimRow, ByVal history As CreditorClaimHistoryRow(), Optional isGroupOfAward As Boolean = False)
        MyBase.New("registry_current_row", ElementKind.tag)

        _claim_row = row
        _historyArray = history
        _isGroupOfAward = isGroupOfAward
    End Sub

End Class

''' <summary>
''' Per-queue summary: the debt, payments and remainder of one queue, computed straight from the
''' data when evaluated.
''' </summary>
Public Class ERegistryCurrentQueue
    Inherits Element

    Private _queue As Integer

    <ElementAttribute("queue", "")>
    Protected queue As Attribute
    <ElementAttribute("curr_debt_total", "")>
    Protected curr_debt_total As Attribute
    <ElementAttribute("payment_total", "")>
    Protected payment_total As Attribute
    <ElementAttribute("payment_rest", "")>
    Protected payment_rest As Attribute


    Protected Overrides Sub _Eval(ByVal context As Object)
        Dim rag_context As RegistryCurrentContext = CType(context, RegistryCurrentContext)

        queue.Eval(_queue)

        Dim curr_debt_total_rest_for_group As Decimal = 0
        Dim payment_total_rest_for_group As Decimal = 0


        ' Covers temporary, competitive and financial manager awards, in either grammatical case,
        ' matched without regard to letter case.
        Dim DecisionPatern As String = "вознаграждение\s(временно|конкурсно|финансово)(го|му)\sуправляюще(го|му).*"

        ' Reads the original claim table, so grouped award claims are counted one by one here
        ' rather than as collapsed rows.
        For Each _row As CreditorClaimRow In rag_context.Data.CreditorClaim
            ' в выходном реестре не должно быть не включенных
            If _row.include = True And _row._queue = _queue AndAlso _row.claim_date <= rag_context.DateProcedureEnd Then


                ' Under GroupAward, queue-11 award claims dated after the earlier of month end and
                ' DateProcedureEnd are skipped, matching the cutoff DoGrouping uses.
                If rag_context.GroupAward = True AndAlso _row._queue = 11 Then
                    If Regex.IsMatch(_row.commitment, DecisionPatern, RegexOptions.IgnoreCase) Then
                        'вознаграждения отражаются в реестре
                        Dim primer = ERegistryCurrent.GetLastDayCurrentMonth()
                        If primer > rag_context.DateProcedureEnd Then
                            primer = rag_context.DateProcedureEnd
                        End If
                        If _row.claim_date > primer Then
                            Continue For
                        End If
                    End If

                End If

                ' Debt counts the full claim_sum; payments add only confirmed history entries up
                ' to DateFinish.
                curr_debt_total_rest_for_group = curr_debt_total_rest_for_group + _row.claim_sum
                Dim _history As CreditorRegistryDS = New CreditorRegistryDS
                CreditorClaimHistoryBO.GetListByClaimID(_row.claim_id, rag_context.DateFinish, _history, Nothing)
                CreditorClaimHistoryBO.FillOutcomeIsConfirmed(_history)
                ''Внутрений цикл
                For Each _history_row As CreditorClaimHistoryRow In _history.CreditorClaimHistory
                    If _history_row._outcome_is_confirmed Then
                        payment_total_rest_for_group = payment_total_rest_for_group + _history_row.sum_paid
                    End If
                Next
            End If
        Next

        ' Remainder is debt minus confirmed payments: for example, 8000 minus 2500 gives 5500.
        payment_rest.Value = curr_debt_total_rest_for_group - payment_total_rest_for_group

        curr_debt_total.Value = curr_debt_total_rest_for_group
        payment_total.Value = payment_total_rest_for_group

    End Sub

    Public Sub New(ByVal queue As Integer)
        MyBase.New("registry_current_queue", ElementKind.tag)

        _queue = queue

    End Sub

End Class
