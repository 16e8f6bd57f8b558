' Builds the current-claims registry report. ERegistryCurrent._Eval first appends one
' ERegistryCurrentQueue summary per queue, then turns claim rows into ERegistryCurrentRow
' elements, numbers them and appends them queue by queue, and finally fills totals and header
' attributes from the RegistryCurrentContext. When GroupAward is set, eleventh-queue manager
' awards are first collapsed by DoGrouping into one row per contact and award kind, and the
' remaining claims are added afterwards. Two running sums, debt and payments, are updated both by
' DoGrouping through ByRef and by the main loop, and together they produce curr_debt_total,
' payment_total and payment_rest.
Imports System.Text.RegularExpressions
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Reports.CS.ReportLib

Public Class ERegistryCurrent
	Inherits CS.ReportLib.Element

#Region "Реквизиты документа"
	<ElementAttribute("start_date", "«__» _____ 20__ г.")>
	Protected periodstart As Attribute
	<ElementAttribute("fin_date", "«__» _____ 20__ г.")>
	Protected periodfinish As Attribute
	<ElementAttribute("curr_debt_total", "")>
	Protected curr_debt_total As Attribute
	<ElementAttribute("payment_total", "")>
	Protected payment_total As Attribute
	<ElementAttribute("payment_rest", "")>
	Protected payment_rest As Attribute

	<ElementAttribute("is_physical_procedure", "")>
	Protected is_physical_procedure As Attribute

	<ElementAttribute("print_claim_date", "")>
	Protected print_claim_date As Attribute

	<ElementAttribute("print_claim_procedure", "")>
	Protected print_claim_procedure As Attribute

	<ElementAttribute("only_not_payed_claims", "")>
	Protected only_not_payed_claims As Attribute

	<ElementAttribute("date_print", "«__» _____ 20__ г.")>
	Protected date_print As Attribute
	<ElementAttribute("deptor_name", "")>
	Protected deptor_name As Attribute
	<ElementAttribute("managertitle", "")>
	Protected managertitle As Attribute
	<ElementAttribute("managershortname", "")>
	Protected managershortname As Attribute

	<ElementAttribute("creditor_name", "")>
	Protected creditor_name As Attribute

#End Region

	''' <summary>
	''' Shared and public, so assigning another ITimeProvider changes the "current month" used here
	''' and by ERegistryCurrentQueue.
	''' </summary>
	Public Shared TimeProvider As ITimeProvider = New SimpleTimeProvider()

	Public Sub New()
		MyBase.New("registry_current", ElementKind.Element, "Реестр текущих требований")
		MyBase.Value = "registry_current"
	End Sub

	Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
		MyBase.New(name, kind, desc)
	End Sub

	''' <summary>
	''' For a BaseGenerator, every attribute of c takes its value from the generator's parameters;
	''' any other d leaves c unchanged.
	''' </summary>
	Friend Shared Sub DoCalc(ByVal c As AMAElement, ByVal d As Object)
		If TypeOf d Is BaseGenerator Then
			Dim gn As BaseGenerator = CType(d, BaseGenerator)
			For Each a As Attribute In c.GetAttributes()
				a.XSetValueByParams(gn)
			Next
		End If
	End Sub

	Protected Overrides Sub _Eval(ByVal context As Object)
		' The context must be a RegistryCurrentContext; any other type makes CType throw.
		Dim registryCurrentContext = CType(context, RegistryCurrentContext)
		periodstart.Eval(registryCurrentContext.DateStart.ToShortDateString())
		periodfinish.Eval(registryCurrentContext.DateFinish.ToShortDateString())

		' Queue summaries are appended before any row, so they come first among the children;
		' SortRows later appends rows for these same five queues.
		AppendChild(New ERegistryCurrentQueue(DBCommon.CreditorRegistryQueueType.EleventhQueue))
		AppendChild(New ERegistryCurrentQueue(DBCommon.CreditorRegistryQueueType.EleventhProlongQueue))
		AppendChild(New ERegistryCurrentQueue(DBCommon.CreditorRegistryQueueType.TwelfthQueue))
		AppendChild(New ERegistryCurrentQueue(DBCommon.CreditorRegistryQueueType.ThirteenthQueue))
		AppendChild(New ERegistryCurrentQueue(DBCommon.CreditorRegistryQueueType.ThirdQueueWithoutRights))
		Dim rowlist As New List(Of ERegistryCurrentRow)
		Dim currdebtsum As Decimal = 0D
		Dim paymentsum As Decimal = 0D

		' The four patterns match award descriptions for each kind of manager, in either
		' grammatical case. They are matched case-insensitively and unanchored, so the phrase can
		' sit anywhere in commitment.
		Dim temporaryManRexExp = "вознаграждение\sвременно(го|му)\sуправляюще(го|му).*"
		Dim competitionManRexExp = "вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*"
		Dim financialManRexExp = "вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*"
		Dim externalManRexExp = "вознаграждение\sвнешне(го|му)\sуправляюще(го|му).*"
		' DoGrouping overwrites claim_sum, commitment, claim and claim_date on rows it collapses.
		' Working on a copy keeps Data.CreditorClaim intact for the second pass below and for
		' ERegistryCurrentQueue.
		Dim dt = CType(registryCurrentContext.Data.CreditorClaim.Copy(), CreditorRegistryDS.CreditorClaimDataTable)
		If registryCurrentContext.GroupAward Then
			'Временные управляющие
			Dim countgroups = 0
			Dim tmp = From g In dt Where g.include AndAlso g._queue = DBCommon.CreditorRegistryQueueType.EleventhQueue AndAlso
			          Regex.IsMatch(g.commitment, temporaryManRexExp, RegexOptions.IgnoreCase)
			' One group per contact, so each manager gets one collapsed row per award kind.
			Dim resultGrouped As IList = tmp.GroupBy(Function(res) res._contact_id).ToList()
			For Each group As IList(Of CreditorRegistryDS.CreditorClaimRow) In resultGrouped
				Me.DoGrouping(registryCurrentContext, group, currdebtsum, paymentsum, rowlist,
				              "Вознаграждение временного управляющего",
				              resultGrouped.Count = countgroups AndAlso
				              (DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                           DBCommon.ManagerProcedureType.ObservationNew) _
				               OrElse DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                                  DBCommon.ManagerProcedureType.Observation)))
				' The counter is not reset between the four award kinds, so it keeps counting
				' groups across all of them.
				countgroups = countgroups + 1
			Next
			'Конкурсные управляющие
			tmp = From g In dt Where g.include AndAlso g._queue = DBCommon.CreditorRegistryQueueType.EleventhQueue AndAlso
			      Regex.IsMatch(g.commitment, competitionManRexExp, RegexOptions.IgnoreCase)
			resultGrouped = tmp.GroupBy(Function(res) res._contact_id).ToList()
			For Each group As IList(Of CreditorRegistryDS.CreditorClaimRow) In resultGrouped
				Me.DoGrouping(registryCurrentContext, group, currdebtsum, paymentsum, rowlist,
				              "Вознаграждение конкурсного управляющего",
				              resultGrouped.Count = countgroups AndAlso
				              (DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                           DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) _
				               OrElse DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                                  DBCommon.ManagerProcedureType.CompetitiveProceedings)))
				countgroups = countgroups + 1
			Next
			'Финансовые управляющие
			tmp = From g In dt Where g.include AndAlso g._queue = DBCommon.CreditorRegistryQueueType.EleventhQueue AndAlso
			      Regex.IsMatch(g.commitment, financialManRexExp, RegexOptions.IgnoreCase)
			resultGrouped = tmp.GroupBy(Function(res) res._contact_id).ToList()
			For Each group As IList(Of CreditorRegistryDS.CreditorClaimRow) In resultGrouped
				Me.DoGrouping(registryCurrentContext, group, currdebtsum, paymentsum, rowlist,
				              "Вознаграждение финансового управляющего",
				              resultGrouped.Count = countgroups AndAlso
				              (DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                           DBCommon.ManagerProcedureType.DebtRestructuring) _
				               OrElse DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                                  DBCommon.ManagerProcedureType.PropertyRealization)))
				countgroups = countgroups + 1
			Next
			'Внешние управляющие
			tmp = From g In dt Where g.include AndAlso g._queue = DBCommon.CreditorRegistryQueueType.EleventhQueue AndAlso
			      Regex.IsMatch(g.commitment, externalManRexExp, RegexOptions.IgnoreCase)
			resultGrouped = tmp.GroupBy(Function(res) res._contact_id).ToList()
			For Each group As IList(Of CreditorRegistryDS.CreditorClaimRow) In resultGrouped
				Me.DoGrouping(registryCurrentContext, group, currdebtsum, paymentsum, rowlist,
				              "Вознаграждение внешнего управляющего",
				              resultGrouped.Count = countgroups AndAlso
				              (DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                           DBCommon.ManagerProcedureType.ExternalManagementNew) _
				               OrElse DBCommon.CheckProcedureType(registryCurrentContext.ProcedureId,
				                                                  DBCommon.ManagerProcedureType.ExternalManagement)))
				countgroups = countgroups + 1
			Next
		End If
		Dim src As List(Of CreditorRegistryDS.CreditorClaimRow)
		If registryCurrentContext.GroupAward Then
			'Не попавшие в начисления
			src =
				(From g In registryCurrentContext.Data.CreditorClaim
					Where (g._queue = DBCommon.CreditorRegistryQueueType.EleventhQueue AndAlso
					       Not Regex.IsMatch(g.commitment, temporaryManRexExp, RegexOptions.IgnoreCase) AndAlso
					       Not Regex.IsMatch(g.commitment, competitionManRexExp, RegexOptions.IgnoreCase) AndAlso
					       Not Regex.IsMatch(g.commitment, financialManRexExp, RegexOptions.IgnoreCase) AndAlso
					       Not Regex.IsMatch(g.commitment, externalManRexExp, RegexOptions.IgnoreCase)) _
						OrElse g._queue > DBCommon.CreditorRegistryQueueType.EleventhQueue).ToList()
		Else
			src = registryCurrentContext.Data.CreditorClaim.ToList()
		End If
		For Each r As CreditorRegistryDS.CreditorClaimRow In src
			' A claim's debt is counted only when it is included, in a queue up to 15 and dated no
			' later than DateProcedureEnd; its full claim_sum is added before any payment is
			' looked at.
			If r.include AndAlso r._queue <= 15 AndAlso r.claim_date <= registryCurrentContext.DateProcedureEnd Then
				currdebtsum = currdebtsum + r.claim_sum

				Dim dshistory = New CreditorRegistryDS()
				Data.BO.CreditorClaimHistoryBO.GetListByClaimID(r.claim_id, registryCurrentContext.DateFinish, dshistory, Nothing)
				Data.BO.CreditorClaimHistoryBO.FillOutcomeIsConfirmed(dshistory)
				'расчет
				If dshistory.CreditorClaimHistory.Any() Then
					' Walks backwards so that removing an unconfirmed entry does not shift the
					' rows still to be visited.
					For index = dshistory.CreditorClaimHistory.Count - 1 To 0 Step -1
						Dim creditorClaimHistoryRow = dshistory.CreditorClaimHistory(index)
						If Not creditorClaimHistoryRow._outcome_is_confirmed Then _
							dshistory.CreditorClaimHistory.RemoveCreditorClaimHistoryRow(creditorClaimHistoryRow)
					Next
				End If
				' Commits the removals, so the dataset handed to the row element holds confirmed
				' payments only.
				dshistory.AcceptChanges()
				rowlist.Add(New ERegistryCurrentRow(r, dshistory))
				' Running remainder per payment: a 1000 claim with payments of 300 then 200 gets
				' sum_rest 700, then 500.
				Dim sumClaimPaid As Decimal = r.claim_sum
				For Each creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow In _
					dshistory.CreditorClaimHistory
					If creditorClaimHistoryRow._outcome_is_confirmed Then
						paymentsum = paymentsum + creditorClaimHistoryRow.sum_paid
						sumClaimPaid = sumClaimPaid - creditorClaimHistoryRow.sum_paid
						creditorClaimHistoryRow.sum_rest = sumClaimPaid
					End If
				Next
			End If
		Next
		'Обороты группируются и выстраиваются
		Me.SortRows(rowlist, DBCommon.CreditorRegistryQueueType.EleventhQueue)
		Me.SortRows(rowlist, DBCommon.CreditorRegistryQueueType.EleventhProlongQueue)
		Me.SortRows(rowlist, DBCommon.CreditorRegistryQueueType.TwelfthQueue)
		Me.SortRows(rowlist, DBCommon.CreditorRegistryQueueType.ThirteenthQueue)
		Me.SortRows(rowlist, DBCommon.CreditorRegistryQueueType.ThirdQueueWithoutRights)
		' Overall remainder: for example, debt 10000 with 3500 paid gives 6500.
		payment_rest.Value = currdebtsum - paymentsum
		curr_debt_total.Eval(CStr(currdebtsum))
		payment_total.Eval(CStr(paymentsum))
		is_physical_procedure.Value = registryCurrentContext.IsPhysicalProcedure
		print_claim_date.Value = registryCurrentContext.PrintClaimDate
		print_claim_procedure.Value = registryCurrentContext.PrintClaimProcedure
		only_not_payed_claims.Value = registryCurrentContext.OnlyNotPayedClaims
		creditor_name.Value = registryCurrentContext.CreditorName
		date_print.Value = registryCurrentContext.DateFinish.ToShortDateString()
		deptor_name.Value = registryCurrentContext.DeptorName
		managertitle.Value = registryCurrentContext.ManagerTitle
		managershortname.Value = registryCurrentContext.ManagerShortname
	End Sub

	''' <summary>
	''' Rows with a claim_date come first, in date order, followed by undated rows in their previous
	''' number_line order. number_line is then rewritten 1, 2, 3… across both lists.
	''' </summary>
	Private Sub SortRows(ByVal rowlist As List(Of ERegistryCurrentRow), ByVal queue As DBCommon.CreditorRegistryQueueType)
		Dim rownumber = 1
		Dim rows1 =
				From g In rowlist Where g._claim_row._queue = queue AndAlso Not g._claim_row.Isclaim_dateNull _
				Order By g._claim_row.claim_date Ascending
		Dim rows2 =
				From g In rowlist Where g._claim_row._queue = queue AndAlso g._claim_row.Isclaim_dateNull _
				Order By g._claim_row.number_line Ascending
		For Each r As ERegistryCurrentRow In rows1
			r._claim_row.number_line = rownumber
			MyBase.AppendChild(r)
			rownumber = rownumber + 1
		Next
		For Each r As ERegistryCurrentRow In rows2
			r._claim_row.number_line = rownumber
			MyBase.AppendChild(r)
			rownumber = rownumber + 1
		Next
	End Sub

	''' <summary>
	''' Collapses one contact's award claims into a single row. Claims after the cutoff are dropped,
	''' confirmed payments of the remaining claims are merged into one history entry, and their sums
	''' are added to the caller's running totals.
	''' </summary>
	Private Sub DoGrouping(ByVal registryCurrentContext As RegistryCurrentContext,
	                       ByVal rows As IList(Of CreditorRegistryDS.CreditorClaimRow),
	                       ByRef currdebtsum As Decimal,
	                       ByRef paymentsum As Decimal, ByVal rowlist As IList(Of ERegistryCurrentRow), ByVal Name As String,
	                       ByVal isLast As Boolean)
		' Cutoff is the earlier of the last day of the current month and DateProcedureEnd.
		Dim dlastperiod = GetLastDayCurrentMonth()

		If dlastperiod > registryCurrentContext.DateProcedureEnd Then
			dlastperiod = registryCurrentContext.DateProcedureEnd
		End If

		Dim rowsbyperiod = (From g In rows Where g.claim_date <= dlastperiod Order By g.claim_date).ToList()
		If rowsbyperiod.Count > 0 Then
			Dim laststory As CreditorRegistryDS.CreditorClaimHistoryRow = Nothing
			Dim sumclaimpaid As Decimal = 0
			Dim comment As New Text.StringBuilder
			For Each subrow As CreditorRegistryDS.CreditorClaimRow In rowsbyperiod
				Dim dshistory = New CreditorRegistryDS()
				Data.BO.CreditorClaimHistoryBO.GetListByClaimID(subrow.claim_id, registryCurrentContext.DateFinish, dshistory, Nothing)
				Data.BO.CreditorClaimHistoryBO.FillOutcomeIsConfirmed(dshistory)
				'расчет
				For Each creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow In _
					dshistory.CreditorClaimHistory.OrderBy(Function(w) w.date_paid)
					If creditorClaimHistoryRow._outcome_is_confirmed Then
						laststory = creditorClaimHistoryRow
						sumclaimpaid = sumclaimpaid + creditorClaimHistoryRow.sum_paid
						paymentsum = paymentsum + creditorClaimHistoryRow.sum_paid
						' sum_paid of the kept entry is overwritten with the running total. With
						' payments of 3000 then 4000 it ends at 7000.
						laststory.sum_paid = sumclaimpaid
						' Entries are joined by ";" and a line break, each as the payment date
						' plus ", comment" when a comment exists.
						If comment.Length > 0 Then
							comment.AppendFormat(";{0}", vbCrLf)
						End If
						comment.Append(creditorClaimHistoryRow.date_paid.ToShortDateString())
						If Not String.IsNullOrEmpty(creditorClaimHistoryRow.comment) Then
							comment.AppendFormat(", {0}", creditorClaimHistoryRow.comment)
						End If
					End If
				Next
			Next
			' The latest claim carries the whole group: its claim_sum becomes the sum of all
			' claims in the group, and its commitment becomes the award name.
			Dim r = rowsbyperiod(rowsbyperiod.Count - 1)
			'задолженность
			r.claim_sum = rowsbyperiod.Sum(Function(c) c.claim_sum)
			currdebtsum = currdebtsum + r.claim_sum
			r.commitment = Name
			' Only then does the label get the period from DateAssignedManager to the latest claim
			' date, and claim_date is set to that date.
			If isLast Then
				r.commitment = r.commitment + " за период с " + registryCurrentContext.DateAssignedManager.ToShortDateString() +
				               " по " +
				               rowsbyperiod.Max(Function(c) c.claim_date).ToShortDateString()
				r.claim_date = rowsbyperiod.Max(Function(c) c.claim_date)
			End If
			r.claim = String.Empty
			If laststory IsNot Nothing Then
				' Remainder against the merged total: claims of 5000 and 5000 with 7000 paid leave
				' 3000.
				laststory.sum_rest = r.claim_sum - laststory.sum_paid
				laststory.comment = comment.ToString()
				rowlist.Add(New ERegistryCurrentRow(r, {laststory}, True))
			Else
				' With no confirmed payment, the row is emitted with an empty history and
				' isGroupOfAward False.
				rowlist.Add(New ERegistryCurrentRow(r, {}, False))
			End If
		End If
	End Sub

	''' <summary>
	''' Возвращает последний день текущего месяца
	''' </summary>
	Public Shared Function GetLastDayCurrentMonth() As DateTime
		' The day is DaysInMonth of the current year and month, so February gives 29 in a leap
		' year and 28 otherwise.
		Dim dtToday = TimeProvider.Now
		Return New DateTime(dtToday.Year, dtToday.Month, DateTime.DaysInMonth(dtToday.Year, dtToday.Month))
	End Function
End Class
