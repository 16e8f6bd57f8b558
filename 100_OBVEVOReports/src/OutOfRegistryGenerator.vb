' Builds the XML fragments that fill a report template listing creditor claims by queue and part.
' The base generator calls PreparePreconstructedParameterEx once per template parameter. Each
' recognised parameter name becomes a small inline value or is routed to one of the shared Prepare
' methods. Those methods read registry data as of a date and return concatenated row elements. The
' constructor keeps its inputs in fields, but the creditor contact id and the precision switch go
' into shared fields, because the shared methods read them directly. Free text is wrapped in CDATA
' after "]]>" is broken up, so it cannot end the section early.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Public Class OutOfRegistryGenerator
	Inherits BaseGenerator

	Enum CreditorOutOfRegistryFormat
		[New]
		Extract
	End Enum

	''' <summary>
	''' Bit flags, one per power of two, combined with Or into the queues argument; for example
	''' queues = 5 sets Queue1 and Queue3 and yields "&lt;queue1/&gt;&lt;queue3/&gt;" for
	''' REGISTRY.SHOWQUEUE.
	''' </summary>
	Public Const Queue1 As Byte = 1
	Public Const Queue2 As Byte = 2
	Public Const Queue3 As Byte = 4
	Public Const Queue4 As Byte = 8
	Public Const QueueB As Byte = 16

	''' <summary>
	''' Element names that line up by index with the first six entries returned by
	''' CreditorBO.GetCreditorInfo; PrepareRegistryNewQueueInfo reads exactly indexes 0 to 5.
	''' </summary>
	Private Shared AddressFields As String() = New String() {"creditor_fio", "creditor_rekv", "creditor_adr1", "creditor_adr2", "director", "bank_rekv"}
	''' <summary>
	''' Shared, not per instance: the constructor overwrites it, and the shared claim method parses
	''' it as a Guid when it is non-empty, so the value from the most recently constructed generator
	''' is the one in effect.
	''' </summary>
	Private Shared creditorTypeRef As String = String.Empty
	''' <summary>
	''' Created once for the class and handed by reference to the history and pledge-total calls;
	''' nothing in this class clears it, so whatever those calls leave in it carries over to later
	''' calls.
	''' </summary>
	Private Shared creditorHistoryComments As List(Of ManagerProcedureLastComment) = New List(Of ManagerProcedureLastComment)()
	''' <summary>
	''' Despite its name, it only decides whether the percent column of the claim history gets a
	''' precision derived from the data or the fixed two decimals.
	''' </summary>
	Private Shared showClaimHistoryNotes As Boolean
	''' <summary>
	''' Only element 0 is ever read, and every queue method takes it as the registry date, so an
	''' empty array fails as soon as a dated parameter is prepared.
	''' </summary>
	Private allDates As Date()
	Private managerName As String
	Private queueFlags As Byte
	Private manProcStage As String
	Private procedureCloseDate As Date

	''' <summary>
	''' Must be set before generation when the template has REGISTRYNEW.CREDITOR_NAME, because that
	''' case calls Replace on it.
	''' </summary>
	Public CreditorName As String
	Public ShowComments As Boolean

	''' <summary>
	''' The list of the claims out of the registry (template 449) as of the dates, with the queues
	''' chosen, sent by the manager named (Nothing: no sender block), for one creditor's extract (its
	''' contact id) or all (empty).
	''' </summary>
	Public Sub New(ByVal procId As LongMgrProcID, ByVal format As CreditorOutOfRegistryFormat, ByVal dates As Date(), ByVal sendingManagerName As String,
	               ByVal queues As Byte, ByVal creditorContactId As String, ByVal procedureTypeName As String, ByVal percentPrecision As Boolean)
		' The procedure id is split into the manager, debtor and procedure ids kept by the base,
		' which later pass them on to every shared Prepare method.
		MyBase.New(Util.ConvertLongToGuid(449), procId.ManProcID, procId.ManagerID, procId.DeptorID, procId.ProcedureID)
		allDates = dates
		managerName = sendingManagerName
		queueFlags = queues
		' Stored in a shared field; see its declaration for how that affects other instances.
		creditorTypeRef = creditorContactId
		manProcStage = procedureTypeName
		showClaimHistoryNotes = percentPrecision
	End Sub

	''' <summary>
	''' The name is matched in upper case, so template names are case-insensitive here. Each handled
	''' case leaves its fragment in value for the single AddPropsRow at the end. The link case and
	''' unknown names add their own row, or defer, and then return early.
	''' </summary>
	Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As System.Guid, ByVal PreparedParameters As OBVEVO.Data.InternalDS.PropsDataTable, ByVal row As OBVEVO.Data.ParamsDS.ParamsRow)
		Dim value As String = String.Empty
		Select Case row.dataname.ToUpper()
			Case "REGISTRYNEW.SHOWCLOSEDATEBLOCK"
				' An exact string match against one fixed procedure-type name; any other stage,
				' including an empty one, yields <false/>.
				If manProcStage = "Конкурсное производство" Then
					value = "<ok/>"
				Else
					value = "<false/>"
				End If
			Case "REGISTRYNEW.SENDINGMANAGERNAME"
				' Three states: Nothing gives <empty/>, meaning no sender block; an empty string
				' gives <blankline/>; any other name gives <ok/> followed by the name in CDATA.
				Dim document = New Xml.XmlDocument()
				If managerName Is Nothing Then
					value = "<empty/>"
				ElseIf managerName = "" Then
					value = "<blankline/>"
				Else
					' A CDATA section cannot contain "]]>", so the sequence is split with a space
					' before wrapping; the same replacement recurs wherever text is wrapped.
					value = "<ok/><name>" + document.CreateCDataSection(managerName.Replace("]]>", "]] >")).OuterXml + "</name>"
				End If
			Case ("REGISTRYNEW.CLOSEDATE")
				Dim document = New Xml.XmlDocument()
				' Only the listed procedure types show a real closing date. If the stored date is
				' DateTime.MinValue, value stays empty and an empty parameter is written. Every
				' other type gets the fixed placeholder text instead of a date.
				Select Case OBVEVO.Data.DBCommon.GetProcedureType(ProcedureID, Nothing)
					Case OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedings, OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtorNew, OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtor, OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization
						Dim closeData As DateTime = OBVEVO.Data.BO.ManagerProcedureBO.GetRegistryDateClosed(ManagerProcedureCache.ManagerProcedure(0))
						If Not DateTime.Equals(closeData, DateTime.MinValue) Then
							value = document.CreateCDataSection((closeData.ToShortDateString + " г.").Replace("]]>", "]] >")).OuterXml
						End If
					Case Else
						value = document.CreateCDataSection("__.__.____ г.".Replace("]]>", "]] >")).OuterXml
				End Select
			Case "REGISTRYNEW.DATE"
				Dim document = New Xml.XmlDocument()
				' ToShortDateString follows the current culture, so the date's layout depends on
				' the thread's settings.
				value = document.CreateCDataSection((allDates(0).ToShortDateString + " г.").Replace("]]>", "]] >")).OuterXml
			' The four families below pass the upper-cased parameter name through unchanged,
			' because each shared method chooses its queue and part by that exact name.
			Case "REGISTRYNEW.SUMMARY1", "REGISTRYNEW.SUMMARY2", "REGISTRYNEW.SUMMARY31", "REGISTRYNEW.SUMMARY32", "REGISTRYNEW.SUMMARY33", "REGISTRYNEW.SUMMARY34", "REGISTRYNEW.SUMMARYB1", "REGISTRYNEW.SUMMARYB2", "REGISTRYNEW.SUMMARYB3", "REGISTRYNEW.SUMMARYB4"
				value = PrepareRegistryNewQueueSummary(row.dataname.ToUpper(), ManagerID, ProcedureID, DeptorID, allDates(0))
			Case "REGISTRYNEW.FIRSTQUEUEINFO", "REGISTRYNEW.SECONDQUEUEINFO", "REGISTRYNEW.THIRDQUEUEINFOP1", "REGISTRYNEW.THIRDQUEUEINFOP2", "REGISTRYNEW.THIRDQUEUEINFOP4", "REGISTRYNEW.BQUEUEINFOP1", "REGISTRYNEW.BQUEUEINFOP2", "REGISTRYNEW.BQUEUEINFOP4"
				value = PrepareRegistryNewQueueInfo(row.dataname.ToUpper(), ManagerID, ProcedureID, DeptorID, allDates(0))
			Case "REGISTRYNEW.FIRSTQUEUECLAIM", "REGISTRYNEW.SECONDQUEUECLAIM", "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMP4", "REGISTRYNEW.BQUEUECLAIMP1", "REGISTRYNEW.BQUEUECLAIMP2", "REGISTRYNEW.BQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMP4"
				value = PrepareRegistryNewQueueClaim(row.dataname.ToUpper(), ManagerID, ProcedureID, DeptorID, allDates(0))
			Case "REGISTRYNEW.FIRSTQUEUECLAIMHIST", "REGISTRYNEW.SECONDQUEUECLAIMHIST", "REGISTRYNEW.THIRDQUEUECLAIMHISTP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4", "REGISTRYNEW.BQUEUECLAIMHISTP1", "REGISTRYNEW.BQUEUECLAIMHISTP2", "REGISTRYNEW.BQUEUECLAIMHISTP3", "REGISTRYNEW.BQUEUECLAIMHISTP4"
				value = PrepareRegistryNewQueueClaimHist(row.dataname.ToUpper(), ManagerID, ProcedureID, DeptorID, allDates(0))
			Case "REGISTRYNEW.THIRDQUEUECLAIMPAWN", "REGISTRYNEW.BQUEUECLAIMPAWN"
				value = PrepareRegistryNewQueueClaimPawn(row.dataname.ToUpper(), ManagerID, ProcedureID, DeptorID, allDates(0))
			Case "REGISTRYNEW.CREDITOR_NAME"
				Dim document = New Xml.XmlDocument()
				' Appends to the empty initial value; a CreditorName of Nothing throws here.
				value &= document.CreateCDataSection(CreditorName.Replace("]]>", "]] >")).OuterXml
			Case "REGISTRYNEW.CREDITOR_ID"
				value = creditorTypeRef
			Case "REGISTRYNEW.IS_BUILDINGS"
				'признак, является ли должник строительной организацией
				value &= Data.BO.DeptorBO.IsBuilder(DeptorID, Nothing)
			' Note the REGISTRY prefix rather than REGISTRYNEW: the template must use this exact
			' name. The B queue needs both its flag and a debtor that IsBuilder reports true for;
			' for example, queues = 16 on another debtor yields an empty value.
			Case "REGISTRY.SHOWQUEUE"
				If (queueFlags And Queue1) <> 0 Then
					value &= "<queue1/>"
				End If
				If (queueFlags And Queue2) <> 0 Then
					value &= "<queue2/>"
				End If
				If (queueFlags And Queue3) <> 0 Then
					value &= "<queue3/>"
				End If
				If (queueFlags And Queue4) <> 0 Then
					value &= "<queue4/>"
				End If
				If (queueFlags And QueueB) <> 0 AndAlso Data.BO.DeptorBO.IsBuilder(DeptorID, Nothing) Then
					value &= "<queueB/>"
				End If
			Case "REGISTRYNEW.LINK"
				' Chr(34) is the double quote, so this produces <link rel="File-List"
				' href="<support folder>\filelist.xml">.
				value = "<link rel=" + Chr(34) _
				              + "File-List" + Chr(34) + " href=" + Chr(34) _
				              + SupportFolderName + "\filelist.xml" + Chr(34) + ">"
				' То что мы задаем связь, ассоциируем. value записываем как значение
				PreparedParameters.AddPropsRow( _
					ADocumentID, _
					row.datasource, _
					row.dataname, _
					row.name, _
					row.type, _
					value, _
					row.param_id, True, _
					row.visible)
				' Returns so that the shared AddPropsRow below does not add a second row for the
				' same parameter; this row differs only in passing True instead of False.
				Exit Sub
			Case "REGISTRYNEW.SHOW_COMMENTS"
				' Assigning the Boolean to a String gives "True" or "False".
				value = ShowComments
			Case Else
				' Unknown names are left entirely to the base class, and the early exit keeps this
				' method from adding its own empty row as well.
				MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
				Exit Sub
		End Select

		' The one exit for all handled cases except the link: one props row per parameter, with
		' the flag False.
		PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, value, row.param_id, False, row.visible)
	End Sub

	''' <summary>
	''' Shared CDATA wrapper for plain strings; the overload taking a claim row builds a
	''' creditor-number list instead.
	''' </summary>
	Private Shared Function Converter(ByVal val As String, ByVal document As Xml.XmlDocument) As String
		Return document.CreateCDataSection(val.Replace("]]>", "]] >")).OuterXml
	End Function

	''' <summary>
	''' Picks the queue code and part from the parameter name, for example THIRDQUEUEINFOP2 gives
	''' queue 43 and part 2. An unrecognised name leaves both at 0, and that is passed on as is. The
	''' part is passed raw here, whereas the claim methods pass theirs through ConvertClaimPart. It
	''' returns an empty string when no creditor is found.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueInfo(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String
		Dim queue As Byte = 0
		Dim part As Byte = 0
		Select Case param
			Case "REGISTRYNEW.FIRSTQUEUEINFO"
				queue = 41
				part = 1
			Case "REGISTRYNEW.SECONDQUEUEINFO"
				queue = 42
				part = 1
			Case "REGISTRYNEW.THIRDQUEUEINFOP1"
				queue = 43
				part = 1
			Case "REGISTRYNEW.THIRDQUEUEINFOP2"
				queue = 43
				part = 2
			Case "REGISTRYNEW.THIRDQUEUEINFOP4"
				queue = 43
				part = 4
			Case "REGISTRYNEW.BQUEUEINFOP1"
				queue = 44
				part = 1
			Case "REGISTRYNEW.BQUEUEINFOP2"
				queue = 44
				part = 2
			Case "REGISTRYNEW.BQUEUEINFOP4"
				queue = 44
				part = 4
		End Select
		Dim sb = New Text.StringBuilder()
		Dim doc = New Xml.XmlDocument()
		Dim paramValue As IList(Of String) = Nothing
		Dim creditors = RegistryFacade.GetCreditorRegistryListByQueue(New RegistryTotalsArgs(manager_id, procedure_id, deptor_id), queue, part, dateRegistry)
		If creditors.Count > 0 Then
			' The procedure row, its claims and the manager's name are loaded once per call, and
			' only when at least one creditor row exists; every creditor's note is built from
			' them.
			Dim managerProcedures As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = Data.BO.ManagerProcedureBO.GetById(manager_id, procedure_id, deptor_id).ManagerProcedure(0)
			Dim creditorClaims As OBVEVO.Data.CreditorRegistryDS = Data.BO.CreditorClaimBO.GetAllByManProcId(managerProcedures.manproc_id, False, Nothing)
			Dim defaultReason As String = Data.BO.ManagerBO.GetManagerName(managerProcedures.manager_id, True, Nothing, False, Nothing)
			For Each creditorRow As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow In creditors
				sb.Append("<row>")
				' Line number, entry date, contact id and creditor number are written as plain
				' element text without CDATA; the date uses VB's default Date-to-String
				' conversion.
				If Not creditorRow.Isnumber_lineNull() Then
					sb.AppendFormat("<pp>{0}</pp>", creditorRow.number_line)
				End If
				If Not creditorRow.Isdate_inNull() Then
					sb.Append("<date_in>" & creditorRow.date_in & "</date_in>")
				End If
				If Not creditorRow.Iscontact_idNull() Then
					sb.AppendFormat("<creditor_id>{0}</creditor_id>", creditorRow.contact_id)
				End If
				If Not creditorRow.Iscreditor_noNull() Then
					sb.Append("<creditor_no>" & creditorRow.creditor_no & "</creditor_no>")
				End If
				' The list must have at least six entries. Empty entries are skipped, so a missing
				' address part leaves out its element rather than writing an empty one.
				paramValue = Data.BO.CreditorBO.GetCreditorInfo(creditorRow)
				For i = 0 To 5
					If paramValue(i) <> String.Empty Then
						sb.AppendFormat("<{0}>{1}</{0}>", AddressFields(i), Converter(paramValue(i), doc))
					End If
				Next
				' The note element is always written, even when GetNote returns nothing, so each
				' row has the same shape.
				sb.Append("<note>")
				Dim result = CreditorRegistryBO.GetNote(creditorRow, creditorClaims, managerProcedures.verdict_def_id, defaultReason, queue, part)
				If Not String.IsNullOrEmpty(result) Then
					sb.Append(doc.CreateCDataSection(result.Replace("]]>", "]] >")).OuterXml)
				End If
				sb.Append("</note>")
				sb.Append("</row>")
			Next
		End If
		Return sb.ToString()
	End Function

	''' <summary>
	''' Collapses claims that share a claim group into one row per group and merges those rows with
	''' the ungrouped claims. For example, a group whose members have creditor numbers 7 and 3
	''' becomes a single row showing "3; 7". For the P3 names, each row also references the claim
	''' that its interest was accrued on.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueClaim(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String
		Dim queue As Byte = 0
		Dim part As Byte = 0

		ConvertFromParamToClaimQP(param, queue, part)

		Dim sb = New Text.StringBuilder()
		Dim doc = New Xml.XmlDocument()

		Dim claims As IList(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow) = Data.RegistryFacade.GetCreditorClaimListByQueue(New RegistryTotalsArgs(manager_id, procedure_id, deptor_id), queue, part, dateRegistry, Nothing)
		Dim claimOut As New List(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow)()
		' claimOut receives the grouped claims, ordered by group and then by creditor number; the
		' walk below relies on this ordering to find group boundaries, because members of a group
		' must be adjacent.
		claimOut.AddRange(claims.Where(Function(cc) cc.Isclaim_group_idNull() = False).OrderBy(Function(c) c.claim_group_id).ThenBy(Function(c) c._creditor_no))

		Dim claimInClaimGroup As New List(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow)()
		' claimInClaimGroup starts with the ungrouped claims; one representative per group is
		' appended to it below.
		claimInClaimGroup.AddRange(claims.Where(Function(cc) cc.Isclaim_group_idNull()))

		If claimOut.Count > 0 Then
			Dim buildCreditorContactID As Guid = Guid.Empty
			' With no creditor id given, the match below compares against Guid.Empty; a non-empty
			' value that is not a valid Guid throws here.
			If creditorTypeRef <> String.Empty Then
				buildCreditorContactID = New Guid(creditorTypeRef)
			End If

			' The first row of each group is the group's representative. It is modified in place
			' to carry the joined creditor numbers, so the underlying data row changes too.
			Dim firstCGID As Guid = claimOut(0).claim_group_id
			Dim claimRowInClaimGroup As CreditorRegistryDS.CreditorClaimRow = claimOut(0)
			Dim creditorNumbersInClaimgroup As String = String.Empty
			For Each claimRow As CreditorRegistryDS.CreditorClaimRow In claimOut
				' When the group id changes, the finished group is stored and its state is reset
				' before the current row is counted; the last group is stored after the loop.
				If claimRow.claim_group_id <> firstCGID Then
					claimRowInClaimGroup._creditor_numbers = creditorNumbersInClaimgroup
					claimInClaimGroup.Add(claimRowInClaimGroup)
					firstCGID = claimRow.claim_group_id
					claimRowInClaimGroup = claimRow
					creditorNumbersInClaimgroup = String.Empty
				End If

				If Not String.IsNullOrEmpty(creditorNumbersInClaimgroup) Then
					creditorNumbersInClaimgroup &= "; "
				End If
				creditorNumbersInClaimgroup &= claimRow._creditor_no.ToString()
				' If any member belongs to the constructor's creditor, the representative takes
				' that creditor's contact and registry ids, so the chosen creditor stays visible
				' on the merged row.
				If claimRow._contact_id = buildCreditorContactID Then
					claimRowInClaimGroup._contact_id = buildCreditorContactID
					claimRowInClaimGroup.registry_id = claimRow.registry_id
				End If
			Next
			claimRowInClaimGroup._creditor_numbers = creditorNumbersInClaimgroup
			claimInClaimGroup.Add(claimRowInClaimGroup)
		End If

		' Ungrouped claims and the one row per group are sorted together, by line number and
		' then by entry date, a missing one sorting first.
		Dim sortClaims As List(Of CreditorRegistryDS.CreditorClaimRow) = claimInClaimGroup.OrderBy(Function(cc) If(cc.Isnumber_lineNull, Nothing, CType(cc.number_line, Long?))).ThenBy(Function(cc) If(cc.Isdate_inNull, Nothing, CType(cc.date_in, Date?))).ToList()

		For Each claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow In sortClaims
			sb.Append("<row>")
			If Not claim.Isnumber_lineNull() Then
				sb.Append("<pp>" & claim.number_line & "</pp>")
			End If
			If Not claim.Isdate_inNull() Then
				sb.Append("<date_in>" & claim.date_in & "</date_in>")
			End If
			If Not claim.Is_contact_idNull() Then
				sb.AppendFormat("<creditor_id>{0}</creditor_id>", claim._contact_id)
			End If


			' Grouped rows show the joined numbers, and single claims show their own creditor
			' number.
			If Not claim.Is_creditor_numbersNull() AndAlso Not String.IsNullOrEmpty(claim._creditor_numbers) Then
				sb.Append("<creditor_no>" + claim._creditor_numbers + "</creditor_no>")
			ElseIf Not claim.Is_creditor_noNull() Then
				sb.Append("<creditor_no>" & claim._creditor_no & "</creditor_no>")
			End If

			If Not claim.Isclaim_noNull() Then
				sb.Append("<claim_no>" & claim.claim_no & "</claim_no>")
			End If
			If Not claim.IscommitmentNull() Then
				sb.Append("<commitment>" + doc.CreateCDataSection(claim.commitment.Replace("]]>", "]] >")).OuterXml + "</commitment>")
			End If
			If Not claim.IsclaimNull() Then
				sb.Append("<claim>" + doc.CreateCDataSection(claim.claim.Replace("]]>", "]] >")).OuterXml + "</claim>")
			End If
			If Not claim.Isclaim_dateNull() Then
				sb.Append("<claim_date>" + doc.CreateCDataSection(CStr(claim.claim_date).Replace("]]>", "]] >")).OuterXml + "</claim_date>")
			End If
			If Not claim.Isclaim_sumNull() Then
				' The currency text has its spaces replaced by the characters "&#160;", which stay
				' literal inside CDATA rather than being decoded by the XML parser.
				sb.Append("<claim_sum>" + doc.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(claim.claim_sum)).Replace(" ", "&#160;")).OuterXml + "</claim_sum>")
			End If
			If Not claim.IsreasonNull() Then
				sb.Append("<reason>" + doc.CreateCDataSection(claim.reason.Replace("]]>", "]] >")).OuterXml + "</reason>")
			End If
			If Not claim.IscommentNull() Then
				sb.Append("<comment>" + doc.CreateCDataSection(claim.comment.Replace("]]>", "]] >")).OuterXml + "</comment>")
			End If

			' Only the P3 names get this reference block. A grouped claim resolves its
			' claim_ref_id as a group id, and an ungrouped one resolves it as a claim id; if
			' nothing is found, the exception stops the whole report.
			Select Case param
				Case "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMP3"
					Dim claimRef = New Data.CreditorRegistryDS()
					If claim.Isclaim_group_idNull() Then
						Data.BO.CreditorClaimBO.GetById(claim.claim_ref_id, claimRef, Nothing, Nothing)
					Else
						claimRef = Data.BO.CreditorClaimBO.GetByClaimGroupId(claim.claim_ref_id, Nothing)
					End If
					If claimRef.CreditorClaim.Count = 0 Then Throw New Exception("Требование, на которое начислены проценты, не найдено")
					Dim claimReference = claimRef.CreditorClaim(0)
					Dim q = claimReference._queue	'Номер очереди ссылочной
					Dim p = claimReference._part	'Номер части ссылочной
					Dim tt As Integer
					Dim isStroyka As Boolean = Data.BO.DeptorBO.IsBuilder(deptor_id, Nothing)
					' tt is computed from the original q before q is remapped. For a builder, q =
					' 10 with p = 1 gives tt = 8, but remapping first would turn q into 3 and give
					' 21. Of the remaps, 3 becomes 4 before 10 becomes 3; the reverse order would
					' turn 10 into 4.
					If ((q = 3 AndAlso Not isStroyka) OrElse q = 10) AndAlso p = 1 Then tt = 8
					If ((q = 3 AndAlso Not isStroyka) OrElse q = 10) AndAlso p = 2 Then tt = 12
					If q = 3 AndAlso isStroyka AndAlso p = 1 Then tt = 21
					If q = 3 AndAlso isStroyka AndAlso p = 2 Then tt = 25
					If isStroyka AndAlso q = 3 Then q = 4
					If isStroyka AndAlso q = 10 Then q = 3
					sb.Append("<claim_no_ref>")
					' For example, a non-builder debtor with a reference claim number 5 in q = 3,
					' p = 1 gives "№5Т, №3Р, №1Ч, №8Т".
					If Not claimReference.Isclaim_noNull() Then sb.Append("№" & claimReference.claim_no & "Т, ")
					sb.Append("№" & q & "Р, ")
					sb.Append("№" & claimReference._part & "Ч")
					' For an Integer, Nothing compares as 0, so the suffix appears only when one
					' of the four rules set tt.
					If tt <> Nothing Then sb.Append(", №" & tt & "Т")
					sb.Append("</claim_no_ref>")
					sb.Append("<claim_sum_ref>" + doc.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(claimReference.claim_sum)).Replace(" ", "&#160;")).OuterXml + "</claim_sum_ref>")
					Dim creditorNumbers = String.Empty
					' Lists every claim returned for the reference, so a grouped reference shows
					' all of its members' creditor numbers.
					creditorNumbers = String.Concat(claimRef.CreditorClaim.Select(Function(x) "№" & x._creditor_no.ToString() & "К, ").ToArray())
					sb.Append("<creditor_no_ref>")
					sb.Append(creditorNumbers)
					sb.Append("№" & q & "Р, ")
					sb.Append("№" & claimReference._part & "Ч")
					' Subtraction binds tighter than &, so tt = 8 prints "№7Т".
					If tt <> Nothing Then sb.Append(", №" & tt - 1 & "Т")
					sb.Append("</creditor_no_ref>")
					claimReference = Nothing
					If Not claim.Isperc_periodNull() Then
						sb.Append("<perc_period>" + doc.CreateCDataSection(claim.perc_period.Replace("]]>", "]] >")).OuterXml + "</perc_period>")
					End If
					If Not claim.Isperc_rateNull() Then
						' The "P" format multiplies by 100 and uses the current culture, so a rate
						' of 0.05 prints as five percent with that culture's decimals and sign.
						sb.Append("<perc_rate>" + doc.CreateCDataSection(claim.perc_rate.ToString("P")).OuterXml + "</perc_rate>")
					End If
			End Select

			If Not claim.IsnoteNull() Then
				sb.AppendFormat("<note>{0}</note>", doc.CreateCDataSection(claim.note.Replace("]]>", "]] >")).OuterXml)
			End If
			sb.Append("</row>")
		Next

		Return sb.ToString()
	End Function

	''' <summary>
	''' Claims are read as of DateTime.MaxValue, but history is read as of the registry date, so the
	''' history call gets every claim of the queue and part. The P3 names also request and print
	''' each row's reference to the next claim.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueClaimHist(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String
		Dim queue As Byte = 0
		Dim part As Byte = 0

		ConvertFromParamToClaimQP(param, queue, part)

		Dim calcArgs = New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
		Dim hasLinkToNext = param = "REGISTRYNEW.THIRDQUEUECLAIMHISTP3" OrElse param = "REGISTRYNEW.BQUEUECLAIMHISTP3"
		Dim claims As IEnumerable(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow) = Data.RegistryFacade.GetCreditorClaimListByQueue(calcArgs, queue, part, DateTime.MaxValue, Nothing).ToList()

		Dim creditorClaimHistory As List(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) = _
		Data.BO.CreditorClaimBO.GetCreditorClaimHistoryByQueue(calcArgs, queue, part, hasLinkToNext, dateRegistry, _
																													claims, creditorHistoryComments, True, Nothing)

		Dim sb = New Text.StringBuilder()
		Dim doc = New Xml.XmlDocument()

		' HistoryComparer decides the row order; the percent precision below is derived from the
		' same list after sorting.
		creditorClaimHistory = creditorClaimHistory.OrderBy(Function(chy) chy, New HistoryComparer()).ToList()

		Dim count As Integer = 2
		Dim template = "{0:P2}"
		' With the switch off, or with no history rows, percentages use two decimals. Otherwise
		' the decimals come from GetSignsCount applied to the smallest percent times 100.
		If showClaimHistoryNotes Then
			If creditorClaimHistory.Count > 0 Then
				count = StringUtils.GetSignsCount(creditorClaimHistory.Min(Function(ch) ch.percent) * 100)
				template = "{0:P" & count & "}"
			End If
		End If

		For Each claimh In creditorClaimHistory
			sb.Append("<row>")
			If Not claimh.Isnumber_lineNull() Then
				sb.Append("<pp>" & claimh.number_line & "</pp>")
			End If

			' Rows whose hist_id is Guid.Empty get no entry date, outstanding sum or payment date;
			' the other columns are still written.
			If Not claimh.Isdate_inNull() AndAlso claimh.hist_id <> Guid.Empty Then
				sb.Append("<date_in>" & claimh.date_in & "</date_in>")
			End If
			If Not claimh.Is_contact_idNull() Then
				sb.AppendFormat("<creditor_id>{0}</creditor_id>", claimh._contact_id)
			End If

			' One claim lookup per history row. For a grouped claim, the group's sorted creditor
			' numbers replace the row's own number.
			Dim claimRow As CreditorRegistryDS.CreditorClaimRow = Data.BO.CreditorClaimBO.GetById(claimh.claim_id, Nothing)
			If claimRow IsNot Nothing AndAlso Not claimRow.Isclaim_group_idNull() Then
				sb.Append("<creditor_no>" + Converter(claimRow) + "</creditor_no>")
			ElseIf Not claimh.Is_creditor_noNull() Then
				sb.Append("<creditor_no>" & claimh._creditor_no & "</creditor_no>")
			End If

			If Not claimh.Is_claim_noNull() Then
				sb.Append("<claim_no>" & claimh._claim_no & "</claim_no>")
			End If

			If Not claimh.IscommentNull() Then
				sb.Append("<comment>" + doc.CreateCDataSection(claimh.comment.Replace("]]>", "]] >")).OuterXml + "</comment>")
			End If
			If Not claimh.Issum_paidNull() Then
				sb.Append("<sum_paid>" + doc.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(claimh.sum_paid)).Replace(" ", "&#160;")).OuterXml + "</sum_paid>")
			End If

			If hasLinkToNext Then
				' Written as raw element text, without CDATA.
				sb.Append("<creditor_no_ref>").Append(claimh._creditor_ref).Append("</creditor_no_ref>")
			End If

			Dim percentRatio = "—"

			' A zero percent prints as a dash instead of a formatted 0.
			If claimh.percent <> 0 Then
				percentRatio = String.Format(template, claimh.percent)
			End If

			sb.Append("<percent_ratio>" + doc.CreateCDataSection(percentRatio).OuterXml + "</percent_ratio>")
			If claimh.hist_id <> Guid.Empty Then
				sb.Append("<nepogasheno>" + doc.CreateCDataSection(Util.FormatCurrency(claimh.sum_rest).Replace(" ", "&#160;")).OuterXml + "</nepogasheno>")
			End If
			If Not claimh.Isdate_paidNull() AndAlso claimh.hist_id <> Guid.Empty Then
				sb.Append("<date_paid>" + doc.CreateCDataSection(claimh.date_paid).OuterXml + "</date_paid>")
			End If

			If Not claimh.Is_exclude_dateNull() Then
				sb.Append("<exclude_date>" + doc.CreateCDataSection(claimh._exclude_date).OuterXml + "</exclude_date>")
			End If

			If Not claimh.Is_exclude_reasonNull() Then
				sb.Append("<exclude_reason>" + doc.CreateCDataSection(claimh._exclude_reason.Replace("]]>", "]] >")).OuterXml + "</exclude_reason>")
			End If

			If Not claimh.IsnoteNull() Then
				sb.Append("<note>" + doc.CreateCDataSection(claimh.note.Replace("]]>", "]] >")).OuterXml + "</note>")
			End If
			If Not claimh.Islink_to_nextNull() Then
				sb.Append("<link_to_next>" + doc.CreateCDataSection(claimh.link_to_next.Replace("]]>", "]] >")).OuterXml + "</link_to_next>")
			End If

			sb.Append("</row>")
		Next

		Return sb.ToString()
	End Function

	''' <summary>
	''' Only the queue code matters here: names containing the B-queue claim prefix read queue 44,
	''' and every other name reads 43. The part is not used.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueClaimPawn(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String

		Dim sb = New Text.StringBuilder()
		Dim doc = New Xml.XmlDocument()

		Dim calcArgs = New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
		Dim claimPawns As IEnumerable(Of CreditorRegistryDS.CreditorClaimPawnRow) = Nothing

		If param.Contains("REGISTRYNEW.BQUEUECLAIM") Then
			claimPawns = Data.RegistryFacade.GetCreditorClaimPawnListByQueue(calcArgs, dateRegistry, CByte(44))
		Else
			claimPawns = Data.RegistryFacade.GetCreditorClaimPawnListByQueue(calcArgs, dateRegistry, CByte(43))
		End If

		For Each claimPawn As OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow In claimPawns
			sb.Append("<row>")
			If Not claimPawn.Isnumber_lineNull() Then
				sb.Append("<pp>" & claimPawn.number_line & "</pp>")
			End If
			If Not claimPawn.Isdate_inNull() Then
				sb.Append("<date_in>" & claimPawn.date_in & "</date_in>")
			End If
			If Not claimPawn.Is_contact_idNull() Then
				sb.AppendFormat("<creditor_id>{0}</creditor_id>", claimPawn._contact_id)
			End If
			If Not claimPawn.Is_creditor_noNull() Then
				sb.Append("<creditor_no>" & claimPawn._creditor_no & "</creditor_no>")
			End If
			If Not claimPawn.Is_claim_noNull() Then
				sb.Append("<claim_no>" & claimPawn._claim_no & "</claim_no>")
			End If
			If Not claimPawn.IscontractNull() Then
				sb.Append("<contract>" + doc.CreateCDataSection(claimPawn.contract.Replace("]]>", "]] >")).OuterXml + "</contract>")
			End If
			If Not claimPawn.Ispawn_sumNull() Then
				sb.Append("<pawn_sum>" + doc.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(claimPawn.pawn_sum)).Replace(" ", "&#160;")).OuterXml + "</pawn_sum>")
			End If

			' A missing percent prints as a dash; otherwise "P" formatting multiplies by 100.
			If claimPawn.Is_percentNull() Then
				sb.Append("<percent_ratio>" + doc.CreateCDataSection("—").OuterXml + "</percent_ratio>")
			Else
				sb.Append("<percent_ratio>" + doc.CreateCDataSection(claimPawn._percent.ToString("P")).OuterXml + "</percent_ratio>")
			End If

			If Not claimPawn.IsnoteNull() Then
				sb.Append("<note>" + doc.CreateCDataSection(claimPawn.note.Replace("]]>", "]] >")).OuterXml + "</note>")
			End If
			sb.Append("</row>")
		Next

		Return sb.ToString()
	End Function

	''' <summary>
	''' Claim and claim-history names of the same queue and part map to the same values. Queues 41
	''' and 42 keep part 1 as is, while the parts of 43 and 44 go through ConvertClaimPart. An
	''' unknown name leaves the ByRef arguments unchanged, which are 0 at both call sites.
	''' </summary>
	Private Shared Sub ConvertFromParamToClaimQP(ByVal param As String, ByRef queue As Byte, ByRef part As Byte)
		Select Case param
			Case "REGISTRYNEW.FIRSTQUEUECLAIM", "REGISTRYNEW.FIRSTQUEUECLAIMHIST"
				queue = 41
				part = 1
			Case "REGISTRYNEW.SECONDQUEUECLAIM", "REGISTRYNEW.SECONDQUEUECLAIMHIST"
				queue = 42
				part = 1
			Case "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP1"
				queue = 43
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 1)
			Case "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2"
				queue = 43
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 2)
			Case "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3"
				queue = 43
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 3)
			Case "REGISTRYNEW.THIRDQUEUECLAIMP4", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4"
				queue = 43
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 4)
			Case "REGISTRYNEW.BQUEUECLAIMP1", "REGISTRYNEW.BQUEUECLAIMHISTP1"
				queue = 44
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 1)
			Case "REGISTRYNEW.BQUEUECLAIMP2", "REGISTRYNEW.BQUEUECLAIMHISTP2"
				queue = 44
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 2)
			Case "REGISTRYNEW.BQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMHISTP3"
				queue = 44
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 3)
			Case "REGISTRYNEW.BQUEUECLAIMP4", "REGISTRYNEW.BQUEUECLAIMHISTP4"
				queue = 44
				part = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, 4)
		End Select
	End Sub

	''' <summary>
	''' Returns one block of totals for a queue and part: creditor count, claim count, claim total,
	''' paid total, paid ratio and excluded-claim count. The names map to queues and parts like the
	''' info method, for example SUMMARYB3 gives queue 44 and part 3.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueSummary(ByVal param As String, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid, _
																												ByVal dateRegistry As Date) As String
		Dim queue As Byte = 0
		Dim part As Byte = 0

		Select Case param
			Case "REGISTRYNEW.SUMMARY1"
				queue = 41
				part = 1
			Case "REGISTRYNEW.SUMMARY2"
				queue = 42
				part = 1
			Case "REGISTRYNEW.SUMMARY31"
				queue = 43
				part = 1
			Case "REGISTRYNEW.SUMMARY32"
				queue = 43
				part = 2
			Case "REGISTRYNEW.SUMMARY33"
				queue = 43
				part = 3
			Case "REGISTRYNEW.SUMMARY34"
				queue = 43
				part = 4
			Case "REGISTRYNEW.SUMMARYB1"
				queue = 44
				part = 1
			Case "REGISTRYNEW.SUMMARYB2"
				queue = 44
				part = 2
			Case "REGISTRYNEW.SUMMARYB3"
				queue = 44
				part = 3
			Case "REGISTRYNEW.SUMMARYB4"
				queue = 44
				part = 4
		End Select

		Dim sb = New Text.StringBuilder()
		Dim doc = New Xml.XmlDocument()

		Dim countCreditors = String.Empty
		Dim countClaim = String.Empty
		Dim countExClaim = String.Empty
		Dim totalSumClaim As Double
		Dim totalSumPaid As Double
		Dim totalSumClaimQueue As Double

		Dim args = New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID)
		Dim calculator As RegistryTotalsCalculator = New RegistryTotalsCalculator(args)
		countCreditors = calculator.CountCreditors(queue, part, dateRegistry, False).ToString()
		countClaim = calculator.CountInClaims(queue, part, dateRegistry, False).ToString()
		countExClaim = calculator.CountExClaims(queue, part, dateRegistry).ToString()

		totalSumClaim = calculator.TotalSumClaim(queue, part, dateRegistry, False)
		totalSumPaid = calculator.TotalSumPaid(queue, part, dateRegistry, False)

		Dim partToQueue = Data.BO.CreditorClaimBO.ConvertClaimPart(queue, part)

		' The list is fetched with the converted part, then filtered back to rows whose own queue
		' and part equal the raw values.
		Dim claims As IList(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow) = Data.RegistryFacade.GetCreditorClaimListByQueue(args, queue, partToQueue, dateRegistry, False) _
			.Where(Function(cc) cc._queue = queue AndAlso cc._part = part).ToList()


		' The paid total that is written out comes from this call, computed over the filtered
		' claims.
		totalSumPaid = Data.RegistryFacade.TotalSumImpactOfPledge(args, queue, part, dateRegistry, claims, creditorHistoryComments)

		' Only queues 43 and 44 have a whole-queue total; for the others it stays 0, and their
		' ratio uses the part's claim total instead.
		If queue = 43 OrElse queue = 44 Then
			totalSumClaimQueue = calculator.TotalSumClaimQueue(queue, dateRegistry, False, 0, 0)
		End If

		Dim percent As Double

		' Double division does not throw on a zero divisor. It gives Infinity or NaN, which the
		' check below prints as a dash. For example, 500 paid of 2000 gives 0.25, shown as
		' twenty-five percent, while 0 of 0 gives NaN and a dash.
		Try
			If param = "REGISTRYNEW.SUMMARY1" OrElse param = "REGISTRYNEW.SUMMARY2" Then
				percent = totalSumPaid / totalSumClaim
			Else
				percent = totalSumPaid / totalSumClaimQueue
			End If
		Catch
			percent = 0
		End Try

		' Counts are written as plain text; sums use the same literal "&#160;" spacing inside
		' CDATA as the claim rows.
		sb.Append("<vsego_kreditorov>" + countCreditors + "</vsego_kreditorov>")
		sb.Append("<vsego_trebovaniy>" + countClaim + "</vsego_trebovaniy>")
		sb.Append("<obshaya_summa>" + doc.CreateCDataSection(Util.FormatCurrency(totalSumClaim).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml + "</obshaya_summa>")
		sb.Append("<pogashennaya_summa>" + doc.CreateCDataSection(Util.FormatCurrency(totalSumPaid).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml + "</pogashennaya_summa>")

		If Double.IsInfinity(percent) OrElse Double.IsNaN(percent) Then
			sb.Append("<percent_ratio>" + doc.CreateCDataSection("—").OuterXml + "</percent_ratio>")
		Else
			sb.Append("<percent_ratio>" + doc.CreateCDataSection(percent.ToString("P")).OuterXml + "</percent_ratio>")
		End If

		sb.Append("<isklucheno_trebovaniy>" + countExClaim + "</isklucheno_trebovaniy>")

		Return sb.ToString()

	End Function

	''' <summary>
	''' Loads every claim of the row's group, drops those without a creditor number and joins the
	''' rest in ascending order with "; ". For example, members 7 and 3 give "3; 7", and a group
	''' with no rows gives an empty string.
	''' </summary>
	Private Shared Function Converter(ByVal claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow) As String
		Dim value = String.Empty

		Dim claimClaim As CreditorRegistryDS.CreditorClaimDataTable = Data.BO.CreditorClaimBO.GetByClaimGroupId(claimRow.claim_group_id, Nothing).CreditorClaim
		If claimClaim.Count > 0 Then
			Dim sortClaimClaim As IList(Of CreditorRegistryDS.CreditorClaimRow) = claimClaim.Where(Function(x) Not x.Is_creditor_noNull()).OrderBy(Function(x) x._creditor_no).ToList()
			For Each claimLine As CreditorRegistryDS.CreditorClaimRow In sortClaimClaim
				If Not claimLine.Is_creditor_noNull() Then
					If Not String.IsNullOrEmpty(value) Then
						value &= "; "
					End If
					value &= claimLine._creditor_no.ToString()
				End If
			Next
		End If
		Return value
	End Function

End Class
