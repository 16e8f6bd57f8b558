' Routes archive toolbar commands and builds text for generated documents. A toolbar click passes
' the button's Tag string to ExecuteCommand, which runs the command only if IsCommandEnabled
' allows it. IsCommandEnabled reads _selectedCount, which UpdateToolBarState refreshes from
' CountSelectedRows. UpdateToolBarState must therefore run after the archive grid's selection
' changes, or both the buttons and the command gate act on a stale count. CollectDebitorEntries
' turns the parameter cache into address and name pairs for debtors. BuildDealDescription writes
' Russian prose about a deal's executions.
Imports System.Linq
Imports Xceed.Grid
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Deals
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports GALRIRIX.Defender
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Documents
Imports OBVEVO.MonitoringProcedures.CreditorClaim
Imports OBVEVO.Procedures
Imports OBVEVO.WebView2Adapter
Imports GALRIRIX.UIBase
Imports GARTARO.NameDeclension.Core

Namespace ManagerProcedureForms
Partial Public Class ActionEditForm
	Inherits System.Windows.Forms.Form
#Disable Warning BC42105 ' В конце функции перехода отсутствует оператор Return, при его достижении будет возвращено значение "Nothing".
#Disable Warning BC42105 ' В конце функции перехода отсутствует оператор Return, при его достижении будет возвращено значение "Nothing".


	''' <summary>
	''' Метод получает оповещаемых дебиторов
	''' </summary>
	''' <returns> список оповещаемых  </returns>
	Private Function CollectDebitorEntries() As List(Of LabelValue)
		Dim name As String = String.Empty
		Dim address As String = String.Empty

		' The suffix comes from the "dataname" cell of the grid row at deptorRowNumber. It picks
		' which numbered debitor properties match below.
		Dim strNum As String = Me.GetNumberSuffix(CStr(Me.ctlParamGrid.Grid.DataRows(Me._generationContext.deptorRowNumber).Cells("dataname").Value))

		Dim res As New List(Of LabelValue)
		For Each id As Guid In _generationContext.arDIds
			Dim deptorDebitor As DeptorsDebtDS = DeptorDebtsBO.GetByID(id, Nothing)
			' Each debtor scans a fresh copy of the cached parameter set, not the cache itself.
			Dim propMac As InternalDS = CType(_generationContext.paramCache.Copy(), InternalDS)
			For Each drProp As System.Data.DataRow In propMac.Props.Rows
				Dim dr As System.Data.DataRow = CType(drProp, System.Data.DataRow)
				' The third column holds a dotted property path. Only its first segment is tested
				' as the "debitor" prefix.
				Dim debt As String() = CStr(dr(2)).Split(CChar("."))
				' A match needs the "debitor" prefix and "name" plus the suffix anywhere in the
				' path. For example, with suffix "2", "Debitor.Name2" matches and "Debitor.Name1"
				' does not.
				If debt(0).ToLower() = "debitor" AndAlso CStr(dr(2)).ToLower().IndexOf("name" + strNum) > -1 Then

					' Only the first DeptorsDebt row of the loaded record is read.
					name = deptorDebitor.DeptorsDebt(0).DebitorName

					' A path containing "name_tv_p" plus the suffix asks for the dative form of
					' the debtor name instead of the raw one.
					If CStr(dr(2)).ToLower().IndexOf("name_tv_p" + strNum) > -1 Then
						name = DeclensionUtils.GetTextToPadezh(name, Padezh.Dative)
					End If

					address = deptorDebitor.DeptorsDebt(0).DebitorAddress
				End If
			Next

			' An entry is added when the name or the address is non-empty. Address is passed
			' first, then name.
			If Not String.IsNullOrEmpty(name) OrElse Not String.IsNullOrEmpty(address) Then
				res.Add(New LabelValue(address, name))
			End If

		Next

		Return res
	End Function

	Private Function ValidateTransferName(transferType As Integer, notary As String, bankCardNumbers As String, documentName As String, skipClear As Boolean) As Boolean
		If transferType = 2 AndAlso Not skipClear Then
			If notary.ToLower() = "Выбрать…".ToLower() OrElse notary = "________________" Then
				notary = String.Empty
			End If

			If bankCardNumbers.ToLower() = "Выбрать…".ToLower() Then
				bankCardNumbers = String.Empty
			End If
		End If

		' Only the document name decides the result. An empty or null name shows a warning and
		' returns False.
		If String.IsNullOrEmpty(documentName) Then
			Alert.Warning(Me, "Перенос документов без названия невозможен.")
			Return False
		End If

		Return True
	End Function

	Private Function BuildDealDescription(deal As Сделки, asList As Boolean) As String
		Dim стр As New System.Text.StringBuilder()

		Dim i As Integer = 0

		' The counterparty name is analysed once here and reused for every execution item.
		Dim должник As Slepov.Russian.Morpher.IСклоняемое = (New Slepov.Russian.Morpher.Склонятель()).Проанализировать(deal.Контрагент.Наименование)
		Dim должникЭтоФИО As Boolean = False
		Dim должникМуск As Boolean = False 'имеет смысл, только если должникЭтоФИО

		' If the analyser returns Nothing, both flags stay False and the undeclined name is used
		' in both cases.
		If должник IsNot Nothing Then
			должникЭтоФИО = должник.ЯвляетсяФИО
			должникМуск = CInt(должник.РодЧисло) <> 0
		End If

		' Only full names are declined, into Padezh.Dative here and Padezh.Accusative below, and должникМуск
		' is passed as the gender flag.
		Dim ShortNameDat As String = CStr(IIf(должникЭтоФИО, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Dative, должникМуск), deal.Контрагент.Наименование))
		Dim ShortNameVin As String = CStr(IIf(должникЭтоФИО, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Accusative, должникМуск), deal.Контрагент.Наименование))

		' Each execution item adds one clause, numbered from 1 by i.
		For Each iSpend As Исполнение In deal.Исполнение
			i += 1
			' In prose mode, later items are joined with ", и". For example, two items give "
			' получил от X … рублей., и передал Y …".
			If Not String.IsNullOrEmpty(стр.ToString()) AndAlso Not asList Then
				стр.Append(", и")
			End If

			' List mode starts each item on a new HTML line with its number, such as "<br/>2.".
			If asList Then
				стр.Append("<br/>" & i.ToString & ".")
			End If

			' Money items state the item's own amount. The property branches below state the
			' contract price instead.
			If iSpend.Тип = "Денежные средства" Then
				If iSpend.Приходящие Then
					стр.Append(" получил от " & ShortNameVin)
				Else
					стр.Append(" передал " & ShortNameDat)
				End If
				стр.Append(" денежные средства в размере " & iSpend.Сумма & " рублей.")
			Else
				If iSpend.Приходящие Then
					' Real estate, vehicles and securities use the "в собственность" wording.
					' Other non-money types use plain received or transferred wording.
					If iSpend.Тип = "Недвижимое имущество" Or iSpend.Тип = "Транспортные средства" Or iSpend.Тип = "Ценные бумаги" Then
						стр.Append(" получил в собственность от " & ShortNameVin)
					Else
						стр.Append(" получил от " & ShortNameVin)
					End If
				Else
					If iSpend.Тип = "Недвижимое имущество" Or iSpend.Тип = "Транспортные средства" Or iSpend.Тип = "Ценные бумаги" Then
						стр.Append(" передал в собственность " & ShortNameDat)
					Else
						стр.Append(" передал " & ShortNameDat)
					End If
				End If

				' Each descriptive field is appended only when non-empty, so missing fields leave
				' no empty separators.
				If iSpend.Тип = "Недвижимое имущество" Then
					стр.Append(" следующее недвижимое имущество: ")

					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Вид_имущества) Then
						стр.Append(iSpend.Дополнительные_поля.Вид_имущества)
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Наименование) Then
						стр.Append(", " + iSpend.Дополнительные_поля.Наименование)
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Площадь) Then
						стр.Append(", площадью " & iSpend.Дополнительные_поля.Площадь & " кв.м")
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Адрес) Then
						стр.Append(", расположенное по адресу: " & iSpend.Дополнительные_поля.Адрес)
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Кадастровый_номер) Then
						стр.Append(", кадастровый номер: " & iSpend.Дополнительные_поля.Кадастровый_номер)
					End If

					стр.Append(", по цене " & deal.Договор.Сумма & " рублей")
				ElseIf iSpend.Тип = "Транспортные средства" Then
					стр.Append(" следующее транспортное средство: ")

					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Вид_имущества) Then
						стр.Append(iSpend.Дополнительные_поля.Вид_имущества)
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Наименование) Then
						стр.Append(", " + iSpend.Дополнительные_поля.Наименование)
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Год_выпуска) Then
						стр.Append(", " + iSpend.Дополнительные_поля.Год_выпуска + " г. в.")
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.VIN) Then
						стр.Append(", VIN " + iSpend.Дополнительные_поля.VIN)
					End If

					стр.Append(", по цене " & deal.Договор.Сумма & " рублей")
				ElseIf iSpend.Тип = "Ценные бумаги" Then
					стр.Append(" следующие ценные бумаги: ")

					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Вид_имущества) Then
						стр.Append(iSpend.Дополнительные_поля.Вид_имущества)
					End If
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Эмитент) Then
						стр.Append(" " + iSpend.Дополнительные_поля.Эмитент)
					End If

					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Количество) Then
						стр.Append(", в количестве " + iSpend.Дополнительные_поля.Количество)
					End If

					стр.Append(", по цене " & deal.Договор.Сумма & " рублей")
				Else
					' Types without a dedicated branch get only their short name and no price.
					If Not String.IsNullOrEmpty(iSpend.Дополнительные_поля.Краткое_наименование) Then
						стр.Append(" " + iSpend.Дополнительные_поля.Краткое_наименование)
					End If
				End If
			End If
		Next

		Return стр.ToString()
	End Function

	Private Sub OnToolBarButtonClick(sender As Object, e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick
		Me.ExecuteCommand(CStr(e.Button.Tag()))
	End Sub

	''' <summary>
	''' Commands not listed, such as ChangeParam, Sort, Refresh or any unknown tag, default to
	''' enabled. An unknown tag therefore reaches the Case Else in ExecuteCommand.
	''' </summary>
	Private Function IsCommandEnabled(cmd As String) As Boolean
		' Open and Rename need exactly one selected row. Delete, mail-out and copy need at least
		' one.
		Dim oneOrMore As Boolean = _selectedCount > 0
		Dim one As Boolean = _selectedCount = 1
		Dim res As Boolean = True

		Select Case cmd
			Case "OpenDocument"
				res = one
			Case "DeleteDocument"
				res = oneOrMore
			Case "RenameDocument"
				res = one
			Case "CreateMailOut"
				res = oneOrMore
			Case "CopyDocument"
				res = oneOrMore
		End Select

		Return res
	End Function

	Private Sub UpdateToolBarState()
		' The count is cached in _selectedCount, which IsCommandEnabled reads for every button and
		' for every executed command.
		Me._selectedCount = Me.CountSelectedRows(ctlArchiveGrid)

		Dim toolButton As ToolBarButton
		For Each toolButton In Me.ctlToolBar.Buttons
			toolButton.Enabled = Me.IsCommandEnabled(CStr(toolButton.Tag))
		Next
	End Sub

	Private Function CountSelectedRows(grid As DataGrid) As Integer
		If grid.DataSource IsNot Nothing Then

			' records is the last index of the bound list, not its length. An empty source gives
			' -1 and the loop does not run.
			Dim records As Integer = Me.BindingContext(grid.DataSource).Count - 1
			Dim i As Integer = 0
			Dim selected As Integer = 0

			Do While i <= records
				' Any exception from IsSelected for a row is swallowed, and that row is not
				' counted.
				Try
					If grid.IsSelected(i) Then
						selected += 1
					End If
				Catch
					' do nothing
				End Try

				i += 1
			Loop

			' With no explicit selection, a current row counts as one selected row. The single-row
			' commands then act on the focused row.
			If selected = 0 AndAlso grid.CurrentRowIndex >= 0 Then
				selected = 1
			End If

			Return selected
		Else
			' A grid with no data source reports zero, which disables every selection-dependent
			' command.
			Return 0
		End If
	End Function

	Private Sub ExecuteCommand(cmd As String)
		' A disabled command returns silently, without an error.
		If IsCommandEnabled(cmd) Then
			Select Case cmd
				Case "ChangeParam"
					Me.EditSelectedParam()
				Case "OpenDocument"
					Me.OpenArchiveDocument()
				Case "DeleteDocument"
					Me.DeleteArchiveDocuments()
				Case "RenameDocument"
					Me.RenameArchiveDocument()
				Case "CreateMailOut"
					Me.RegisterSelectedDocuments()
				Case "CopyDocument"
					Me.CopyArchiveDocument()
				Case "Sort"
					' Sorts the archive table by last update, newest first.
					SortTable(Me._archiveData.DocumentArchive, "[last_updated] DESC", False)
				Case "Refresh"
					Me.LoadArchive()
				Case Else
					' Reached only for tags that IsCommandEnabled did not reject, so any unmapped
					' button tag throws here.
					Throw New NotSupportedException("Unknown command")
			End Select
		End If
	End Sub

End Class
End Namespace
