Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Data.ACAPStamp.Controllers
Imports GARTARO.NameDeclension.Data
Imports GARTARO.NameDeclension.Data.Interfaces
Imports App.CreditorImport

Namespace OBVEVO.Interop.Controllers
	Public Class ImportProcedureController

#Region "Шаблонная версия"
		''' <summary>
		''' Builds a plain-text snapshot of an existing contact: a header line stamped with the
		''' current local time, then one labelled line per non-null field, grouped into identity,
		''' registration address, postal address, phone, bank and note blocks separated by blank
		''' lines. UpdateData writes this text into the description of an imported contact that was
		''' matched to this one when ImportContactProperties is set, so the contact's previous
		''' values stay readable after its row is overwritten.
		''' </summary>
		Private Shared Function GetContactProperties(ByVal contact As OBVEVO.Data.ContactDS.ContactRow) As String
			Dim result As New StringBuilder
			result.AppendFormat("Свойства контрагента до импорта {0}", Date.Now.ToString())
			If Not contact.IsContactFullNameNull Then
				result.AppendLine().AppendFormat("Название/ФИО: {0}", contact.ContactFullName)
			End If
			If Not contact.IsContactTypeNameNull Then
				result.AppendLine().AppendFormat("Тип: {0}", contact.ContactTypeName)
			End If
			If Not contact.IsdirectorNull Then
				result.AppendLine().AppendFormat("Руководитель: {0}", contact.director)
			End If
			If Not contact.IsinnNull Then
				result.AppendLine().AppendFormat("ИНН: {0}", contact.inn)
			End If
			If Not contact.IskppNull Then
				result.AppendLine().AppendFormat("КПП: {0}", contact.kpp)
			End If
			If Not contact.IsogrnNull Then
				result.AppendLine().AppendFormat("ОГРН: {0}", contact.ogrn)
			End If
			' Both address headings are always written, even when every field under them is null,
			' so a contact with no address still yields the two headings with nothing beneath
			' them.
			result.AppendLine().AppendLine().AppendFormat("Адрес местонахождения/регистрации: ")
			If Not contact.Ispost_indexNull Then
				result.AppendLine().AppendFormat("Индекс: {0}", contact.post_index)
			End If
			If Not contact.IscountryNull Then
				result.AppendLine().AppendFormat("Страна: {0}", contact.country)
			End If
			If Not contact.Isregion1Null Then
				result.AppendLine().AppendFormat("Субъект РФ, район: {0}", contact.region1)
			End If
			If Not contact.IscityNull Then
				result.AppendLine().AppendFormat("Населенный пункт: {0}", contact.city)
			End If
			If Not contact.Isa_addressNull Then
				result.AppendLine().AppendFormat("Адрес (улица): {0}", contact.a_address)
			End If
			result.AppendLine().AppendLine().AppendFormat("Адрес для почтовых уведомлений: ")
			If Not contact.Ispost_index2Null Then
				result.AppendLine().AppendFormat("Индекс: {0}", contact.post_index2)
			End If
			If Not contact.Iscountry2Null Then
				result.AppendLine().AppendFormat("Страна: {0}", contact.country2)
			End If
			If Not contact.Isregion2Null Then
				result.AppendLine().AppendFormat("Субъект РФ, район: {0}", contact.region2)
			End If
			If Not contact.Iscity2Null Then
				result.AppendLine().AppendFormat("Населенный пункт: {0}", contact.city2)
			End If
			If Not contact.Isa_address2Null Then
				result.AppendLine().AppendFormat("Адрес (улица): {0}", contact.a_address2)
			End If
			' The phone block, and the bank block after it, get their extra blank line only when
			' at least one of their five fields is set; with all five null the whole block, blank
			' line included, is left out.
			If Not contact.Isphone_codeNull OrElse Not contact.IsphoneNull OrElse Not contact.IsemailNull OrElse Not contact.IscelphoneNull OrElse Not contact.IsfaxNull Then
				result.AppendLine()
				If Not contact.Isphone_codeNull Then
					result.AppendLine().AppendFormat("Телефонный код: {0}", contact.phone_code)
				End If
				If Not contact.IsphoneNull Then
					result.AppendLine().AppendFormat("Телефон: {0}", contact.phone)
				End If
				If Not contact.IsemailNull Then
					result.AppendLine().AppendFormat("Эл. почта: {0}", contact.email)
				End If
				If Not contact.IscelphoneNull Then
					result.AppendLine().AppendFormat("Моб. телефон: {0}", contact.celphone)
				End If
				If Not contact.IsfaxNull Then
					result.AppendLine().AppendFormat("Факс: {0}", contact.fax)
				End If
			End If
			If Not contact.Isbank_nameNull OrElse Not contact.Isbank_branch_nameNull OrElse Not contact.Isbank_bikNull OrElse Not contact.Isbank_korrschetNull OrElse Not contact.Isbank_schetNull Then
				result.AppendLine()
				If Not contact.Isbank_nameNull Then
					result.AppendLine().AppendFormat("Банк: {0}", contact.bank_name)
				End If
				If Not contact.Isbank_branch_nameNull Then
					result.AppendLine().AppendFormat("Отделение банка: {0}", contact.bank_branch_name)
				End If
				If Not contact.Isbank_bikNull Then
					result.AppendLine().AppendFormat("БИК: {0}", contact.bank_bik)
				End If
				If Not contact.Isbank_korrschetNull Then
					result.AppendLine().AppendFormat("Корр/счет: {0}", contact.bank_korrschet)
				End If
				If Not contact.Isbank_schetNull Then
					result.AppendLine().AppendFormat("Расчетный счет: {0}", contact.bank_schet)
				End If
			End If
			' Bank requisites and the note each open their own block after a blank line and appear
			' only when non-null.
			If Not contact.Isbank_requisitesNull Then
				result.AppendLine().AppendLine().AppendFormat("Реквизиты банка: {0}", contact.bank_requisites)
			End If
			If Not contact.IsdescriptionNull Then
				result.AppendLine().AppendLine().AppendFormat("Примечание: {0}", contact.description)
			End If

			Return result.ToString
		End Function

		''' <summary>
		''' Dispatches the element under the reader: names in
		''' ExportImportProcedureController.GetDefaultGroupList are containers handled by
		''' ReadDataByGroupName, and every other name is treated as a table row by
		''' ReadDataByTableName. With ReadGroupElements this forms a mutual recursion, so groups may
		''' contain further groups at any depth.
		''' </summary>
		Public Shared Sub ReadDataByGroupOrTable(ByVal reader As System.Xml.XmlReader, ByVal importProcedureData As ImportProcedureModel, ByVal importProcedureSetting As ImportProcedureSetting)
			If ExportImportProcedureController.GetDefaultGroupList.Contains(reader.Name) Then
				ReadDataByGroupName(reader, importProcedureData, importProcedureSetting)
				Return
			End If
			ReadDataByTableName(reader, importProcedureData, importProcedureSetting)
		End Sub

		''' <summary>
		''' Reads the children of the current group element one by one and dispatches each non-empty
		''' one. IsStartElement first skips whitespace, comments and processing instructions, so the
		''' loop ends at the first other node, normally the group's closing tag, or when Read
		''' returns False at the end of input.
		''' </summary>
		Private Shared Sub ReadGroupElements(ByVal reader As System.Xml.XmlReader, ByVal importProcedureData As ImportProcedureModel, ByVal importProcedureSetting As ImportProcedureSetting)
			Do While reader.Read AndAlso reader.IsStartElement
				If reader.IsEmptyElement Then
					'чтеине запустить чтение - вложенные элементы в пустом элементе обрабатывать не надо
				Else
					ReadDataByGroupOrTable(reader, importProcedureData, importProcedureSetting)
				End If
			Loop
		End Sub

		''' <summary>
		''' Decides by group name whether a container's children are read at all; names outside
		''' these lists, including any default group not named here, are ignored without reading
		''' their children. When a flag is off the method returns with the reader still on the group
		''' element, and the table cases in ReadDataByTableName test the same flags, so rows of
		''' those tables are dropped even if the reader later steps into the group's children.
		''' </summary>
		Public Shared Sub ReadDataByGroupName(ByVal reader As System.Xml.XmlReader, ByVal importProcedureData As ImportProcedureModel, ByVal importProcedureSetting As ImportProcedureSetting)
			Select Case reader.Name
				Case "ManagerProcedureTeams", "Workers", "DebtorAccounts", "Contacts", _
						"Commitments", "AccountCategories", "Suggestions", "EfrsbDemands", "DebtorFamilyRows", "ACAP_Statements"
					ReadGroupElements(reader, importProcedureData, importProcedureSetting)
				Case "MonetaryTransactions", "Accounts", "AccountTransactions"
					If importProcedureSetting.ImportAccountTransaction Then
						ReadGroupElements(reader, importProcedureData, importProcedureSetting)
					End If
					Return
				Case "BankruptcyEstate", "ItemGroups", "Items", _
						"DebtorDebts"
					If importProcedureSetting.ImportMassa Then
						ReadGroupElements(reader, importProcedureData, importProcedureSetting)
					End If

					Return
				Case "Mails", "MailIns", "MailOuts", "MailRegistries", "MailOthers"
					If importProcedureSetting.ImportMail Then
						ReadGroupElements(reader, importProcedureData, importProcedureSetting)
					End If
					Return
				Case "ItemClaimLink"
					' Item-to-claim links need both the estate and the current creditor registry;
					' UpdateData and SaveDataInDB test the same pair before remapping and saving
					' the link table.
					If importProcedureSetting.ImportMassa AndAlso importProcedureSetting.ImportCurrentCreditorRegistry Then
						ReadGroupElements(reader, importProcedureData, importProcedureSetting)
					End If
					Return
			End Select
		End Sub

		''' <summary>
		''' Turns one table element into one typed row: a new row is created from the matching table
		''' in the model, ExportImportProcedureController.FillDataInRow copies values from the
		''' element into the row's columns, and the row is added. The case values are table names
		''' read from the model at run time and are tried in order, first match winning; an element
		''' whose name matches none is ignored. Some tables are kept unconditionally, the rest only
		''' when the matching ImportProcedureSetting flag is set.
		''' </summary>
		Private Shared Sub ReadDataByTableName(ByVal reader As System.Xml.XmlReader, ByVal importProcedureData As ImportProcedureModel, _
		 ByVal importProcedureSetting As ImportProcedureSetting)
			Select Case reader.Name
				' The procedure row is filled by a dedicated routine that receives the whole
				' ManagerProcedureDS rather than only a column list.
				Case importProcedureData.ManagerProcedureDS.ManagerProcedure.TableName
					Dim row As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
					row = importProcedureData.ManagerProcedureDS.ManagerProcedure.NewManagerProcedureRow
					ExportImportProcedureController.FillDataInManagerProcedureRow(reader, importProcedureData.ManagerProcedureDS, row)
					' With ImportNotes off, free-text fields are nulled right after reading:
					' description here and on contacts, notes on account transactions, and comment
					' on item list and debtor debt rows.
					If Not importProcedureSetting.ImportNotes Then
						row.SetdescriptionNull()
					End If
					importProcedureData.ManagerProcedureDS.ManagerProcedure.AddManagerProcedureRow(row)
				Case importProcedureData.DebtorDS.Deptor.TableName
					Dim row As OBVEVO.Data.DeptorDS.DeptorRow
					row = CType(importProcedureData.DebtorDS.Deptor.NewRow, OBVEVO.Data.DeptorDS.DeptorRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.DebtorDS.Deptor.Columns, row)
					importProcedureData.DebtorDS.Deptor.AddDeptorRow(row)
				' Name declension entries do not become rows; ReadAsDeclension returns the parsed
				' info and sets fioId through the by-reference argument. An entry is kept only
				' when both are present, and a second entry with the same id makes Dictionary.Add
				' throw ArgumentException.
				Case "NameDeclension"
					Dim fioId = Guid.Empty
					Dim fioInfo = ExportImportProcedureController.ReadAsDeclension(reader, fioId)
					If fioId <> Guid.Empty AndAlso fioInfo IsNot Nothing Then
						importProcedureData.DeclensionDictionary.Add(fioId, fioInfo)
					End If
				Case importProcedureData.ManagerProcedureTeamDS.ManagerProcedureTeam.TableName
					Dim row As OBVEVO.Data.ManagerProcedureTeamDS.ManagerProcedureTeamRow
					row = CType(importProcedureData.ManagerProcedureTeamDS.ManagerProcedureTeam.NewRow, OBVEVO.Data.ManagerProcedureTeamDS.ManagerProcedureTeamRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.ManagerProcedureTeamDS.ManagerProcedureTeam.Columns, row)
					importProcedureData.ManagerProcedureTeamDS.ManagerProcedureTeam.AddManagerProcedureTeamRow(row)
				Case importProcedureData.WorkerDS.Worker.TableName
					Dim row As OBVEVO.Data.WorkerDS.WorkerRow
					row = CType(importProcedureData.WorkerDS.Worker.NewRow, OBVEVO.Data.WorkerDS.WorkerRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.WorkerDS.Worker.Columns, row)
					importProcedureData.WorkerDS.Worker.AddWorkerRow(row)
				Case importProcedureData.DebtorAccountDS.DeptorAccount.TableName
					Dim row As OBVEVO.Data.DeptorAccountDS.DeptorAccountRow
					row = CType(importProcedureData.DebtorAccountDS.DeptorAccount.NewRow, OBVEVO.Data.DeptorAccountDS.DeptorAccountRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.DebtorAccountDS.DeptorAccount.Columns, row)
					importProcedureData.DebtorAccountDS.DeptorAccount.AddDeptorAccountRow(row)
				Case importProcedureData.ContactDS.Contact.TableName
					Dim row As OBVEVO.Data.ContactDS.ContactRow
					row = importProcedureData.ContactDS.Contact.NewContactRow
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.ContactDS.Contact.Columns, row)
					If Not importProcedureSetting.ImportNotes Then
						row.SetdescriptionNull()
					End If
					importProcedureData.ContactDS.Contact.AddContactRow(row)
				Case importProcedureData.CommitmentDS.Commitment.TableName
					Dim row As OBVEVO.Data.CommitmentDS.CommitmentRow
					row = CType(importProcedureData.CommitmentDS.Commitment.NewRow, OBVEVO.Data.CommitmentDS.CommitmentRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.CommitmentDS.Commitment.Columns, row)
					importProcedureData.CommitmentDS.Commitment.AddCommitmentRow(row)
				Case importProcedureData.SuggestionDS.Suggestion.TableName
					Dim row As OBVEVO.Data.SuggestionDS.SuggestionRow
					row = CType(importProcedureData.SuggestionDS.Suggestion.NewRow, OBVEVO.Data.SuggestionDS.SuggestionRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.SuggestionDS.Suggestion.Columns, row)
					importProcedureData.SuggestionDS.Suggestion.AddSuggestionRow(row)
				Case importProcedureData.AccountDS.AccountCategory.TableName
					Dim row As OBVEVO.Data.AccountDS.AccountCategoryRow
					row = CType(importProcedureData.AccountDS.AccountCategory.NewRow, OBVEVO.Data.AccountDS.AccountCategoryRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.AccountDS.AccountCategory.Columns, row)
					importProcedureData.AccountDS.AccountCategory.AddAccountCategoryRow(row)
				Case importProcedureData.AccountDS.Account.TableName
					' Accounts and transactions are read only with ImportAccountTransaction;
					' without it AddDefaultDataIfNotExist later supplies a fresh set of accounts
					' for the new procedure.
					If importProcedureSetting.ImportAccountTransaction Then
						Dim row As OBVEVO.Data.AccountDS.AccountRow
						row = CType(importProcedureData.AccountDS.Account.NewRow, OBVEVO.Data.AccountDS.AccountRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.AccountDS.Account.Columns, row)
						importProcedureData.AccountDS.Account.AddAccountRow(row)
					End If
				Case importProcedureData.AccountDS.AccountTransaction.TableName
					If importProcedureSetting.ImportAccountTransaction Then
						Dim row As OBVEVO.Data.AccountDS.AccountTransactionRow
						row = importProcedureData.AccountDS.AccountTransaction.NewAccountTransactionRow
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.AccountDS.AccountTransaction.Columns, row)
						If Not importProcedureSetting.ImportNotes Then
							row.SetnotesNull()
						End If
						importProcedureData.AccountDS.AccountTransaction.AddAccountTransactionRow(row)
					End If
				Case importProcedureData.CreditorRegistryDS.CreditorRegistry.TableName
					If importProcedureSetting.ImportCreditorRegistry Then
						Dim row As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow
						row = CType(importProcedureData.CreditorRegistryDS.CreditorRegistry.NewRow, OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.CreditorRegistryDS.CreditorRegistry.Columns, row)
						importProcedureData.CreditorRegistryDS.CreditorRegistry.AddCreditorRegistryRow(row)
					End If
				' Current-registry elements go into the same CreditorRegistry table as ordinary
				' registry rows, so after parsing the two kinds differ only by their column
				' values, not by table.
				Case "CreditorCurRegistry"
					If importProcedureSetting.ImportCurrentCreditorRegistry Then
						Dim row As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow
						row = CType(importProcedureData.CreditorRegistryDS.CreditorRegistry.NewRow, OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.CreditorRegistryDS.CreditorRegistry.Columns, row)
						importProcedureData.CreditorRegistryDS.CreditorRegistry.AddCreditorRegistryRow(row)
					End If
				' Claims and their history are kept when either registry flag is set, while pawns
				' and buildings below need ImportCreditorRegistry itself; with only the current
				' registry imported, UpdateData finds no buildings and nulls every registry's
				' building_id.
				Case importProcedureData.CreditorRegistryDS.CreditorClaim.TableName
					If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
						Dim row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
						row = CType(importProcedureData.CreditorRegistryDS.CreditorClaim.NewRow, OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.CreditorRegistryDS.CreditorClaim.Columns, row)
						importProcedureData.CreditorRegistryDS.CreditorClaim.AddCreditorClaimRow(row)
					End If
				Case importProcedureData.CreditorRegistryDS.CreditorClaimHistory.TableName
					If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
						Dim row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow
						row = CType(importProcedureData.CreditorRegistryDS.CreditorClaimHistory.NewRow, OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.CreditorRegistryDS.CreditorClaimHistory.Columns, row)
						importProcedureData.CreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(row)
					End If
				Case importProcedureData.CreditorRegistryDS.CreditorClaimPawn.TableName
					If importProcedureSetting.ImportCreditorRegistry Then
						Dim row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow
						row = CType(importProcedureData.CreditorRegistryDS.CreditorClaimPawn.NewRow, OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.CreditorRegistryDS.CreditorClaimPawn.Columns, row)
						importProcedureData.CreditorRegistryDS.CreditorClaimPawn.AddCreditorClaimPawnRow(row)
					End If
				Case importProcedureData.BuildingDS.Building.TableName
					If importProcedureSetting.ImportCreditorRegistry Then
						Dim row As OBVEVO.Data.BuildingDS.BuildingRow
						row = CType(importProcedureData.BuildingDS.Building.NewRow, OBVEVO.Data.BuildingDS.BuildingRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.BuildingDS.Building.Columns, row)
						importProcedureData.BuildingDS.Building.AddBuildingRow(row)
					End If
				Case importProcedureData.ItemGroupDS.ItemGroup.TableName
					If importProcedureSetting.ImportMassa Then
						Dim row As OBVEVO.Data.ItemGroupDS.ItemGroupRow
						row = CType(importProcedureData.ItemGroupDS.ItemGroup.NewRow, OBVEVO.Data.ItemGroupDS.ItemGroupRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.ItemGroupDS.ItemGroup.Columns, row)
						importProcedureData.ItemGroupDS.ItemGroup.AddItemGroupRow(row)
					End If
				Case importProcedureData.ItemListDS.ItemList.TableName
					If importProcedureSetting.ImportMassa Then
						Dim row As OBVEVO.Data.ItemListDS.ItemListRow
						row = importProcedureData.ItemListDS.ItemList.NewItemListRow
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.ItemListDS.ItemList.Columns, row)
						If Not importProcedureSetting.ImportNotes Then
							row.SetcommentNull()
						End If
						importProcedureData.ItemListDS.ItemList.AddItemListRow(row)
					End If
				Case importProcedureData.DebtorsDebtDS.DeptorsDebt.TableName
					If importProcedureSetting.ImportMassa Then
						Dim row As OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow
						row = importProcedureData.DebtorsDebtDS.DeptorsDebt.NewDeptorsDebtRow
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.DebtorsDebtDS.DeptorsDebt.Columns, row)
						If Not importProcedureSetting.ImportNotes Then
							row.SetcommentNull()
						End If
						importProcedureData.DebtorsDebtDS.DeptorsDebt.AddDeptorsDebtRow(row)
					End If
				Case importProcedureData.FinanalizDS.Finanaliz.TableName
					If importProcedureSetting.ImportFinanaliz Then
						Dim row As OBVEVO.Data.FinanalizDS.FinanalizRow
						row = CType(importProcedureData.FinanalizDS.Finanaliz.NewRow, OBVEVO.Data.FinanalizDS.FinanalizRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.FinanalizDS.Finanaliz.Columns, row)
						importProcedureData.FinanalizDS.Finanaliz.AddFinanalizRow(row)
					End If
				Case importProcedureData.FinanalizDataNbDS.FinanalizDataNb.TableName
					If importProcedureSetting.ImportFinanaliz Then
						Dim row As OBVEVO.Data.FInanalizDataNbDS.FinanalizDataNbRow
						row = CType(importProcedureData.FinanalizDataNbDS.FinanalizDataNb.NewRow, OBVEVO.Data.FInanalizDataNbDS.FinanalizDataNbRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.FinanalizDataNbDS.FinanalizDataNb.Columns, row)
						importProcedureData.FinanalizDataNbDS.FinanalizDataNb.AddFinanalizDataNbRow(row)
					End If
				Case importProcedureData.MailInDS.MailIn.TableName
					If importProcedureSetting.ImportMail Then
						Dim row As OBVEVO.Data.MailDS.MailInRow
						row = CType(importProcedureData.MailInDS.MailIn.NewRow, OBVEVO.Data.MailDS.MailInRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.MailInDS.MailIn.Columns, row)
						importProcedureData.MailInDS.MailIn.AddMailInRow(row)
					End If
				Case importProcedureData.MailOutDS.MailOut.TableName
					If importProcedureSetting.ImportMail Then
						Dim row As OBVEVO.Data.MailOutDS.MailOutRow
						row = CType(importProcedureData.MailOutDS.MailOut.NewRow, OBVEVO.Data.MailOutDS.MailOutRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.MailOutDS.MailOut.Columns, row)
						importProcedureData.MailOutDS.MailOut.AddMailOutRow(row)
					End If
				Case importProcedureData.MailRegistryDS.MailRegistry.TableName
					If importProcedureSetting.ImportMail Then
						Dim row As OBVEVO.Data.MailRegistryDS.MailRegistryRow
						row = CType(importProcedureData.MailRegistryDS.MailRegistry.NewRow, OBVEVO.Data.MailRegistryDS.MailRegistryRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.MailRegistryDS.MailRegistry.Columns, row)
						importProcedureData.MailRegistryDS.MailRegistry.AddMailRegistryRow(row)
					End If
				Case importProcedureData.MailOtherDS.MailOther.TableName
					If importProcedureSetting.ImportMail Then
						Dim row As OBVEVO.Data.MailOtherDS.MailOtherRow
						row = CType(importProcedureData.MailOtherDS.MailOther.NewRow, OBVEVO.Data.MailOtherDS.MailOtherRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.MailOtherDS.MailOther.Columns, row)
						importProcedureData.MailOtherDS.MailOther.AddMailOtherRow(row)
					End If
				Case "ItemListCreditorClaimTable"
					If importProcedureSetting.ImportMassa AndAlso importProcedureSetting.ImportCurrentCreditorRegistry Then
						Dim row As OBVEVO.Data.ItemListCreditorClaimDS.ItemListCreditorClaimTableRow
						row = CType(importProcedureData.ItemListCreditorClaimDS.ItemListCreditorClaimTable.NewRow, OBVEVO.Data.ItemListCreditorClaimDS.ItemListCreditorClaimTableRow)
						ExportImportProcedureController.FillDataInRow(reader, importProcedureData.ItemListCreditorClaimDS.ItemListCreditorClaimTable.Columns, row)
						importProcedureData.ItemListCreditorClaimDS.ItemListCreditorClaimTable.AddItemListCreditorClaimTableRow(row)
					End If
				' EfrsbDemand, debtor family and ACAP statement rows are read without any flag;
				' UpdateData later drops demands whose claim or statement target was not kept.
				Case importProcedureData.EfrsbDemandDS.EfrsbDemand.TableName
					Dim row As Global.GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS.EfrsbDemandRow
					row = DirectCast(importProcedureData.EfrsbDemandDS.EfrsbDemand.NewRow(), Global.GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS.EfrsbDemandRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.EfrsbDemandDS.EfrsbDemand.Columns, row)
					importProcedureData.EfrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(row)
				Case importProcedureData.DebtorFamilyDS.DebtorFamily.TableName
					Dim row As Global.GARTARO.Debtor.Main.DebtorFamily.DataSets.DebtorFamilyDS.DebtorFamilyRow
					row = DirectCast(importProcedureData.DebtorFamilyDS.DebtorFamily.NewRow(), Global.GARTARO.Debtor.Main.DebtorFamily.DataSets.DebtorFamilyDS.DebtorFamilyRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.DebtorFamilyDS.DebtorFamily.Columns, row)
					importProcedureData.DebtorFamilyDS.DebtorFamily.AddDebtorFamilyRow(row)
				Case importProcedureData.ACAPStatementDS.acap_statement.TableName
					Dim row As Global.GARTARO.CreditorRegistry.DataSets.ACAPStatementDS.acap_statementRow
					row = DirectCast(importProcedureData.ACAPStatementDS.acap_statement.NewRow(), Global.GARTARO.CreditorRegistry.DataSets.ACAPStatementDS.acap_statementRow)
					ExportImportProcedureController.FillDataInRow(reader, importProcedureData.ACAPStatementDS.acap_statement.Columns, row)
					importProcedureData.ACAPStatementDS.acap_statement.Addacap_statementRow(row)


			End Select
		End Sub

		''' <summary>
		''' Parses an export file into a new ImportProcedureModel.
		''' ImportProcedureXmlConverter.Convert may return the input path itself or another file; in
		''' the latter case that file is deleted in the Finally block whether parsing succeeds or
		''' throws, and a failure to delete it is ignored. Fragment conformance lets the file hold
		''' several top-level elements without a single root.
		''' </summary>
		Public Shared Function GetAndParseDataFromFile(ByVal xmlFileName As String, ByVal importProcedureSetting As ImportProcedureSetting) As ImportProcedureModel
			Dim convertedXmlFileName As String = ImportProcedureConverters.ImportProcedureXmlConverter.Convert(xmlFileName)
			Dim importProcedureData As New ImportProcedureModel
			Dim xmlReaderSetting As New Xml.XmlReaderSettings
			xmlReaderSetting.ConformanceLevel = Xml.ConformanceLevel.Fragment

			Try

				Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(convertedXmlFileName, xmlReaderSetting)
					' Each non-empty top-level element is dispatched, then Skip moves the reader
					' past whatever of that element's subtree the handler left unread, including
					' groups passed over because of a setting.
					Do While reader.Read AndAlso reader.IsStartElement
						If reader.IsEmptyElement Then
							'чтеине запустить чтение - вложенные элементы в пустом элементе обрабатывать не надо
						Else
							ReadDataByGroupOrTable(reader, importProcedureData, importProcedureSetting)
							reader.Skip()
						End If
					Loop
				End Using
			Finally
				' Only a converted copy is removed; when Convert returned the caller's own path
				' this check keeps that file.
				If convertedXmlFileName <> xmlFileName AndAlso IO.File.Exists(convertedXmlFileName) Then
					Try
						IO.File.Delete(convertedXmlFileName)
					Catch ex As Exception

					End Try
				End If
			End Try
			Return importProcedureData
		End Function

		''' <summary>
		''' Rewrites the parsed model in place so it can be inserted under the ids preset in
		''' importProcedureData (DebtorId, ManProcId, ManagerId, User). Lookup rows are merged with
		''' matching database rows, other imported rows get new Guids, and each original id is
		''' mapped to its final row so later sections can repoint foreign keys; a reference with no
		''' target is nulled or its row deleted. Sections depend on earlier ones: categories and
		''' contacts before the rows citing them, debtor accounts before transactions, transactions
		''' before claims and mail, claims before items, links and demands.
		''' </summary>
		Public Shared Sub UpdateData(ByVal importProcedureData As ImportProcedureModel, ByVal importProcedureSetting As ImportProcedureSetting)
			Dim origLoadedAccountDS = BO.AccountCategoryBO.GetAll
			' Categories are matched by category_type and category_name. An unmatched row gets a
			' new id and stays Added, so it is inserted later; a matched row is made Unchanged
			' with AcceptChanges so it is not, and its original id maps to a row whose category_id
			' is the database id. For example, an imported category with id A matching a database
			' row with id B maps A to that database row, so every later reference to A becomes B.
			For Each item In importProcedureData.AccountDS.AccountCategory.ToList()
				Dim curItem = item
				Dim origLoadedAccountCategory As OBVEVO.Data.AccountDS.AccountCategoryRow = origLoadedAccountDS.AccountCategory.FirstOrDefault( _
				 Function(row)
					 Return row.category_type = curItem.category_type AndAlso row.category_name = curItem.category_name
				 End Function)
				If origLoadedAccountCategory Is Nothing Then
					Dim key = curItem.category_id
					curItem.category_id = Guid.NewGuid
					importProcedureData.AccountCategoryOld.Add(key, curItem)
				Else
					curItem.AcceptChanges()
					If curItem.category_id = origLoadedAccountCategory.category_id Then
						importProcedureData.AccountCategoryOld.Add(curItem.category_id, curItem)
					Else
						importProcedureData.AccountCategoryOld.Add(curItem.category_id, origLoadedAccountCategory)
					End If
				End If
			Next

			Dim origLoadedSuggestionDS = SuggestionBO.GetAll
			' Suggestions follow the same scheme as categories, matched only by exact
			' suggestion_text.
			For Each item In importProcedureData.SuggestionDS.Suggestion.ToList()
				Dim curItem = item
				Dim origLoadedSuggestionItem = origLoadedSuggestionDS.Suggestion.FirstOrDefault(Function(row)
					Return row.suggestion_text = curItem.suggestion_text
				End Function)
				If origLoadedSuggestionItem Is Nothing Then
					Dim key = curItem.id_suggestion
					curItem.id_suggestion = Guid.NewGuid
					importProcedureData.SuggestionOld.Add(key, curItem)
				Else
					curItem.AcceptChanges()
					If curItem.id_suggestion = origLoadedSuggestionItem.id_suggestion Then
						importProcedureData.SuggestionOld.Add(curItem.id_suggestion, curItem)
					Else
						importProcedureData.SuggestionOld.Add(curItem.id_suggestion, origLoadedSuggestionItem)
					End If
				End If
			Next

			' Commitments are looked up by trimmed, lower-cased name. A match maps the imported id
			' to the database row and deletes the imported row; as it is still Added, Delete
			' removes it from the table, hence the ToList copy. A new name gets a fresh id and
			' joins the index, so a later imported row with the same name, such as " Tax " after
			' "tax", maps to the first one and is deleted too.
			Dim commitmentDict As Dictionary(Of String, OBVEVO.Data.CommitmentDS.CommitmentRow) = ContactFinder.BuildCommitmentIndex(BO.CommitmentBO.GetAll.Commitment)
			For Each row In importProcedureData.CommitmentDS.Commitment.ToList()
				Dim commitmentName As String = row.commitment_name.Trim.ToLower
				If commitmentDict.ContainsKey(commitmentName) Then
					importProcedureData.CommitmentOld.Add(row.commitment_id, commitmentDict(commitmentName))
					row.Delete()
				Else
					Dim key = row.commitment_id
					row.commitment_id = Guid.NewGuid
					importProcedureData.CommitmentOld.Add(key, row)
					commitmentDict.Add(commitmentName, row)
				End If
			Next

			' Each imported contact is matched against all database contacts by
			' ContactFinder.FindMatchingContact. An unmatched contact becomes a new row with new
			' contact_id and sync_id, its passport_id translated through AccountCategoryOld or
			' nulled, the importing user as author and no main bank; SaveDataInDB sets
			' main_bank_id again after saving.
			Dim origLoadedContactDS = BO.ContactBO.GetAll("", Nothing)
			For Each contactRow In importProcedureData.ContactDS.Contact.ToArray()
				Dim curContactRow = contactRow
				Dim origLoadedContact As OBVEVO.Data.ContactDS.ContactRow = ContactFinder.FindMatchingContact(origLoadedContactDS.Contact, curContactRow)
				Dim origContactId = curContactRow.contact_id
				If origLoadedContact Is Nothing Then
					curContactRow.contact_id = Guid.NewGuid
					curContactRow.sync_id = Guid.NewGuid
					If Not curContactRow.Ispassport_idNull Then
						If importProcedureData.AccountCategoryOld.ContainsKey(curContactRow.passport_id) Then
							curContactRow.passport_id = importProcedureData.AccountCategoryOld(curContactRow.passport_id).category_id
						Else
							curContactRow.Setpassport_idNull()
						End If
					End If
					curContactRow.author = importProcedureData.User.Id
					curContactRow.Setmain_bank_idNull()
				Else
					' A matched contact takes the database id unless another imported row already
					' holds that id. Then AcceptChanges keeps it from being inserted; with
					' ImportContactProperties the edits that follow mark it Modified, so it is
					' saved as an update carrying the old values' snapshot in description, the
					' importing user as author and no main bank.
					Dim sameContactInOldDS As OBVEVO.Data.ContactDS.ContactRow = importProcedureData.ContactDS.Contact.FirstOrDefault( _
					 Function(row)
						 Return row.contact_id = origLoadedContact.contact_id
					 End Function)
					If sameContactInOldDS Is Nothing OrElse curContactRow.contact_id = sameContactInOldDS.contact_id Then
						curContactRow.contact_id = origLoadedContact.contact_id
						curContactRow.AcceptChanges()
						If importProcedureSetting.ImportContactProperties Then
							curContactRow.description = GetContactProperties(origLoadedContact)
							curContactRow.author = importProcedureData.User.Id
							curContactRow.Setmain_bank_idNull()
						End If
					Else
						' When another imported row already holds the database id, this contact is
						' folded into it: its original id, and any earlier mapping that pointed at
						' this row, are redirected to that row, and this row is deleted, skipping
						' the length checks and the final mapping.
						importProcedureData.ContactOld.Add(origContactId, sameContactInOldDS)
						If importProcedureData.ContactOld.ContainsValue(curContactRow) Then
							Dim newId As Guid() = (From keyPair In importProcedureData.ContactOld.Where(Function(x) x.Value.contact_id = curContactRow.contact_id) Select keyPair.Key).ToArray()
							For Each oldKey In newId
								importProcedureData.ContactOld.Item(oldKey) = sameContactInOldDS
							Next
						End If
						curContactRow.Delete()
						Continue For
					End If
				End If
				' Last name and full name are cut to their first 255 characters; every kept
				' contact, new or matched, then maps its original id to the surviving row.
				If curContactRow.lastname.Length > 255 Then
					curContactRow.lastname = curContactRow.lastname.Substring(0, 255)
				End If

				If curContactRow.ContactFullName.Length > 255 Then
					curContactRow.ContactFullName = curContactRow.ContactFullName.Substring(0, 255)
				End If

				importProcedureData.ContactOld.Add(origContactId, curContactRow)
			Next

			' Only the first debtor and the first procedure row are used, so the file must contain
			' at least one of each or the indexer throws. The debtor takes the preset ids and a
			' new sync_id, loses its account fields, and has its contact references translated
			' through ContactOld; an unknown contact becomes null, while Guid.Empty counts as no
			' reference and is left as it is.
			Dim debtorRow As OBVEVO.Data.DeptorDS.DeptorRow = importProcedureData.DebtorDS.Deptor(0)
			debtorRow.deptor_id = importProcedureData.DebtorId
			debtorRow.sync_id = Guid.NewGuid
			debtorRow.manager_id = importProcedureData.ManagerId
			debtorRow.SetaccountNull()
			debtorRow.Setaccount_contact_idNull()
			If Not debtorRow.Isifns_idNull AndAlso debtorRow.ifns_id <> Guid.Empty Then
				If importProcedureData.ContactOld.ContainsKey(debtorRow.ifns_id) Then
					debtorRow.ifns_id = importProcedureData.ContactOld(debtorRow.ifns_id).contact_id
				Else
					debtorRow.Setifns_idNull()
				End If
			End If
			If Not debtorRow.Isliving_wage_contact_idNull AndAlso debtorRow.living_wage_contact_id <> Guid.Empty Then
				If importProcedureData.ContactOld.ContainsKey(debtorRow.living_wage_contact_id) Then
					debtorRow.living_wage_contact_id = importProcedureData.ContactOld(debtorRow.living_wage_contact_id).contact_id
				Else
					debtorRow.Setliving_wage_contact_idNull()
				End If
			End If

			' The procedure row gets the model's ids, a new sync_id and project_group_id 1, and
			' its contact references are translated the same way as the debtor's.
			Dim manprocRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = importProcedureData.ManagerProcedureDS.ManagerProcedure(0)
			manprocRow.manproc_id = importProcedureData.ManProcId
			manprocRow.deptor_id = importProcedureData.DebtorId
			manprocRow.manager_id = importProcedureData.ManagerId
			manprocRow.sync_id = Guid.NewGuid
			manprocRow.project_group_id = 1
			If Not manprocRow.Iscontact_idNull AndAlso manprocRow.contact_id <> Guid.Empty Then
				If importProcedureData.ContactOld.ContainsKey(manprocRow.contact_id) Then
					manprocRow.contact_id = importProcedureData.ContactOld(manprocRow.contact_id).contact_id
				Else
					manprocRow.Setcontact_idNull()
				End If
			End If
			If Not manprocRow.Isdeclarant_idNull AndAlso manprocRow.declarant_id <> Guid.Empty Then
				If importProcedureData.ContactOld.ContainsKey(manprocRow.declarant_id) Then
					manprocRow.declarant_id = importProcedureData.ContactOld(manprocRow.declarant_id).contact_id
				Else
					manprocRow.Setdeclarant_idNull()
				End If
			End If
			If Not manprocRow.Isnewspaper_contact_idNull AndAlso manprocRow.newspaper_contact_id <> Guid.Empty Then
				If importProcedureData.ContactOld.ContainsKey(manprocRow.newspaper_contact_id) Then
					manprocRow.newspaper_contact_id = importProcedureData.ContactOld(manprocRow.newspaper_contact_id).contact_id
				Else
					manprocRow.Setnewspaper_contact_idNull()
				End If
			End If
			If manprocRow.procedure_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ObservationNew)) OrElse manprocRow.procedure_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.Observation)) Then
				If Not manprocRow.Issuggestion_reportNull AndAlso Not String.IsNullOrEmpty(manprocRow.suggestion_report) Then
					manprocRow.suggestion_report = importProcedureData.ManagerProcedureDS.ManagerProcedure(0).suggestion_report
				End If
			End If
			If Not manprocRow.Isowner_contact_idNull AndAlso manprocRow.owner_contact_id <> Guid.Empty Then
				If importProcedureData.ContactOld.ContainsKey(manprocRow.owner_contact_id) Then
					manprocRow.owner_contact_id = importProcedureData.ContactOld(manprocRow.owner_contact_id).contact_id
				Else
					manprocRow.Setowner_contact_idNull()
				End If
			End If

			' Teams get new ids under the new procedure and a category translated through
			' AccountCategoryOld; ManagerProcedureTeamOld later lets claims find their team.
			For Each teamRow In importProcedureData.ManagerProcedureTeamDS.ManagerProcedureTeam
				Dim oldId As Guid = teamRow.team_id
				teamRow.team_id = Guid.NewGuid
				teamRow.manproc_id = importProcedureData.ManProcId
				If Not teamRow.Iscategory_idNull Then
					If importProcedureData.AccountCategoryOld.ContainsKey(teamRow.category_id) Then
						teamRow.category_id = importProcedureData.AccountCategoryOld(teamRow.category_id).category_id
					Else
						teamRow.Setcategory_idNull()
					End If
				End If
				importProcedureData.ManagerProcedureTeamOld.Add(oldId, teamRow)
			Next
			' Workers and debtor accounts index ContactOld without checking, so each must cite a
			' contact that was imported; a missing key raises KeyNotFoundException and stops
			' UpdateData. DebtorAccountOld records debtor accounts for transactions and for the
			' bank column of items.
			For Each workerRow In importProcedureData.WorkerDS.Worker
				workerRow.worker_id = Guid.NewGuid
				workerRow.deptor_id = importProcedureData.DebtorId
				workerRow.contact_id = importProcedureData.ContactOld(workerRow.contact_id).contact_id
			Next
			For Each item In importProcedureData.DebtorAccountDS.DeptorAccount
				Dim origId = item.deptor_account_id
				item.deptor_account_id = Guid.NewGuid
				item.sync_id = Guid.NewGuid
				item.deptor_id = importProcedureData.DebtorId
				item.account_contact_id = importProcedureData.ContactOld(item.account_contact_id).contact_id
				importProcedureData.DebtorAccountOld.Add(origId, item)
			Next

			' Accounts are remapped only when they were imported; author is replaced by the
			' importing user only where it was already set, here and in every later section.
			If importProcedureSetting.ImportAccountTransaction Then
				For Each item In importProcedureData.AccountDS.Account
					Dim origId = item.account_id
					item.account_id = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					importProcedureData.AccountOld.Add(origId, item)
				Next

				' Transactions keep their original id in _oldTransactionId for later lookups by
				' claims, mail and SaveDataInDB. Rows sharing one merge_id keep sharing one new
				' id: with T1 and T2 both on merge M, T1 creates M' and T2 reuses it. Each
				' transaction's account must have been imported, since AccountOld is indexed
				' without a check.
				Dim mergeDict As New Dictionary(Of Guid, Guid)
				For Each item In importProcedureData.AccountDS.AccountTransaction
					item._oldTransactionId = item.transaction_id
					item._newTransactionId = Guid.NewGuid
					item.transaction_id = item._newTransactionId
					item.account_id = importProcedureData.AccountOld(item.account_id).account_id
					If Not item.Isdeptor_account_idNull Then
						If importProcedureData.DebtorAccountOld.ContainsKey(item.deptor_account_id) Then
							item.deptor_account_id = importProcedureData.DebtorAccountOld(item.deptor_account_id).deptor_account_id
						Else
							item.Setdeptor_account_idNull()
						End If
					End If

					If Not item.Ismerge_idNull AndAlso item.merge_id <> Guid.Empty Then
						If mergeDict.ContainsKey(item.merge_id) Then
							item.merge_id = mergeDict(item.merge_id)
						Else
							Dim origMergeId = item.merge_id
							item.merge_id = Guid.NewGuid
							mergeDict.Add(origMergeId, item.merge_id)
						End If
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					' Links to debtor debts, current claims and sold items are cleared because
					' those rows are remapped only later; SaveDataInDB sets them again from the
					' original transactions once everything is saved.
					item.Setdebtor_debt_idNull()
					item.Setcur_claim_idNull()
					item.Setsale_item_idNull()
					item.Setsale_debtor_debt_idNull()
					item.has_pinned_file = False
				Next

			End If

			' Buildings are remapped only with the main registry; registries then look up
			' building_id in BuildingOld and null it when it is not found.
			If importProcedureSetting.ImportCreditorRegistry Then
				For Each item In importProcedureData.BuildingDS.Building
					Dim origId = item.building_id
					item.building_id = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					importProcedureData.BuildingOld.Add(origId, item)
				Next
			End If

			' Registry rows keep their old and new ids in _old_id and _new_id. root_id survives
			' only when the row was its own root, becoming the new id; other roots and prev and
			' next are cleared here and rebuilt in SaveDataInDB from the original rows. The
			' contact is translated when known and otherwise left as imported.
			If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
				For Each item In importProcedureData.CreditorRegistryDS.CreditorRegistry
					item._old_id = item.registry_id
					item._new_id = Guid.NewGuid
					item.registry_id = item._new_id
					item.manproc_id = importProcedureData.ManProcId
					If item.root_id = item._old_id Then
						item.root_id = item.registry_id
					Else
						item.Setroot_idNull()
					End If
					item.Setprev_idNull()
					item.Setnext_idNull()
					If Not item.Isbuilding_idNull Then
						If importProcedureData.BuildingOld.ContainsKey(item.building_id) Then
							item.building_id = importProcedureData.BuildingOld(item.building_id).building_id
						Else
							item.Setbuilding_idNull()

						End If
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					If importProcedureData.ContactOld.ContainsKey(item.contact_id) Then
						item.contact_id = importProcedureData.ContactOld(item.contact_id).contact_id
					End If

				Next

				Dim claimGroupDict As New Dictionary(Of Guid, Guid)
				' Each claim's parent registry is found through _old_id; claims whose registry was
				' not kept are deleted, hence the ToArray copy. Kept claims copy manproc_id from
				' their registry, get the same root, prev and next handling as registries, and
				' lose claim_ref_id until the rebuild in SaveDataInDB.
				For Each item In importProcedureData.CreditorRegistryDS.CreditorClaim.ToArray
					item._old_id = item.claim_id
					item._new_id = Guid.NewGuid
					item.claim_id = item._new_id
					Dim registry As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = importProcedureData.CreditorRegistryDS.CreditorRegistry.FirstOrDefault( _
					 Function(row)
						 Return row._old_id = item.registry_id
					 End Function)
					If registry Is Nothing Then
						item.Delete()
					Else
						item.registry_id = registry.registry_id
						item.manproc_id = registry.manproc_id
						If item.root_id = item._old_id Then
							item.root_id = item.claim_id
						Else
							item.Setroot_idNull()
						End If
						item.Setprev_idNull()
						item.Setnext_idNull()
						item.Setclaim_ref_idNull()
						' A claim in a registry whose queue is 100 loses its claim_sum.
						If registry.queue = 100 Then
							item.Setclaim_sumNull()
						End If
						If Not item.Iscommitment_idNull Then
							If importProcedureData.CommitmentOld.ContainsKey(item.commitment_id) Then
								item.commitment_id = importProcedureData.CommitmentOld(item.commitment_id).commitment_id
							Else
								item.Setcommitment_idNull()
							End If
						End If
						' transaction_id is resolved through _oldTransactionId; when transactions
						' were not imported the table is empty and the link is nulled.
						If Not item.Istransaction_idNull Then
							Dim trans As OBVEVO.Data.AccountDS.AccountTransactionRow
							trans = importProcedureData.AccountDS.AccountTransaction.FirstOrDefault(Function(row)
								Return row._oldTransactionId = item.transaction_id
							End Function)
							If trans Is Nothing Then
								item.Settransaction_idNull()
							Else
								item.transaction_id = trans.transaction_id
							End If
						End If
						' Claims sharing a claim_group_id keep sharing one new group id, in the
						' same way as merge ids on transactions.
						If Not item.Isclaim_group_idNull AndAlso item.claim_group_id <> Guid.Empty Then
							If claimGroupDict.ContainsKey(item.claim_group_id) Then
								item.claim_group_id = claimGroupDict(item.claim_group_id)
							Else
								Dim newGuid As Guid = System.Guid.NewGuid
								claimGroupDict.Add(item.claim_group_id, newGuid)
								item.claim_group_id = newGuid
							End If
						End If

						If Not item.IsauthorNull Then
							item.author = importProcedureData.User.Id
						End If

						If Not item.Isman_proc_team_idNull Then
							If importProcedureData.ManagerProcedureTeamOld.ContainsKey(item.man_proc_team_id) Then
								item.man_proc_team_id = importProcedureData.ManagerProcedureTeamOld(item.man_proc_team_id).team_id
							Else
								item.Setman_proc_team_idNull()
							End If
						End If

					End If
				Next

				' History rows attach to claims through the claims' _old_id. A claim deleted above
				' is no longer in the table, so its history rows are deleted too. outcome_id holds
				' a transaction id and is resolved like transaction_id on claims.
				For Each item In importProcedureData.CreditorRegistryDS.CreditorClaimHistory.ToArray
					item._old_id = item.hist_id
					item._new_id = Guid.NewGuid
					item.hist_id = item._new_id
					Dim claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault( _
					 Function(row)
						 Return row._old_id = item.claim_id
					 End Function)
					If claim Is Nothing Then
						item.Delete()
					Else
						item.claim_id = claim.claim_id
						If item.root_id = item._old_id Then
							item.root_id = item.hist_id
						Else
							item.Setroot_idNull()
						End If
						item.Setprev_idNull()
						item.Setnext_idNull()
						If Not item.Isoutcome_idNull Then
							Dim trans As OBVEVO.Data.AccountDS.AccountTransactionRow
							trans = importProcedureData.AccountDS.AccountTransaction.FirstOrDefault(Function(row)
								Return row._oldTransactionId = item.outcome_id
							End Function)
							If trans Is Nothing Then
								item.Setoutcome_idNull()
							Else
								item.outcome_id = trans.transaction_id
							End If
						End If
					End If
				Next
			End If


			If importProcedureSetting.ImportCreditorRegistry Then
				' Pawns exist only with the main registry and follow the same parent lookup and
				' root handling as history rows.
				For Each item In importProcedureData.CreditorRegistryDS.CreditorClaimPawn.ToArray
					item._old_id = item.pawn_id
					item._new_id = Guid.NewGuid
					item.pawn_id = item._new_id
					Dim claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault( _
					 Function(row)
						 Return row._old_id = item.claim_id
					 End Function)
					If claim Is Nothing Then
						item.Delete()
					Else
						item.claim_id = claim.claim_id
						If item.root_id = item._old_id Then
							item.root_id = item.pawn_id
						Else
							item.Setroot_idNull()
						End If
						item.Setprev_idNull()
						item.Setnext_idNull()
					End If
				Next
			End If

			If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
				' Only the first statement with a given original id is renamed and moved to the
				' new procedure; a later row with the same id is left as it was. ACAPStatementOld
				' is what demands of item_type 7 are resolved through below.
				For Each row In importProcedureData.ACAPStatementDS.acap_statement

					Dim origId As Guid = row.id_statement

					If Not importProcedureData.ACAPStatementOld.ContainsKey(origId) Then

						row.id_statement = Guid.NewGuid
						row.manproc_id = importProcedureData.ManProcId

						importProcedureData.ACAPStatementOld.Add(origId, row)
					End If
				Next
			End If

			If importProcedureSetting.ImportMassa Then
				' Custom personal-property groups are matched by name, first against the groups
				' from ItemGroupBO.GetCustomGroupForPhysicList, then against such a group already
				' kept earlier in this loop; FirstOrDefault on the dictionary yields a pair whose
				' Value is Nothing when none matches. A matched row is mapped to the existing
				' group and deleted.
				Dim masterDS As OBVEVO.Data.ItemGroupDS = OBVEVO.Data.BO.ItemGroupBO.GetCustomGroupForPhysicList()
				For Each item In importProcedureData.ItemGroupDS.ItemGroup.ToArray
					Dim curItem = item
					If curItem.iscustom AndAlso curItem.is_personal_property_group Then
						Dim masterDBRow As OBVEVO.Data.ItemGroupDS.ItemGroupRow = masterDS.ItemGroup.FirstOrDefault(Function(row)
							Return row.name = curItem.name
						End Function)
						If masterDBRow Is Nothing Then
							Dim pair = importProcedureData.ItemGroupOld.FirstOrDefault(Function(row)
								Return row.Value.iscustom AndAlso row.Value.is_personal_property_group AndAlso row.Value.name = curItem.name
							End Function)
							masterDBRow = pair.Value
						End If
						If masterDBRow IsNot Nothing Then
							importProcedureData.ItemGroupOld.Add(item.group_id, masterDBRow)
							item.Delete()
							Continue For
						End If
					End If
					' Every other group gets a new id; personal-property groups carry no
					' manproc_id, others belong to the new procedure. parent_group_id is cleared
					' and rebuilt in SaveDataInDB after all groups are saved.
					Dim key = item.group_id
					item.group_id = Guid.NewGuid
					If item.is_personal_property_group Then
						item.Setmanproc_idNull()
					Else
						item.manproc_id = importProcedureData.ManProcId
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					item.Setparent_group_idNull()
					importProcedureData.ItemGroupOld.Add(key, item)
				Next
				' Items keep their original id in _oldItemId for the link table and for sale
				' references on transactions. group_id is translated when the group was mapped and
				' left unchanged otherwise. The bank column holds a debtor account id and is
				' translated through DebtorAccountOld or nulled.
				For Each item In importProcedureData.ItemListDS.ItemList
					item._oldItemId = item.item_id
					item._newItemId = Guid.NewGuid
					item.item_id = item._newItemId
					item.manproc_id = importProcedureData.ManProcId
					If importProcedureData.ItemGroupOld.ContainsKey(item.group_id) Then
						item.group_id = importProcedureData.ItemGroupOld(item.group_id).group_id
					End If
					' Claim links are remapped only when some registry was imported. Otherwise the
					' link is cleared.
					If Not item.Isclaim_idNull Then
						If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
							Dim claimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
								Return row._old_id = item.claim_id
							End Function)
							If claimRow Is Nothing Then
								item.Setclaim_idNull()
							Else
								item.claim_id = claimRow.claim_id
							End If
						Else
							item.Setclaim_idNull()
						End If
					End If
					If Not item.IsbankNull Then
						If importProcedureData.DebtorAccountOld.ContainsKey(item.bank) Then
							item.bank = importProcedureData.DebtorAccountOld(item.bank).deptor_account_id
						Else
							item.SetbankNull()
						End If
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					item.has_pinned_file = False
				Next

				' Debtor debts get new ids, a null DebitorAddress becomes an empty string, and
				' DebtorsDebtOld lets SaveDataInDB restore transaction links to them.
				For Each item In importProcedureData.DebtorsDebtDS.DeptorsDebt
					Dim origId = item.ID
					item.ID = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					If item.IsDebitorAddressNull Then
						item.DebitorAddress = String.Empty
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					item.has_pinned_file = False
					importProcedureData.DebtorsDebtOld.Add(origId, item)
				Next
			End If

			' Finanaliz data rows whose parent finanaliz was not imported are deleted; the rest
			' follow the parent's new id.
			If importProcedureSetting.ImportFinanaliz Then
				For Each item In importProcedureData.FinanalizDS.Finanaliz
					Dim origId = item.finanaliz_id
					item.finanaliz_id = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					importProcedureData.FinanalizOld.Add(origId, item)
				Next
				For Each item In importProcedureData.FinanalizDataNbDS.FinanalizDataNb.ToArray
					item.data_id = Guid.NewGuid
					If importProcedureData.FinanalizOld.ContainsKey(item.finanaliz_id) Then
						item.finanaliz_id = importProcedureData.FinanalizOld(item.finanaliz_id).finanaliz_id
					Else
						item.Delete()
					End If
				Next
			End If

			' Mail registries come first because outgoing mail refers to them through
			' MailRegistryOld. Transaction references are resolved through _oldTransactionId and
			' nulled when no transaction matches.
			If importProcedureSetting.ImportMail Then
				For Each item In importProcedureData.MailRegistryDS.MailRegistry
					Dim origId = item.registry_id
					item.registry_id = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					If Not item.Istransaction_idNull Then
						Dim trans As OBVEVO.Data.AccountDS.AccountTransactionRow
						trans = importProcedureData.AccountDS.AccountTransaction.FirstOrDefault(Function(row)
							Return row._oldTransactionId = item.transaction_id
						End Function)
						If trans Is Nothing Then
							item.Settransaction_idNull()
						Else
							item.transaction_id = trans.transaction_id
						End If
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					importProcedureData.MailRegistryOld.Add(origId, item)
				Next
				For Each item In importProcedureData.MailInDS.MailIn
					Dim origId = item.mail_id
					item.mail_id = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					' Incoming mail translates claim_id whatever the registry flags; if no claims
					' were parsed the lookup finds nothing and the link is nulled. reply_id is
					' cleared on both incoming and outgoing mail and rebuilt in SaveDataInDB,
					' since each side may point at the other.
					If Not item.Isclaim_idNull Then
						Dim claimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
							Return row._old_id = item.claim_id
						End Function)
						If claimRow Is Nothing Then
							item.Setclaim_idNull()
						Else
							item.claim_id = claimRow.claim_id
						End If
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					item.Setreply_idNull()
					item.has_pinned_file = False
					importProcedureData.MailInOld.Add(origId, item)
				Next
				For Each item In importProcedureData.MailOutDS.MailOut
					Dim origId = item.mail_id
					item.mail_id = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					If Not item.Istransaction_idNull Then
						Dim trans As OBVEVO.Data.AccountDS.AccountTransactionRow
						trans = importProcedureData.AccountDS.AccountTransaction.FirstOrDefault(Function(row)
							Return row._oldTransactionId = item.transaction_id
						End Function)
						If trans Is Nothing Then
							item.Settransaction_idNull()
						Else
							item.transaction_id = trans.transaction_id
						End If
					End If
					If Not item.Iscontact_idNull Then
						If importProcedureData.ContactOld.ContainsKey(item.contact_id) Then
							item.contact_id = importProcedureData.ContactOld(item.contact_id).contact_id
						Else
							item.Setcontact_idNull()
						End If
					End If
					If Not item.Ismail_registry_idNull Then
						If importProcedureData.MailRegistryOld.ContainsKey(item.mail_registry_id) Then
							item.mail_registry_id = importProcedureData.MailRegistryOld(item.mail_registry_id).registry_id
						Else
							item.Setmail_registry_idNull()
						End If
					End If
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					item.Setreply_idNull()
					item.has_pinned_file = False
					importProcedureData.MailOutOld.Add(origId, item)
				Next
				' Other mail gets new ids but is not recorded in any mapping, as nothing here
				' refers to it.
				For Each item In importProcedureData.MailOtherDS.MailOther
					item.mail_id = Guid.NewGuid
					item.manproc_id = importProcedureData.ManProcId
					If Not item.IsauthorNull Then
						item.author = importProcedureData.User.Id
					End If
					item.has_pinned_file = False
				Next
			End If

			' The item-to-claim link table is kept only when CheckAvailableForThisProcedure
			' accepts the procedure's type; otherwise it is emptied. Kept links translate both
			' ends through _oldItemId and _old_id, and a link missing either end is deleted.
			If (importProcedureSetting.ImportMassa AndAlso importProcedureSetting.ImportCurrentCreditorRegistry) Then
				If GARTARO.Data.CS.ItemListCreditorClaim.Controllers.ItemListCreditorClaimController.CheckAvailableForThisProcedure(manprocRow.procedure_id) Then
					For Each item As OBVEVO.Data.ItemListCreditorClaimDS.ItemListCreditorClaimTableRow In importProcedureData.ItemListCreditorClaimDS.ItemListCreditorClaimTable.ToArray
						Dim newItemRow = importProcedureData.ItemListDS.ItemList.FirstOrDefault(Function(row) row._oldItemId = item.item_id)
						Dim newClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row) row._old_id = item.claim_id)
						If newItemRow Is Nothing OrElse newClaimRow Is Nothing Then
							item.Delete()
						Else
							item.item_id = newItemRow.item_id
							item.claim_id = newClaimRow.claim_id
						End If
					Next
				Else
					importProcedureData.ItemListCreditorClaimDS.ItemListCreditorClaimTable.Clear()
				End If
			End If

			' Every demand moves to the new procedure and debtor. For item_type 6 item_id is a
			' claim id, for item_type 7 an ACAP statement id; demands of those types with a null
			' or unresolvable target are deleted. Other types keep item_id unchanged.
			For Each row In importProcedureData.EfrsbDemandDS.EfrsbDemand.ToArray
				row.id = Guid.NewGuid
				row.manager_procedure_id = importProcedureData.ManProcId
				row.debtor_id = importProcedureData.DebtorId
				If row.item_type = 6 Then
					If row.Isitem_idNull Then
						row.Delete()
						Continue For
					Else
						Dim newClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(claimRow) claimRow._old_id = row.item_id)
						If newClaimRow Is Nothing Then
							row.Delete()
							Continue For
						Else
							row.item_id = newClaimRow.claim_id
						End If
					End If
				End If
				If row.item_type = 7 Then
					If row.Isitem_idNull() Then
						row.Delete()
					Else
						Dim statementRow As Global.GARTARO.CreditorRegistry.DataSets.ACAPStatementDS.acap_statementRow = Nothing
						If Not importProcedureData.ACAPStatementOld.TryGetValue(row.item_id, statementRow) Then
							row.Delete()
						Else
							row.item_id = statementRow.id_statement
						End If
					End If
				End If
			Next

			' Family members get new ids under the debtor; contact_id is translated when its
			' contact was imported and left as it is otherwise.
			For Each row In importProcedureData.DebtorFamilyDS.DebtorFamily
				row.id = Guid.NewGuid
				row.debtor_id = importProcedureData.DebtorId
				If Not row.Iscontact_idNull AndAlso importProcedureData.ContactOld.ContainsKey(row.contact_id) Then
					row.contact_id = importProcedureData.ContactOld(row.contact_id).contact_id
				End If
			Next

			AddDefaultDataIfNotExist(importProcedureData, importProcedureSetting)

		End Sub

		''' <summary>
		''' When account transactions were not imported, adds five accounts for the new procedure
		''' through DefaultDataController, one per listed accounting group. With
		''' ImportAccountTransaction on, the imported accounts are used and nothing is added.
		''' </summary>
		Public Shared Sub AddDefaultDataIfNotExist(ByVal importProcedureData As ImportProcedureModel, ByVal importProcedureSetting As ImportProcedureSetting)
			If Not importProcedureSetting.ImportAccountTransaction Then
				DefaultDataController.AddNewAccount(importProcedureData.AccountDS, importProcedureData.ManProcId, Global.GARTARO.Domain.AccountingGroupsEnum.Cashbox)
				DefaultDataController.AddNewAccount(importProcedureData.AccountDS, importProcedureData.ManProcId, Global.GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds)
				DefaultDataController.AddNewAccount(importProcedureData.AccountDS, importProcedureData.ManProcId, Global.GARTARO.Domain.AccountingGroupsEnum.AccountSpecialExpenses)
				DefaultDataController.AddNewAccount(importProcedureData.AccountDS, importProcedureData.ManProcId, Global.GARTARO.Domain.AccountingGroupsEnum.AccountDepositary)
				DefaultDataController.AddNewAccount(importProcedureData.AccountDS, importProcedureData.ManProcId, Global.GARTARO.Domain.AccountingGroupsEnum.AccountNsi)
			End If
		End Sub

		''' <summary>
		''' Writes the model prepared by UpdateData within tr in two passes. The first inserts
		''' tables parents first, calling AcceptChanges after each save so a later save of the same
		''' DataSet does not send those rows again. The second restores the links UpdateData
		''' cleared, reading original ids from origImportProcedureData and resolving them through
		''' the mappings, then saves the affected tables again so the changes go out as updates.
		''' </summary>
		Public Shared Sub SaveDataInDB(ByVal importProcedureData As ImportProcedureModel, ByVal origImportProcedureData As ImportProcedureModel, ByVal importProcedureSetting As ImportProcedureSetting, ByVal tr As System.Data.IDbTransaction)
			Dim newContactIdMassive As Guid()

			' Declensions are written through a DAO created for person names, passing tr for each
			' entry.
			If importProcedureData.DeclensionDictionary.Any() Then
				Dim daoPerson As INameDeclensionDAO(Of OBVEVO.Domain.Declension.DeclensionFIOInfo) = DeclensionDAOFactory.CreateForPerson(OBVEVO.Data.DB.g_Connection)
				For Each keyValue As KeyValuePair(Of Guid, OBVEVO.Domain.Declension.DeclensionFIOInfo) In importProcedureData.DeclensionDictionary
					daoPerson.AddOrUpdate(keyValue.Value, keyValue.Key, tr)
				Next
			End If

			' Categories matched in UpdateData were made Unchanged there, so only new categories
			' are still Added when this save runs.
			BO.AccountCategoryBO.UpdateAll(importProcedureData.AccountDS, tr)
			importProcedureData.AccountDS.AccountCategory.AcceptChanges()
			' The HasChanges(DataRowState.Added) guards skip a Create call when no row in that
			' DataSet is new, for example when every imported commitment matched an existing one.
			If importProcedureData.CommitmentDS.HasChanges(DataRowState.Added) Then
				BO.CommitmentBO.Create(importProcedureData.CommitmentDS, tr)
				importProcedureData.CommitmentDS.AcceptChanges()
			End If
			If importProcedureData.SuggestionDS.HasChanges(DataRowState.Added) Then
				SuggestionBO.Create(importProcedureData.SuggestionDS, tr)
				importProcedureData.SuggestionDS.AcceptChanges()
			End If

			' Ids of contacts still Added, the ones the import creates, must be captured before
			' AcceptChanges resets every row to Unchanged. They link each new contact to the
			' debtor once the debtor exists, and decide later which contacts get their main bank
			' back.
			newContactIdMassive = (From row In importProcedureData.ContactDS.Contact Where row.RowState = DataRowState.Added Select row.contact_id).ToArray

			BO.ContactBO.UpdateAll(importProcedureData.ContactDS, tr)
			importProcedureData.ContactDS.AcceptChanges()

			BO.DeptorBO.Create(importProcedureData.DebtorDS, tr)
			importProcedureData.DebtorDS.AcceptChanges()
			For Each contactId As Guid In newContactIdMassive
				OBVEVO.Data.BO.DeptorContactsBO.Insert(importProcedureData.DebtorId, contactId, tr)
			Next

			' The procedure is created before its team, workers and dependent rows, and
			' DataExchangeBO.CreateNew then receives the new procedure id.
			BO.ManagerProcedureBO.Create(importProcedureData.ManagerProcedureDS, importProcedureData.User, tr)
			importProcedureData.ManagerProcedureDS.AcceptChanges()
			If importProcedureData.ManagerProcedureDS.ManagerProcedure.Any Then
				BO.DataExchangeBO.CreateNew(importProcedureData.ManagerProcedureDS.ManagerProcedure(0).manproc_id, tr)
			End If
			If importProcedureData.ManagerProcedureTeamDS.HasChanges(DataRowState.Added) Then
				BO.ManagerProcedureTeamBO.Create(importProcedureData.ManagerProcedureTeamDS, tr)
				importProcedureData.ManagerProcedureTeamDS.AcceptChanges()
			End If
			If importProcedureData.WorkerDS.HasChanges(DataRowState.Added) Then
				BO.WorkerBO.Create(importProcedureData.WorkerDS, tr)
				importProcedureData.WorkerDS.AcceptChanges()
			End If

			BO.DeptorAccountBO.Create(importProcedureData.DebtorAccountDS, tr)
			importProcedureData.DebtorAccountDS.AcceptChanges()

			' Accounts and transactions are saved whether or not they were imported, so the
			' default accounts from AddDefaultDataIfNotExist also pass through here.
			BO.AccountBO.UpdateAll(importProcedureData.AccountDS, tr)
			importProcedureData.AccountDS.Account.AcceptChanges()

			BO.AccountTransactionBO.UpdateAll(importProcedureData.AccountDS, tr)
			importProcedureData.AccountDS.AccountTransaction.AcceptChanges()

			' Registry tables are saved parents first: buildings, registries, claims, history,
			' pawns, then ACAP statements through StatementDataController on tr's connection.
			If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
				If importProcedureData.BuildingDS.HasChanges(DataRowState.Added) Then
					BO.BuildingBO.Create(importProcedureData.BuildingDS, tr)
					importProcedureData.BuildingDS.AcceptChanges()
				End If
				BO.CreditorRegistryBO.CreateCreditorRegistry(importProcedureData.CreditorRegistryDS, tr)
				BO.CreditorClaimBO.UpdateAll(importProcedureData.CreditorRegistryDS, tr, Nothing)
				BO.CreditorClaimHistoryBO.UpdateAll(importProcedureData.CreditorRegistryDS, tr)
				BO.CreditorClaimPawnBO.UpdateAll(importProcedureData.CreditorRegistryDS, tr)
				importProcedureData.CreditorRegistryDS.AcceptChanges()

				'Добавление импортированных документов в мангагере кп
				Global.GARTARO.CreditorRegistry.Controllers.StatementDataController.AddAcapStatementsByDS(importProcedureData.ACAPStatementDS, tr.Connection, tr)

				importProcedureData.ACAPStatementDS.AcceptChanges()
			End If
			If importProcedureSetting.ImportMassa Then
				BO.ItemGroupBO.UpdateAll(importProcedureData.ItemGroupDS, tr)
				importProcedureData.ItemGroupDS.AcceptChanges()
				BO.ItemListBO.UpdateAll(importProcedureData.ItemListDS, tr)
				importProcedureData.ItemListDS.AcceptChanges()
				If importProcedureData.DebtorsDebtDS.HasChanges(DataRowState.Added) Then
					BO.DeptorDebtsBO.Create(importProcedureData.DebtorsDebtDS, tr)
					importProcedureData.DebtorsDebtDS.AcceptChanges()
				End If
			End If
			If importProcedureSetting.ImportFinanaliz Then
				BO.FA.FinanalizBO.UpdateAll(importProcedureData.FinanalizDS, tr)
				importProcedureData.FinanalizDS.AcceptChanges()
				If importProcedureData.FinanalizDataNbDS.HasChanges(DataRowState.Added) Then
					BO.FA.FinanalizDataBO.Create(importProcedureData.FinanalizDataNbDS, tr)
					importProcedureData.FinanalizDataNbDS.AcceptChanges()
				End If
			End If

			If importProcedureSetting.ImportMail Then
				BO.Mail.MailRegistryBO.UpdateAll(importProcedureData.MailRegistryDS, tr)
				importProcedureData.MailRegistryDS.AcceptChanges()
				If importProcedureData.MailInDS.HasChanges(DataRowState.Added) Then
					BO.Mail.MailInBO.Create(importProcedureData.MailInDS, tr)
					importProcedureData.MailInDS.AcceptChanges()
				End If
				BO.MailOutBO.UpdateAll(importProcedureData.MailOutDS, tr)
				importProcedureData.MailOutDS.AcceptChanges()
				If importProcedureData.MailOtherDS.HasChanges(DataRowState.Added) Then
					BO.MailOtherBO.Create(importProcedureData.MailOtherDS, tr)
					importProcedureData.MailOtherDS.AcceptChanges()
				End If
			End If

			If importProcedureData.EfrsbDemandDS.HasChanges(DataRowState.Added) Then
				Dim daoEfrsbDemand As New Global.GARTARO.EFRSB.DB.DAO.EfrsbDemandDAO(OBVEVO.Data.DB.g_Connection)
				daoEfrsbDemand.DoInsertCommand(importProcedureData.EfrsbDemandDS, tr)
			End If

			' Main banks are restored for contacts whose original row named one: the kept row
			' takes the final id of the bank contact, if the bank was imported too. With
			' ImportContactProperties this applies to every mapped contact, otherwise only to
			' newly created contacts without a main bank. Example: new contact c1 with bank b1
			' gets main_bank_id = ContactOld(b1).contact_id. The contact table is then saved
			' again.
			For Each row In origImportProcedureData.ContactDS.Contact.Where(Function(contact) Not contact.Ismain_bank_idNull AndAlso contact.main_bank_id <> Guid.Empty)
				If importProcedureData.ContactOld.ContainsKey(row.contact_id) Then
					If importProcedureSetting.ImportContactProperties OrElse (importProcedureData.ContactOld(row.contact_id).Ismain_bank_idNull AndAlso newContactIdMassive.Contains(importProcedureData.ContactOld(row.contact_id).contact_id)) Then
						If importProcedureData.ContactOld.ContainsKey(row.main_bank_id) Then
							importProcedureData.ContactOld(row.contact_id).main_bank_id = importProcedureData.ContactOld(row.main_bank_id).contact_id
						End If
					End If
				End If
			Next
			BO.ContactBO.UpdateAll(importProcedureData.ContactDS, tr)
			importProcedureData.ContactDS.AcceptChanges()

			' Restores the transaction links cleared in UpdateData, pairing each original
			' transaction with its new row through _oldTransactionId: debtor debts and sold items
			' only when the estate was imported, current claims only when a registry was.
			If importProcedureSetting.ImportAccountTransaction Then
				For Each item In origImportProcedureData.AccountDS.AccountTransaction
					Dim newTrans As OBVEVO.Data.AccountDS.AccountTransactionRow = importProcedureData.AccountDS.AccountTransaction.FirstOrDefault(Function(row)
						Return row._oldTransactionId = item.transaction_id
					End Function)
					If newTrans IsNot Nothing Then
						If importProcedureSetting.ImportMassa Then
							If Not item.Isdebtor_debt_idNull AndAlso importProcedureData.DebtorsDebtOld.ContainsKey(item.debtor_debt_id) Then
								newTrans.debtor_debt_id = importProcedureData.DebtorsDebtOld(item.debtor_debt_id).ID
							End If
							If Not item.Issale_item_idNull Then
								Dim itemListRow As OBVEVO.Data.ItemListDS.ItemListRow = importProcedureData.ItemListDS.ItemList.FirstOrDefault(Function(row)
									Return row._oldItemId = item.sale_item_id
								End Function)
								If itemListRow IsNot Nothing Then
									newTrans.sale_item_id = itemListRow.item_id
								End If
							End If
							If Not item.Issale_debtor_debt_idNull AndAlso importProcedureData.DebtorsDebtOld.ContainsKey(item.sale_debtor_debt_id) Then
								newTrans.sale_debtor_debt_id = importProcedureData.DebtorsDebtOld(item.sale_debtor_debt_id).ID
							End If
						End If
						If Not item.Iscur_claim_idNull Then
							If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
								Dim claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
									Return row._old_id = item.cur_claim_id
								End Function)
								If claimRow IsNot Nothing Then
									newTrans.cur_claim_id = claimRow.claim_id
								End If
							End If
						End If
					End If
				Next
				BO.AccountTransactionBO.UpdateAll(importProcedureData.AccountDS, tr)
				importProcedureData.AccountDS.AccountTransaction.AcceptChanges()
			End If

			' Rebuilds registry chains from the original rows. A row left without a root defaults
			' to being its own root, then takes the new id of its original root when that registry
			' was imported; next and prev are translated the same way. For example, R2 whose
			' original root was R1 ends with root_id set to R1's new id. History and pawn rows
			' repeat this scheme, each table saved right after its pass.
			If importProcedureSetting.ImportCreditorRegistry OrElse importProcedureSetting.ImportCurrentCreditorRegistry Then
				For Each item In importProcedureData.CreditorRegistryDS.CreditorRegistry
					Dim origItem = origImportProcedureData.CreditorRegistryDS.CreditorRegistry.FirstOrDefault(Function(row)
						Return row.registry_id = item._old_id
					End Function)
					If item.Isroot_idNull Then
						item.root_id = item.registry_id
						If origItem IsNot Nothing AndAlso Not origItem.Isroot_idNull Then
							Dim newRoot As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = importProcedureData.CreditorRegistryDS.CreditorRegistry.FirstOrDefault(Function(row)
								Return row._old_id = origItem.root_id
							End Function)
							If newRoot IsNot Nothing Then
								item.root_id = newRoot.registry_id
							End If
						End If
					End If

					If origItem IsNot Nothing Then
						If Not origItem.Isnext_idNull Then
							Dim newNext As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = importProcedureData.CreditorRegistryDS.CreditorRegistry.FirstOrDefault(Function(row)
								Return row._old_id = origItem.next_id
							End Function)
							If newNext IsNot Nothing Then
								item.next_id = newNext.registry_id
							End If
						End If
						If Not origItem.Isprev_idNull Then
							Dim newPrev As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = importProcedureData.CreditorRegistryDS.CreditorRegistry.FirstOrDefault(Function(row)
								Return row._old_id = origItem.prev_id
							End Function)
							If newPrev IsNot Nothing Then
								item.prev_id = newPrev.registry_id
							End If
						End If
					End If
				Next

				BO.CreditorRegistryBO.UpdateAll(importProcedureData.CreditorRegistryDS, tr)

				' Claims repeat the registry pass and also translate claim_ref_id, which names
				' another imported claim.
				For Each item In importProcedureData.CreditorRegistryDS.CreditorClaim
					Dim origItem = origImportProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
						Return row.claim_id = item._old_id
					End Function)
					If item.Isroot_idNull Then
						item.root_id = item.claim_id
						If origItem IsNot Nothing AndAlso Not origItem.Isroot_idNull Then
							Dim newRoot As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
								Return row._old_id = origItem.root_id
							End Function)
							If newRoot IsNot Nothing Then
								item.root_id = newRoot.claim_id
							End If
						End If
					End If
					If origItem IsNot Nothing Then
						If Not origItem.Isnext_idNull Then
							Dim newNext As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
								Return row._old_id = origItem.next_id
							End Function)
							If newNext IsNot Nothing Then
								item.next_id = newNext.claim_id
							End If
						End If
						If Not origItem.Isprev_idNull Then
							Dim newPrev As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
								Return row._old_id = origItem.prev_id
							End Function)
							If newPrev IsNot Nothing Then
								item.prev_id = newPrev.claim_id
							End If
						End If
						If Not origItem.Isclaim_ref_idNull Then
							Dim newRef As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = importProcedureData.CreditorRegistryDS.CreditorClaim.FirstOrDefault(Function(row)
								Return row._old_id = origItem.claim_ref_id
							End Function)
							If newRef IsNot Nothing Then
								item.claim_ref_id = newRef.claim_id
							End If
						End If
					End If
				Next
				BO.CreditorClaimBO.UpdateAll(importProcedureData.CreditorRegistryDS, tr, Nothing)

				For Each item In importProcedureData.CreditorRegistryDS.CreditorClaimHistory
					Dim origItem = origImportProcedureData.CreditorRegistryDS.CreditorClaimHistory.FirstOrDefault(Function(row)
						Return row.hist_id = item._old_id
					End Function)
					If item.Isroot_idNull Then
						item.root_id = item.hist_id
						If origItem IsNot Nothing AndAlso Not origItem.Isroot_idNull Then
							Dim newRoot As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow = importProcedureData.CreditorRegistryDS.CreditorClaimHistory.FirstOrDefault(Function(row)
								Return row._old_id = origItem.root_id
							End Function)
							If newRoot IsNot Nothing Then
								item.root_id = newRoot.hist_id
							End If
						End If
					End If
					If origItem IsNot Nothing Then
						If Not origItem.Isnext_idNull Then
							Dim newNext As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow = importProcedureData.CreditorRegistryDS.CreditorClaimHistory.FirstOrDefault(Function(row)
								Return row._old_id = origItem.next_id
							End Function)
							If newNext IsNot Nothing Then
								item.next_id = newNext.hist_id
							End If
						End If
						If Not origItem.Isprev_idNull Then
							Dim newPrev As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow = importProcedureData.CreditorRegistryDS.CreditorClaimHistory.FirstOrDefault(Function(row)
								Return row._old_id = origItem.prev_id
							End Function)
							If newPrev IsNot Nothing Then
								item.prev_id = newPrev.hist_id
							End If
						End If
					End If
				Next

				BO.CreditorClaimHistoryBO.UpdateAll(importProcedureData.CreditorRegistryDS, tr)
				For Each item In importProcedureData.CreditorRegistryDS.CreditorClaimPawn
					Dim origItem = origImportProcedureData.CreditorRegistryDS.CreditorClaimPawn.FirstOrDefault(Function(row)
						Return row.pawn_id = item._old_id
					End Function)
					If item.Isroot_idNull Then
						item.root_id = item.pawn_id
						If origItem IsNot Nothing AndAlso Not origItem.Isroot_idNull Then
							Dim newRoot As OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow = importProcedureData.CreditorRegistryDS.CreditorClaimPawn.FirstOrDefault(Function(row)
								Return row._old_id = origItem.root_id
							End Function)
							If newRoot IsNot Nothing Then
								item.root_id = newRoot.pawn_id
							End If
						End If
					End If
					If origItem IsNot Nothing Then
						If Not origItem.Isnext_idNull Then
							Dim newNext As OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow = importProcedureData.CreditorRegistryDS.CreditorClaimPawn.FirstOrDefault(Function(row)
								Return row._old_id = origItem.next_id
							End Function)
							If newNext IsNot Nothing Then
								item.next_id = newNext.pawn_id
							End If
						End If
						If Not origItem.Isprev_idNull Then
							Dim newPrev As OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow = importProcedureData.CreditorRegistryDS.CreditorClaimPawn.FirstOrDefault(Function(row)
								Return row._old_id = origItem.prev_id
							End Function)
							If newPrev IsNot Nothing Then
								item.prev_id = newPrev.pawn_id
							End If
						End If
					End If
				Next
				BO.CreditorClaimPawnBO.UpdateAll(importProcedureData.CreditorRegistryDS, tr)

				importProcedureData.CreditorRegistryDS.AcceptChanges()
			End If
			If importProcedureSetting.ImportMassa Then
				' Group parents are restored only when both the group and its parent were mapped,
				' after all groups have been saved once.
				For Each item In origImportProcedureData.ItemGroupDS.ItemGroup.Where(Function(row) Not row.Isparent_group_idNull AndAlso row.parent_group_id <> Guid.Empty)
					If importProcedureData.ItemGroupOld.ContainsKey(item.group_id) AndAlso importProcedureData.ItemGroupOld.ContainsKey(item.parent_group_id) Then
						importProcedureData.ItemGroupOld(item.group_id).parent_group_id = importProcedureData.ItemGroupOld(item.parent_group_id).group_id
					End If
				Next
				BO.ItemGroupBO.UpdateAll(importProcedureData.ItemGroupDS, tr)
				importProcedureData.ItemGroupDS.AcceptChanges()
			End If
			If importProcedureSetting.ImportMail Then
				' Reply links cross between the two mail tables: an incoming letter's reply_id
				' names an outgoing one and the other way round, so both are resolved only after
				' both tables were inserted, each through its own mapping.
				For Each item In origImportProcedureData.MailInDS.MailIn.Where(Function(row) Not row.Isreply_idNull AndAlso row.reply_id <> Guid.Empty)
					If importProcedureData.MailInOld.ContainsKey(item.mail_id) AndAlso importProcedureData.MailOutOld.ContainsKey(item.reply_id) Then
						importProcedureData.MailInOld(item.mail_id).reply_id = importProcedureData.MailOutOld(item.reply_id).mail_id
					End If
				Next
				BO.Mail.MailInBO.Update(importProcedureData.MailInDS, tr)
				importProcedureData.MailInDS.AcceptChanges()
				For Each item In origImportProcedureData.MailOutDS.MailOut.Where(Function(row) Not row.Isreply_idNull AndAlso row.reply_id <> Guid.Empty)
					If importProcedureData.MailOutOld.ContainsKey(item.mail_id) AndAlso importProcedureData.MailInOld.ContainsKey(item.reply_id) Then
						importProcedureData.MailOutOld(item.mail_id).reply_id = importProcedureData.MailInOld(item.reply_id).mail_id
					End If
				Next
				BO.MailOutBO.UpdateAll(importProcedureData.MailOutDS, tr)
				importProcedureData.MailOutDS.AcceptChanges()
			End If
			' The link table is saved under the same pair of flags that UpdateData used to prepare
			' it.
			If (importProcedureSetting.ImportMassa AndAlso importProcedureSetting.ImportCurrentCreditorRegistry) Then
				OBVEVO.Data.ItemListCreditorClaim.BO.ItemListCreditorClaimBO.UpdateAll(importProcedureData.ItemListCreditorClaimDS, tr)
				importProcedureData.ItemListCreditorClaimDS.AcceptChanges()
			End If
			' Family rows are written last, through their own DAO with tr.
			Dim daoDebtorFamily As New Global.GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(OBVEVO.Data.DB.g_Connection)
			daoDebtorFamily.AddFromDataSet(importProcedureData.DebtorFamilyDS, tr)
			importProcedureData.DebtorFamilyDS.AcceptChanges()

		End Sub

#End Region

	End Class
End Namespace
