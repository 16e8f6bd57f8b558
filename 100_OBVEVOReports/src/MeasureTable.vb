' Builds the HTML "measures taken" table for a manager-procedure report and picks a row layout by
' procedure type. Table items come from two sources: the JSON measure list stored on the procedure
' row, and outgoing letters flagged for the report, each filed under "Иные меры" with a result
' text assembled from matching incoming replies. The constructor loads the debtor and the
' procedure row. GetMeasuresTable then fills the shared item list and calls one layout builder.
' Each layout writes fixed heading rows and, under selected headings, the items whose type string
' matches exactly, numbered per section.
#Region "Imports"

Imports System.Text
Imports System.Text.RegularExpressions
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO.DeptorBO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Debtor.DebtorData
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports GARTARO.NameDeclension.Core
Imports Slepov.Russian.Morpher


#End Region

Public Class MeasureTable

#Region "Private Properties"

	Private Property _manProcID As Guid
	Private Property _debtorID As Guid
	Private Property _procedureID As Guid
	Private Property _timeProvider As ITimeProvider
	Private Property _debtorInfo As DebtorFullInfo
	''' <summary>
	''' Shared item list: GetMeasuresTable fills it and AppendMeasuresWithMeasureTypeToTable reads
	''' it. Called on their own, the public layout builders see whatever the last GetMeasuresTable
	''' call left, or an empty list.
	''' </summary>
	Private Property _measureList As List(Of MeasureTableItem) = New List(Of MeasureTableItem)
	''' <summary>
	''' First procedure row, loaded once at construction; it supplies the report period start and
	''' the inventory text.
	''' </summary>
	Private Property _manProcRow As ManagerProcedureDS.ManagerProcedureRow

	Private Const MeasureTypeInvalidDeals As String = "Требования, предъявляемые в АС, о признании недействительности сделок"
	Private Const MeasureTypeRefusal As String = "Отказ от исполнения сделок должника"
	Private Const MeasureTypeOther As String = "Иные меры"

#End Region

#Region "Constructors"

	''' <summary>
	''' Loads everything eagerly. Because row 0 is indexed without a count check, an id with no
	''' procedure row fails here rather than when the table is built.
	''' </summary>
	Public Sub New(manprocID As Guid, debtorID As Guid, procedureID As Guid, timeProvider As ITimeProvider)
		_manProcID = manprocID
		_debtorID = debtorID
		_procedureID = procedureID
		_timeProvider = timeProvider
		_debtorInfo = GetDebtorInfo(_debtorID)
		_manProcRow = ManagerProcedureBO.GetByManProcId(_manProcID).ManagerProcedure(0)
	End Sub

#End Region

#Region "Public Methods"

	''' <summary>
	''' Reloads the procedure dataset instead of reusing _manProcRow, so the JSON measures reflect
	''' the current database state. It then appends letter-based items and dispatches on
	''' procedureType. Types not listed in the Select return String.Empty.
	''' </summary>
	Public Function GetMeasuresTable(procedureType As DBCommon.ManagerProcedureType) As String
		Dim result As String = String.Empty
		Dim manprocDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcID)
		Dim _proceduresList As New List(Of Procedures.MeasureInfo)
		If manprocDS.ManagerProcedure.Count > 0 Then
			' The measure column holds a JSON array of MeasureInfo. A non-Nothing result replaces
			' _measureList; a Nothing result leaves the list's previous contents in place.
			_proceduresList = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Procedures.MeasureInfo))(manprocDS.ManagerProcedure(0).measure)
			If Not _proceduresList Is Nothing Then
				_measureList = _proceduresList.Select(Function(x) New MeasureTableItem(x)).ToList()
			End If
		End If
		' Start of the letter period: the resolution start date when present, otherwise the
		' procedure start. For example, a row with both dates set uses proc_start_resolute.
		Dim mailStartDate As Date
		If _manProcRow.Isproc_start_resoluteNull Then
			mailStartDate = _manProcRow.procedure_start
		Else
			mailStartDate = _manProcRow.proc_start_resolute
		End If
		' Only outgoing letters flagged for the report, in the period from mailStartDate up to the
		' time provider's current moment.
		Dim listMailOut As List(Of MailOutDS.MailOutRow) = MailOutBO.GetByManProcIdAndDatePeriodAndIncludeReport(_manProcID, mailStartDate, _timeProvider.Now, True).MailOut.ToList
		' Incoming letters are not date-filtered. The whole list is handed to every outgoing item,
		' which picks its own replies by reply_id.
		Dim listMailIn As List(Of MailDS.MailInRow) = MailInBO.GetByManProcIdAndIncludeReport(_manProcID, True).MailIn.ToList()
		' Each outgoing letter becomes one "Иные меры" item, so letters appear only in sections
		' with that exact heading type.
		_measureList.AddRange(listMailOut.Select(Function(x) New MeasureTableItem(x, _debtorInfo, listMailIn)))
		Select Case procedureType
			Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.AbsentDebtorNew, DBCommon.ManagerProcedureType.AbsentDebtor
				result = GetMeasuresForProvidingTableANFD()
			Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
				result = GetMeasuresForProvidingTableN()
			Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
				result = GetMeasuresForProvidingTableVU()
			Case DBCommon.ManagerProcedureType.DebtRestructuring
				result = GetMeasuresForProvidingTableRD()
			Case DBCommon.ManagerProcedureType.PropertyRealization
				result = GetMeasuresForProvidingTableRP()
		End Select
		Return result
	End Function

#End Region

#Region "Private Common Methods"

	''' <summary>
	''' Property-realization layout: three headings, each followed by the items of its type, or by a
	''' dash row when there are none.
	''' </summary>
	Private Function GetMeasuresForProvidingTableRP() As String
		Dim builder As New StringBuilder
		builder.Append("<table  border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
		builder.Append("<tr><td width=""50%"" align=""center"">Принятые меры</td><td width=""50%"" align=""center"">Результаты</td></tr>")
		builder.Append("<tr><td width=""50%"">Требования, предъявляемые в арбитражный суд, о признании недействительности сделок и решений, а также требований о применении последствий недействительности ничтожных сделок, заключенных или исполненных должником:</td><td align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Требования, предъявляемые в АС, о признании недействительности сделок")
		builder.Append("<tr><td width=""50%"">Ведение в судах дел об истребовании или о передаче имущества гражданина либо в пользу гражданина:</td><td align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Ведение в судах дел по имуществу гражданина")
		builder.Append("<tr><td width=""50%"">Иные меры: </td><td align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Иные меры")
		builder.Append("</table>")
		Return builder.ToString
	End Function

	''' <summary>
	''' Debt-restructuring layout. Its type strings differ from the other layouts (e.g. "…согласия
	''' ФУ"), so an item appears only under a layout whose string it equals exactly.
	''' </summary>
	Public Function GetMeasuresForProvidingTableRD() As String
		Dim builder As New StringBuilder
		builder.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
		builder.Append("<tr align=""center""><td width=""50%"">Меры</td><td width=""50%"">Итоги реализации мер</td></tr>")
		builder.Append("<tr><td width=""50%"">Совершение должником сделок с&#xA0;имуществом с&#xA0;письменного согласия финансового управляющего:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Совершение должником сделок с имуществом с письменного согласия ФУ")
		' This heading carries a dash in its own result cell, unlike the other headings here,
		' which leave it empty.
		builder.Append("<tr><td width=""50%"">Заявления, предъявленные в&#xA0;арбитражный суд, о&#xA0;признании недействительными сделок по&#xA0;основаниям, предусмотренным статьями 61.2 и&#xA0;61.3 Федерального закона «О&#xA0;несостоятельности (банкротстве)» от&#xA0;26.10.2002 г. № 127-ФЗ, а&#xA0;также сделок, совершенных с&#xA0;нарушением Федерального закона «О&#xA0;несостоятельности (банкротстве)» от&#xA0;26.10.2002 г. № 127-ФЗ (суть требования):</td><td width=""50%"" align=""center"">—</td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Требования, предъявляемые в АС, о признании недействительности сделок")
		builder.Append("<tr><td width=""50%"">Информация об&#xA0;участии финансового управляющего в&#xA0;качестве третьего лица, не&#xA0;заявляющего самостоятельных требований относительно предмета спора, на&#xA0;стороне должника в&#xA0;судах по&#xA0;спорам, касающимся имущества:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Участие ФУ в качестве третьего лица, на стороне должника")
		builder.Append("<tr><td width=""50%"">Ходатайства перед арбитражным судом о&#xA0;принятии мер по&#xA0;обеспечению сохранности имущества должника, а также об отмене таких мер:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Ходатайства о принятии мер по обеспечению сохранности имущества")
		builder.Append("<tr><td width=""50%"">Отказ от&#xA0;исполнения сделок должника, заявленный в&#xA0;порядке, установленном Федеральным законом «О&#xA0;несостоятельности (банкротстве)» от&#xA0;26.10.2002 г. № 127-ФЗ:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Отказ от исполнения сделок должника")
		builder.Append("<tr><td width=""50%"">Иные меры</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Иные меры")
		builder.Append("</table>")
		Return builder.ToString
	End Function

#Region "Общая Процедура"

	''' <summary>
	''' Layout shared by competitive proceedings and absent-debtor procedures; four item sections.
	''' </summary>
	Private Function GetMeasuresForProvidingTableANFD() As String
		Dim builder As New StringBuilder
		builder.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
		builder.Append("<tr><td width=""50%"" align=""center"">Принятые меры</td><td width=""50%"" align=""center"">Результаты</td></tr>")
		builder.Append("<tr><td width=""50%"">Требования, предъявляемые в&#xA0;арбитражный суд, о&#xA0;признании недействительности сделок и&#xA0;решений, а&#xA0;также требований о&#xA0;применении последствий недействительности ничтожных сделок, заключенных или исполненных должником:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Требования, предъявляемые в АС, о признании недействительности сделок")
		builder.Append("<tr><td width=""50%"">Заявленные отказы от&#xA0;исполнения договоров и&#xA0;иных сделок:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Заявленные отказы от исполнения договоров и иных сделок")
		builder.Append("<tr><td width=""50%"">Выявление и&#xA0;истребование имущества должника, находящегося во&#xA0;владении у&#xA0;третьих лиц, в&#xA0;том числе:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Выявление и истребование имущества должника, находящегося во владении у третьих лиц")
		builder.Append("<tr><td width=""50%"">Иные меры</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Иные меры")
		builder.Append("</table>")
		Return builder.ToString
	End Function

#End Region

#Region "Наблюдение, Финансовое оздоровление"

	''' <summary>
	''' Observation layout. Its consent section matches "…согласия ВУ" rather than the "ФУ" string
	''' used by the restructuring layout.
	''' </summary>
	Public Function GetMeasuresForProvidingTableN() As String
		Dim builder As New StringBuilder
		builder.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
		builder.Append("<tr align=""center""><td width=""50%"" align=""center"">Меры</td><td width=""50%"" align=""center"">Итоги реализации мер</td></tr>")
		builder.Append("<tr><td width=""50%"">Совершение должником сделок с&#xA0;имуществом с&#xA0;письменного согласия временного управляющего:</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Совершение должником сделок с имуществом с письменного согласия ВУ")
		builder.Append("<tr><td width=""50%"">Требования, предъявленные в&#xA0;арбитражный суд, о&#xA0;признании недействительности сделок и&#xA0;решений, а&#xA0;также требований о&#xA0;применении последствий недействительности ничтожных сделок, заключенных или исполненных должником (суть требования):</td><td align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Требования, предъявляемые в АС, о признании недействительности сделок")
		builder.Append("<tr><td width=""50%"">Ходатайства перед арбитражным судом о&#xA0;дополнительных мерах по&#xA0;обеспечению сохранности имущества:</td><td align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Ходатайства перед АС о доп. мерах по обеспечению сохранности имущества")
		builder.Append("<tr><td width=""50%"">Ходатайства в&#xA0;арбитражный суд об&#xA0;отстранении руководителя должника от&#xA0;должности:</td><td align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Ходатайства в АС об отстранении руководителя должника от должности")
		builder.Append("<tr><td width=""50%"">Иные меры</td><td align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Иные меры")
		builder.Append("</table>")

		Return builder.ToString
	End Function

#End Region

#Region "Внешнее Управление, Конкурсное производство"

	''' <summary>
	''' External-management layout. Most rows are fixed with a dash result; only the inventory row
	''' reads data. Items are listed only under the invalid-deals, refusal and "Иные меры" headings.
	''' </summary>
	Public Function GetMeasuresForProvidingTableVU() As String
		Dim builder As New StringBuilder
		Dim inventoryData As String = "—"
		' An em dash is shown when inventory_data is null; otherwise the stored text is inserted
		' into the cell as is.
		If Not _manProcRow.Isinventory_dataNull Then inventoryData = _manProcRow.inventory_data
		builder.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
		builder.Append($"<tr><td width=""50%"">Проведение инвентаризации имущества</td><td  width=""50%"" align=""center"">{inventoryData}</td></tr>")
		builder.Append("<tr><td width=""50%"">Сведения о&#xA0;собрании кредиторов, утвердившем план внешнего управляющего</td><td width=""50%"" align=""center"">—</td></tr>")
		builder.Append("<tr><td width=""50%"">Совершение крупных сделок, а&#xA0;также сделок, в&#xA0;совершении которых имеется заинтересованность, с&#xA0;согласия собрания кредиторов (комитета) кредиторов</td><td width=""50%"" align=""center"">—</td></tr>")
		builder.Append("<tr><td width=""50%"">Совершение сделок по&#xA0;продаже заложенного имущества с&#xA0;согласия кредиторов</td><td width=""50%"" align=""center"">—" & "</td></tr>")
		builder.Append("<tr><td width=""50%"">Совершение сделок, перечисленных в&#xA0;п. 4&#xA0;ст. 101&#xA0;Федерального закона «О&#xA0;несостоятельности (банкротстве)»</td><td width=""50%"" align=""center"">—</td></tr>")
		builder.Append("<tr><td width=""50%"">Совершение сделок, не&#xA0;включенных в&#xA0;план внешнего управления, влекущих увеличение задолженности должника на&#xA0;20%, с&#xA0;согласия собрания (комитета) кредиторов</td><td width=""50%"" align=""center"">—</td></tr>")
		builder.Append("<tr><td width=""50%"">Требования, предъявляемые в&#xA0;арбитражный суд, о&#xA0;признании недействительности сделок и&#xA0;решений, а&#xA0;также требований о&#xA0;применении последствий недействительности ничтожных сделок, заключенных или исполненных должником:</td><td align=""center"" width=""50%""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Требования, предъявляемые в АС, о признании недействительности сделок")
		builder.Append("<tr><td width=""50%"">Отказ от&#xA0;исполнения договоров и&#xA0;иных сделок должника в&#xA0;соответствии со&#xA0;ст. 102&#xA0;Федерального закона «О&#xA0;несостоятельности (банкротстве)»:</td><td align=""center"" width=""50%""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Отказ от исполнения сделок должника")
		builder.Append("<tr><td width=""50%"">Решения, влекущие увеличение расходов должника, не&#xA0;предусмотренных планом внешнего управления</td><td width=""50%"" align=""center"">—</td></tr>")
		builder.Append("<tr><td width=""50%"">Иные меры</td><td width=""50%"" align=""center""></td></tr>")
		AppendMeasuresWithMeasureTypeToTable(builder, "Иные меры")
		builder.Append("</table>")
		Return builder.ToString
	End Function

#End Region

#End Region


	''' <summary>
	''' Writes rows for every item whose measureType equals measureType exactly (case-sensitive).
	''' Dated items come first, then undated ones. Numbering restarts at 1 for each call and runs
	''' across both groups: two dated items and one undated item give 1), 2), 3). A section with no
	''' items gets a single dash row.
	''' </summary>
	Private Sub AppendMeasuresWithMeasureTypeToTable(buffer As StringBuilder, measureType As String)
		Dim num As Integer = 0
		Dim measures As List(Of MeasureTableItem) = _measureList.Where(Function(x) x.measureType = measureType).ToList
		If measures.Count > 0 Then
			' OrderBy is a stable sort, so items with equal dates keep list order: JSON measures
			' come before letter items because letters were appended after them.
			For Each measure As MeasureTableItem In measures.Where(Function(x) x.measureDate IsNot Nothing).OrderBy(Function(x) x.measureDate).ToList
				num += 1
				buffer.Append(AppendSingleMeasureToTable(measure, num))
			Next
			' Undated items keep their list order and continue the numbering after the dated ones.
			For Each measure As MeasureTableItem In measures.Where(Function(x) x.measureDate Is Nothing).ToList
				num += 1
				buffer.Append(AppendSingleMeasureToTable(measure, num))
			Next
		Else
			buffer.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
		End If
	End Sub

	''' <summary>
	''' Produces one table row. The left cell holds "num) [date] message" and the right cell holds
	''' the result, or a dash when the result is empty. The date uses ToShortDateString, so its
	''' format follows the current culture.
	''' </summary>
	Private Function AppendSingleMeasureToTable(measure As MeasureTableItem, num As Integer) As String
		Dim builder As New StringBuilder
		builder.Append("<tr><td valign=""top"">")
		' Escaping happens before CRLF becomes <br/>, so the inserted line breaks stay markup
		' while any tags in the message are escaped.
		Dim msg As String = XmlUtils.EscapeTags(measure.measureMessage)
		msg = msg.Replace(vbCrLf, "<br/>")
		If measure.measureDate Is Nothing Then
			' Without a date, the first character is lowercased so the text follows the number
			' directly: "Запрос" gives "1) запрос". Messages of length 0 or 1 are left unchanged.
			If msg.Length > 1 Then
				msg = msg.Substring(0, 1).ToLower() & msg.Substring(1, msg.Length - 1)
			End If
			builder.AppendFormat("{0}) {1}", num, msg)
		Else
			builder.AppendFormat("{0}) {1} {2}", num, measure.measureDate.Value.ToShortDateString, msg)
		End If
		' Null or empty results produce a dash cell. Otherwise the result is escaped and its CRLFs
		' become <br/> after escaping, as with the message.
		If String.IsNullOrEmpty(measure.measureResult) Then
			builder.Append("</td><td width=""50%"" align=""center"">—</td></tr>")
		Else
			Dim resultStr As String = $"</td><td valign=""top"">{XmlUtils.EscapeTags(measure.measureResult)}</td></tr>"
			resultStr = resultStr.Replace(vbCrLf, "<br/>")
			builder.Append(resultStr)
		End If
		Return builder.ToString
	End Function

	''' <summary>
	''' One table entry, built either from a stored JSON measure or from an outgoing letter. Only
	''' measureDate and measureType drive placement and ordering; the message and result are display
	''' text.
	''' </summary>
	Private Class MeasureTableItem
		Public Property measureDate As Date?
		Public Property measureType As String
		Public Property measureMessage As String
		Public Property measureResult As String
		''' <summary>
		''' Copies the JSON measure fields directly; a missing date yields an undated item that
		''' sorts after dated ones.
		''' </summary>
		Public Sub New(info As Procedures.MeasureInfo)
			Me.measureDate = info.ДатаПринятойМеры
			Me.measureType = info.ВидМеры
			Me.measureMessage = info.ПринятаяМера
			Me.measureResult = info.Результат
		End Sub
		''' <summary>
		''' Letter-based item. The send date becomes the measure date, or the item is undated when
		''' unsent. The message is report_string, falling back to document_name when report_string
		''' is null or whitespace.
		''' </summary>
		Public Sub New(outRow As MailOutDS.MailOutRow, debtorInfo As DebtorFullInfo, listMailIn As List(Of MailDS.MailInRow))
			If outRow.Issend_dateNull Then
				measureDate = Nothing
			Else
				measureDate = outRow.send_date
			End If
			measureType = "Иные меры"
			measureMessage = String.Empty
			If outRow.Isreport_stringNull OrElse String.IsNullOrWhiteSpace(outRow.report_string) Then
				measureMessage = outRow.document_name
			Else
				measureMessage = outRow.report_string
			End If
			measureResult = GetResult(outRow, debtorInfo, listMailIn)
		End Sub
		''' <summary>
		''' Concatenates one text fragment per incoming reply whose reply_id equals this letter's
		''' mail_id and whose include_report flag is set. Replies without a reply_id are never
		''' matched. A letter with no such replies yields an empty string, which the table shows as
		''' a dash.
		''' </summary>
		Private Function GetResult(outRow As MailOutDS.MailOutRow, debtorInfo As DebtorFullInfo, listMailIn As List(Of MailDS.MailInRow)) As String
			Dim resultStr As New System.Text.StringBuilder
			Dim listInc As List(Of MailDS.MailInRow) = listMailIn.Where(Function(x) Not x.Isreply_idNull AndAlso x.reply_id = outRow.mail_id).ToList
			For Each mailIn As MailDS.MailInRow In listInc
				If mailIn.include_report Then
					Dim senderString As String
					' Sender wording depends on the letter's type_request. When it is null or not
					' a listed type, the reply's sender is put in the nominative. Bailiffs gives
					' the debtor's full genitive name. Courts gives the debtor's short name plus,
					' when present, the director's name.
					If outRow.Istype_requestNull Then
						senderString = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mailIn.sender, OBVEVO.Domain.Declension.Padezh.Nominative)
					ElseIf outRow.type_request = OBVEVO.Data.DBCommon.DebtorNameRequestType.Bailiffs Then
						senderString = debtorInfo.FullNameGenetive
					ElseIf outRow.type_request = OBVEVO.Data.DBCommon.DebtorNameRequestType.Courts Then
						senderString = debtorInfo.ShortName
						If Not String.IsNullOrEmpty(debtorInfo.DirectorFullName) Then
							' The director's name is declined to the nominative. The third
							' argument is whether the analyzer reports a nonzero РодЧисло for that
							' name.
							senderString = senderString & ", " & MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(debtorInfo.DirectorFullName, OBVEVO.Domain.Declension.Padezh.Nominative, New Склонятель().Проанализировать(debtorInfo.DirectorFullName).РодЧисло <> 0)
						End If
					Else
						senderString = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mailIn.sender, OBVEVO.Domain.Declension.Padezh.Nominative)
					End If
					' Four shapes, by receipt date and report text. With no date and no text:
					' "Получен ответ от X". With no date and text: the trimmed text. With a date
					' and no text: "<date> получен ответ от X". With a date and text: the date
					' followed by the text.
					If mailIn.Isreceipt_dateNull Then
						If mailIn.Isreport_stringNull OrElse String.IsNullOrEmpty(mailIn.report_string) Then
							resultStr.AppendFormat("Получен ответ от {0}" & vbCrLf, senderString)
						Else
							resultStr.Append(mailIn.report_string.Trim())
						End If
					Else
						If mailIn.Isreport_stringNull Then
							resultStr.AppendFormat("{0} получен ответ от {1}" & vbCrLf, mailIn.receipt_date.ToShortDateString, senderString)
						Else
							Dim itemString As String
							' Texts of one character or fewer skip prefix stripping and are used
							' as is.
							If mailIn.report_string.Length > 1 Then
								' Matches only a leading dd.dd.dddd digit pattern. Removing it
								' avoids printing two dates, since the receipt date is prepended
								' below; the remainder is trimmed.
								Dim datePrefixRegex As Regex = New Regex("^\d\d\.\d\d\.\d\d\d\d")
								Dim report_string As String = mailIn.report_string
								If datePrefixRegex.Match(mailIn.report_string).Success Then
									report_string = datePrefixRegex.Replace(report_string, "").Trim()
								End If
								itemString = report_string
							Else
								itemString = mailIn.report_string
							End If
							resultStr.AppendFormat("{0} {1}", mailIn.receipt_date.ToShortDateString, itemString.Trim())
						End If
					End If
				End If
			Next
			Return resultStr.ToString
		End Function
	End Class
End Class
