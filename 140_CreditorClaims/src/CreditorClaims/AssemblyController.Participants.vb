' Prepares creditor-meeting notices for the current procedure. It gives the link text for the
' meeting's published message and opens the action document for the notice of publication. It
' turns a JSON list of print members into participant models with address, judge and vote flags,
' and renders a notice template to a PDF. Every method reads the procedure, debtor and
' manager-procedure ids from the AMAState of the controller cast to MainController, so the
' instance must be a MainController at run time. The meeting comes either from
' CurrentState.AssemblySourceCache or from the assembly_id stored on the manager procedure.
Imports GARTARO.Data
Imports GARTARO.Common
Imports GARTARO.Common.Security
Imports AMA.Reports
Imports OBVEVO.Data.ReportParameter
Imports ReportSearchDS = OBVEVO.Data.ReportSearchDS
Imports DS_Creditor = OBVEVO.Data.CreditorDS
Imports OBVEVO.Data
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports AMA.Support
Imports GARTARO.Data.CS
Imports GARTARO.Domain
Imports AMA.Reports.CS
Imports GARTARO.Common.CS
Imports OBVEVO.Common.CS
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Document
Imports GARTARO.Data.CS.CreditorMeeting
Imports GARTARO.Data.CS.CreditorMeeting.Helpers
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Domain.DTO
Imports System.Data.Common

Namespace ManagerProcedureForms
	Partial Public Class AssemblyController
		Inherits GridViewBase

		' The page's type of the debtor's group of print members (its heirs' group is "наследники").
		Private Const EnDebtor As String = "должник"


		''' <summary>
		''' Prefers the link text of the demand row returned by GetResultEfrsbDemandRow; when there
		''' is no such row, the text is built from the cached assembly row instead.
		''' </summary>
		Public Function GetEfrsbLinkText() As String
			Dim dtEfrsbDemand As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS.EfrsbDemandRow = GetResultEfrsbDemandRow()
			If dtEfrsbDemand Is Nothing Then
				Return GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetAssemblyEfrsbDataLinkText(Me.CurrentState.AssemblySourceCache.GetAssemblyRow, True)
			End If
			Return GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetEfrsbDataLinkText(dtEfrsbDemand)
		End Function

		''' <summary>
		''' Публикации уведомление в Коммерсанте
		''' </summary>
		Public Sub OpenEfrsbDocument()
			' doc_id stays Guid.Empty when procedure_id matches none of the cases below.
			Dim doc_id As Guid = Guid.Empty
			Dim action_id As Guid = Guid.Empty
			Dim managerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(DirectCast(Me, MainController).AMAState.ManProcId)
			Dim procedure_id = DirectCast(Me, MainController).AMAState.ProcedureID
			' When the manager procedure has a parent procedure id, that parent replaces
			' AMAState.ProcedureID when choosing the notice document.
			If managerProcedureDS.ManagerProcedure.Count > 0 AndAlso Not managerProcedureDS.ManagerProcedure(0).Isp_parent_idNull Then
				procedure_id = managerProcedureDS.ManagerProcedure(0).p_parent_id
			End If
			Dim a As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter = Me.CurrentState.AssemblySourceCache

			Dim doc_t As ActionDocumentDS
			'исходя из типа ПБ проверяем по базе наличие уведомления о размещении сообщения
			Select Case procedure_id
				' Each procedure kind maps to two fixed document ids: one when the cached meeting
				' IsAbsentee and one otherwise. Every case accepts both the old and the new
				' procedure type, except debt restructuring, which has a single type.
				Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)
					If a.IsAbsentee Then
						doc_id = New Guid("00002916-0000-0000-0000-000000000000")
					Else
						doc_id = New Guid("00002915-0000-0000-0000-000000000000")
					End If
				Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)
					If a.IsAbsentee Then
						doc_id = New Guid("00002914-0000-0000-0000-000000000000")
					Else
						doc_id = New Guid("00002913-0000-0000-0000-000000000000")
					End If
				Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)
					If a.IsAbsentee Then
						doc_id = New Guid("0000291A-0000-0000-0000-000000000000")
					Else
						doc_id = New Guid("00002919-0000-0000-0000-000000000000")
					End If
				Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
					If a.IsAbsentee Then
						doc_id = New Guid("00002918-0000-0000-0000-000000000000")
					Else
						doc_id = New Guid("00002917-0000-0000-0000-000000000000")
					End If
				Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
					If a.IsAbsentee Then
						doc_id = New Guid("0000291c-0000-0000-0000-000000000000")
					Else
						doc_id = New Guid("0000291b-0000-0000-0000-000000000000")
					End If
			End Select

			' The lookup uses AMAState.ProcedureID, not the parent id that chose doc_id.
			doc_t = BO.ActionDocumentBO.GetByDocumentAndProcedure(DirectCast(Me, MainController).AMAState.ProcedureID, doc_id)

			' With no document found, the alert shows the procedure name. If the parent is one of
			' the four listed old-edition types, it also shows a label for that type; for any
			' other parent, procedureName stays empty. This step reads ManagerProcedure(0), so it
			' needs at least one manager-procedure row.
			If doc_t.ActionDocument.Count = 0 Then
				Dim procedureName As String = String.Empty

				Select Case managerProcedureDS.ManagerProcedure(0).p_parent_id
					Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor)
						procedureName = "ОДс - старая редакция"
					Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)
						procedureName = "КПс - старая редакция"
					Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)
						procedureName = "Нс - старая редакция"
					Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)
						procedureName = "ВУс - старая редакция"
				End Select

				Alert.Info(Nothing, $"Не найден документ, связанный с публикацией сообщения в Коммерсант.{vbCrLf}{vbCrLf}Процедура: {managerProcedureDS.ManagerProcedure(0).p_name}{vbCrLf}На основе процедуры: {procedureName}{vbCrLf}{vbCrLf}Публикация на Коммерсант не поддерживается для процедур в 'старой' редакции ЗоБа")

				Return
			End If

			' Only the first matching action document is used.
			action_id = doc_t.ActionDocument(0).action_id

			If doc_id <> Guid.Empty Then
				' The first DocumentGroupValues row for this document and action supplies the
				' action_id and document_id that open the form.
				Dim dod As DocumentGroupValuesDS.DocumentGroupValuesRow = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(doc_id, action_id).DocumentGroupValues(0)
				'не обновляем дату собрания, если
				'сохранена не дата предыдущего собрания
				'пробег по собраниям с одинаковой датой приводит к сбоям в поиске нужного собрания
				If GetCurrentAssemblyDate(Me.AssemblyType) <> a.AssemblyDate Then
					' The stored date and the meeting id for this AssemblyType are written before
					' the form opens, so the document form works on the cached meeting.
					BO.ManagerProcedureBO.SetCurrentAssemblyDate(WorkspaceState.CurrentManagerId, DirectCast(Me, MainController).AMAState.ProcedureID, DirectCast(Me, MainController).AMAState.DebtorID, a.AssemblyDate, False)
					'обновляем идентификатор собрания в зависимости от орграна, созывающего собрание
					BO.ManagerProcedureBO.SetCurrentAssemblyIdByType(WorkspaceState.CurrentManagerId, DirectCast(Me, MainController).AMAState.ProcedureID, DirectCast(Me, MainController).AMAState.DebtorID, a.AssemblyID, Me.AssemblyType)
				End If
				' The form is shown modally and owned by the view, which must be a Form.
				Dim dms As ActionDocumentForm = New ActionDocumentForm(DirectCast(Me, MainController).AMAState.ManProcId, dod.action_id, dod.document_id, CType(Me.View, Form), True, Guid.Empty, Nothing, "")
				dms.ShowDialog(CType(Me.View, Form))

			End If
		End Sub

		''' <summary>
		''' Returns the current manager's sign_image as Base64. It returns an empty string when
		''' addManagerSignature is False, when the image is null, or when any exception occurs, such
		''' as the manager having no row.
		''' </summary>
		Private Function GetSignatureImageBase64(addManagerSignature As Boolean) As String
			Try
				If Not addManagerSignature Then Return String.Empty
				Dim mds As ManagerDS.ManagerRow = BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)
				If mds.Issign_imageNull Then
					Return String.Empty
				End If
				Return Convert.ToBase64String(New IO.MemoryStream(mds.sign_image).ToArray)
			Catch ex As Exception
			End Try
			Return String.Empty
		End Function

		''' <summary>
		''' ProcedureMembers must be a JSON array of PrintMemberInfo. Each member id is looked up
		''' first as an assembly representative, then as a contact, and one model is added for each
		''' id that resolves. An id matching neither adds nothing.
		''' </summary>
		Public Function BuildMeetingParticipants(ProcedureMembers As String) As List(Of ModelMeetingParticipantForMeetingNotification)
			Dim PrintMembers = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PrintMemberInfo())(ProcedureMembers)
			' GroupBy keeps groups in the order their first member appears, so the id list follows
			' that order; the groups are used again at the end to find the debtor group.
			Dim groupedMembers = PrintMembers.GroupBy(Function(x) x.TypeName)
			Dim managerProcedure = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(DirectCast(Me, MainController).AMAState.ManProcId).ManagerProcedure(0)
			' The manager of the procedure, not the workspace's current manager, supplies the
			' sender side of every model's delivery details.
			Dim manager = OBVEVO.Data.BO.ManagerBO.GetById(managerProcedure.manager_id).Manager(0)
			Dim memberIdList As New List(Of Guid)
			For Each groupedMember In groupedMembers
				memberIdList.AddRange(groupedMember.Select(Function(x) x.Id))
			Next
			Dim fioFromProcedureMember = New List(Of ModelMeetingParticipantForMeetingNotification)
			For Each memberId In memberIdList
				Dim assmeblyRepresentativeDs = OBVEVO.Data.BO.AssemblyRepresentativeBO.GetByID(memberId)
				' An assembly representative always becomes a voting, non-court participant under
				' its own name and address.
				If assmeblyRepresentativeDs.AssemblyRepresentative.Count > 0 Then
					Dim assemblyRepresentative = assmeblyRepresentativeDs.AssemblyRepresentative(0)
					Dim model = New ModelMeetingParticipantForMeetingNotification
					model.наименованиеКредитора = assemblyRepresentative.name
					model.адресКредитора = assemblyRepresentative.address
					model.являетсяСудом = False
					model.имеетПравоГолоса = True
					model.судьяИмя = String.Empty
					model.данныеКонтактаДляПочтовогоОтправления = DeliveryDetailsMapper.MapFromRepresentativeAndManager(assemblyRepresentative, manager)
					fioFromProcedureMember.Add(model)
				Else
					Dim contactDS As ContactDS = OBVEVO.Data.BO.ContactBO.GetById(memberId, Nothing)
					Dim participants As New List(Of AssemblyParticipant)
					Dim RegisteredLoanholdersExist As Boolean = False
					' The participants not registered for the meeting, and the flag for questions
					' to pledge creditors, come from the procedure's assembly_id. Without an
					' assembly, the list stays empty and the flag stays False, so contact type
					' alone decides the vote.
					If managerProcedure.Isassembly_idNull = False Then
						If managerProcedure.assembly_id.Equals(Guid.Empty) = False Then
							Dim assembly_adapter As New AssemblyAdapter(managerProcedure.assembly_id)
							participants = assembly_adapter.AssemblyParticipantNotRegisteredList
							RegisteredLoanholdersExist = assembly_adapter.ЕстьВопросыДляЗалоговыхКредиторов
						End If
					End If

					'зашита для исключения выборки из справочника мусора
					If contactDS.Contact.Count > 0 Then
						Dim contactRow = contactDS.Contact(0)
						Dim fio As String = String.Empty
						' A person is named by full name. An organisation is named by shortname,
						' or by lastname when the short name is empty.
						If contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
							fio = OBVEVO.Data.BO.ContactBO.GetFullName(contactRow)
						Else
							fio = If(String.IsNullOrEmpty(contactRow.shortname), contactRow.lastname, contactRow.shortname)
						End If
						Dim address As String = String.Empty
						Dim deptorDS As DeptorDS.DeptorRow = DeptorBO.GetById(DirectCast(Me, MainController).AMAState.DebtorID).Deptor(0)

						' A natural person matching a natural-person debtor by full name and INN
						' gets GetContactAddress first, then GetContactPostAddress; everyone else
						' gets the postal address first. Replace collapses each pair of spaces
						' once, so "A  B" matches "A B".
						If contactRow.ContactTypeName = "Физическое лицо" _
							   AndAlso DeptorBO.IsPhysical(deptorDS) _
							   AndAlso contactRow.ContactFullName.Replace("  ", " ") = deptorDS.fullname _
							   AndAlso contactRow.inn = deptorDS.inn Then

							address = ContactBO.GetContactAddress(memberId)
							If address = String.Empty Then
								address = ContactBO.GetContactPostAddress(memberId)
							End If

						Else
							address = ContactBO.GetContactPostAddress(memberId)
							If address = String.Empty Then
								address = ContactBO.GetContactAddress(memberId)
							End If
						End If

						'Признак участия судьи в собрании кредиторов
						Dim IsJudge As Boolean = False
						'Фио судьи
						Dim judgeFio As String = String.Empty


						' A court contact counts as the judge only when its full name equals that
						' of the procedure's contact_id contact. The procedure's contact_id must
						' therefore resolve to at least one contact row. judgeFio is then taken
						' from judge_name when that is not null.
						If contactRow.ContactTypeName = "Суд" Then
							Dim contactIsJudge = OBVEVO.Data.BO.ContactBO.GetById(managerProcedure.contact_id, Nothing).Contact(0).ContactFullName
							IsJudge = IIf(contactRow.ContactFullName.Equals(contactIsJudge), True, False)
							If IsJudge Then
								If Not managerProcedure.Isjudge_nameNull Then
									judgeFio = managerProcedure.judge_name
								End If
							End If
						End If

						'участие во собрании
						Dim haveVote As Boolean = False

						' When both the contact and the debtor are natural persons, the debtor
						' himself gets no vote, matched by name and INN. Anyone else starts with a
						' vote, which the meeting's participant list can then confirm or remove.
						If contactRow.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(deptorDS) Then
							Dim DeptorFio = DeptorBO.GetDeptorName(DirectCast(Me, MainController).AMAState.DebtorID, Nothing, Nothing)
							Dim DeptorINN = deptorDS.inn
							If contactRow.ContactFullName.Replace("  ", " ") = DeptorFio _
								AndAlso contactRow.inn = DeptorINN Then
								haveVote = False
							Else
								haveVote = True
							End If
							If haveVote AndAlso participants.Count > 0 Then
								' Participants are matched by exact name against ContactFullName,
								' without collapsing spaces.
								Dim participant = participants.FirstOrDefault(Function(x) x.Name = contactRow.ContactFullName)

								' A physical person not found among the meeting's
								' participants loses the vote.
								If participant Is Nothing Then
									'По требованию аппарата
									'В списке участников ПОЛНОСТЬЮ совпадение ИНН И наименования в списке участников собрания
									'Если нет совпадений И полного совпадения по ИНН и Наименованию То запретить отправку нового участника на собрание
									haveVote = False
								Else


									' The procedure kind is the parent procedure id, or the
									' procedure id itself when DefineParentId returns Guid.Empty.
									Dim assemblyId As Guid = ManagerProcedureBO.DefineParentId(DirectCast(Me, MainController).AMAState.ProcedureID)

									If assemblyId.Equals(Guid.Empty) Then
										assemblyId = DirectCast(Me, MainController).AMAState.ProcedureID
									End If

									If assemblyId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
										' AndAlso binds tighter than OrElse, so the rule reads (no
										' claim, no pledge claim, not VoteNotAllClaims) or
										' CanVote. For example, ClaimSum 0, ClaimPawnSum 0,
										' VoteNotAllClaims False gives a vote; ClaimSum 500 leaves
										' CanVote alone to decide.
										haveVote = participant.ClaimSum = 0 AndAlso participant.ClaimPawnSum = 0 AndAlso Not participant.VoteNotAllClaims OrElse participant.CanVote
									Else
										' For any other procedure, a positive ClaimSum, CanVote,
										' or pledge-creditor questions on the agenda each grant
										' the vote. For example, ClaimSum 0 with CanVote False
										' still votes when RegisteredLoanholdersExist.
										haveVote = participant.ClaimSum > 0 OrElse participant.CanVote OrElse RegisteredLoanholdersExist
									End If
								End If
							End If
						Else
							Dim BankruptcyState As Boolean
							' BankruptcyState marks the registry-authority contact. Without a
							' stored rosreestr_id it matches a fixed substring of the lower-cased
							' full name; otherwise it compares contact ids.
							If managerProcedure.Isrosreestr_idNull Then
								BankruptcyState = contactRow.ContactFullName.ToLower.IndexOf("росреестр") > -1
							Else
								BankruptcyState = contactRow.contact_id = managerProcedure.rosreestr_id
							End If
							' Self-regulatory organisations, courts and that registry contact
							' never vote; every other contact starts with a vote.
							haveVote = If(contactRow.ContactTypeName = "Саморегулируемая организация" _
							   OrElse contactRow.ContactTypeName = "Суд" _
							   OrElse BankruptcyState, False, True)

							' The participant check and vote rules match the natural-person branch
							' above.
							If haveVote AndAlso participants.Count > 0 Then
								Dim participant = participants.FirstOrDefault(Function(x) x.Name = contactRow.ContactFullName)

								If participant Is Nothing Then
									'По требованию аппарата
									'В списке участников ПОЛНОСТЬЮ совпадение ИНН И наименования в списке участников собрания
									'Если нет совпадений И полного совпадения по ИНН и Наименованию То запретить отправку нового участника на собрание
									haveVote = False
								Else


									Dim assemblyId As Guid = ManagerProcedureBO.DefineParentId(DirectCast(Me, MainController).AMAState.ProcedureID)

									If assemblyId.Equals(Guid.Empty) Then
										assemblyId = DirectCast(Me, MainController).AMAState.ProcedureID
									End If

									If assemblyId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
										haveVote = participant.ClaimSum = 0 AndAlso participant.ClaimPawnSum = 0 AndAlso Not participant.VoteNotAllClaims OrElse participant.CanVote
									Else
										haveVote = participant.ClaimSum > 0 OrElse participant.CanVote OrElse RegisteredLoanholdersExist
									End If
								End If
							End If
						End If

						Dim model = New ModelMeetingParticipantForMeetingNotification
						model.наименованиеКредитора = fio
						model.адресКредитора = address
						model.являетсяСудом = IsJudge
						model.имеетПравоГолоса = haveVote
						model.судьяИмя = judgeFio
						' Delivery details are built from a search-result view of the contact
						' together with the manager.
						model.данныеКонтактаДляПочтовогоОтправления = DeliveryDetailsMapper.MapFromSearchResultAndManager(MapContactSearchResult(contactRow), manager)
						fioFromProcedureMember.Add(model)
					End If
				End If
			Next
			' Members of the EnDebtor group are appended after all others. They never vote and use
			' FullName and Address straight from the JSON; with no such group, nothing is
			' appended.
			Dim debtor = groupedMembers.FirstOrDefault(Function(x) x.Key = EnDebtor)
			If debtor IsNot Nothing Then
				For Each item In debtor
					fioFromProcedureMember.Add(New ModelMeetingParticipantForMeetingNotification With {
						   .наименованиеКредитора = item.FullName,
						   .адресКредитора = item.Address,
						   .являетсяСудом = False,
						   .имеетПравоГолоса = False,
						   .судьяИмя = "",
						   .данныеКонтактаДляПочтовогоОтправления = DeliveryDetailsMapper.MapFromMemberInfoAndManager(item, manager)
				   })
				Next
			End If
			Return fioFromProcedureMember
		End Function
		''' <summary>
		''' ContactMapper builds the result, and an empty correspondence address falls back to
		''' AddressF. Persons get Title and ShortTitle composed from first, middle and last name;
		''' organisations get lastname and shortname. An empty ShortTitle falls back to Title.
		''' </summary>
		Private Function MapContactSearchResult(contactRow As ContactDS.ContactRow) As OBVEVO.Domain.Search.ContactSearchResult
			Dim isPhysical = contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
			Dim result = CType(ContactMapper.CreateContactSearchResult(contactRow, False), OBVEVO.Domain.Search.ContactSearchResult)
			If String.IsNullOrEmpty(result.СorrespondenceAddress) Then result.СorrespondenceAddress = result.AddressF
			result.Title = If(isPhysical, StringUtils.FullName(contactRow.firstname, contactRow.middlename, contactRow.lastname), contactRow.lastname)
			result.ShortTitle = If(isPhysical, StringUtils.ShortName(contactRow.firstname, contactRow.middlename, contactRow.lastname), contactRow.shortname)

			If String.IsNullOrEmpty(result.ShortTitle) Then
				result.ShortTitle = result.Title
			End If
			Return result
		End Function
		''' <param name="folderPath">путь для сохранения файла</param>
		''' <returns>пусть до сохраненного файла</returns>
		Public Function SaveNotificationFile(customTemplate As String, documentName As String, model As ModelForGenerateNotificationInPDF, participant As ModelMeetingParticipantForMeetingNotification, Optional ByVal folderPath As String = Nothing, Optional ByRef registerMailOut As Boolean = True) As String
			Dim deptorDS As DeptorDS.DeptorRow = DeptorBO.GetById(DirectCast(Me, MainController).AMAState.DebtorID).Deptor(0)

			' Writes the signed template to a temporary HTML file, turns it into a .doc, and
			' converts that to a PDF in folderPath named after documentName. The temporary files
			' are then deleted. The method returns the PDF path, or an empty string on any
			' exception.
			Dim path_to_html As String = String.Empty
			Dim path_to_doc As String = String.Empty
			Try

				' A mail-out record is registered only when the model asks for the case file and
				' registerMailOut is True.
				If model.добавитьВДелопроизводство Then
					If registerMailOut = True Then
						' The mail-out record is registered before any file is written, so it
						' remains even if building the PDF fails later.
						Util.NormalizeFileName(RegisterMailOutRecord(participant, documentName))
					End If
				End If
				Dim file_name As String = documentName
				' Without a folderPath, the PDF goes to model.путьДоФХ.
				If String.IsNullOrWhiteSpace(folderPath) Then
					folderPath = model.путьДоФХ
				End If
				path_to_html = IO.Path.Combine(folderPath, file_name)
				' The intermediate .html and .doc files live in the system temp folder; only the
				' PDF goes to folderPath.
				path_to_doc = IO.Path.Combine(IO.Path.GetTempPath, file_name)
				Progress.ShowMessage($"Путь до сохраненных файлов:{vbCrLf}{path_to_doc}")
				' If a .doc with this name is already in the temp folder, a "(n)" suffix counted
				' in folderPath is added to the temp name only. For example, "Notice" becomes
				' "Notice(2)" when CountFilesContaining returns 2; the PDF name keeps
				' documentName.
				If IO.File.Exists(String.Concat(path_to_doc, ".doc")) Then
					Dim шп = $"({CountFilesContaining(folderPath, file_name)})"
					file_name += шп
					file_name = Util.NormalizeFileName(file_name)
					path_to_doc = IO.Path.Combine(IO.Path.GetTempPath, file_name)
				End If
				Progress.ShowMessage($"Создаем временный файл{vbCrLf}{String.Format("{0}.html", documentName)}")

				Dim sw As New IO.StreamWriter(String.Concat(path_to_doc, ".html"))
				Try
					TypeLogger.DebugFormat("Начинаю запись в файл {0}", String.Concat(path_to_doc, ".html"))
					' The manager's signature is inserted into the template before it is written.
					sw.Write(InsertManagerSignature(110, 110, customTemplate))
					sw.Dispose()
				Catch ex As Exception
					TypeLogger.DebugFormat("Не удалось записать данныe в файл {0} {1}", String.Concat(path_to_doc, ".html"), ex.Message)
				End Try
				' By default ComBO converts the HTML to Word. With AGenerateDocsInHtml set, the
				' HTML is only renamed to .doc, so the PDF step reads HTML under a .doc name.
				If Not Settings.Instance.AGenerateDocsInHtml Then
					ComBO.HtmlToWord(String.Concat(path_to_doc, ".html"), False, False)
				Else
					IO.File.Move(String.Concat(path_to_doc, ".html"), String.Concat(path_to_doc, ".doc"))
				End If

				' After the Word conversion the HTML can still be present, so it is removed here.
				If IO.File.Exists(String.Concat(path_to_doc, ".html")) Then
					Progress.ShowMessage("Удаляем временные файлы..")
					IO.File.Delete(String.Concat(path_to_doc, ".html"))
				End If
				Progress.ShowMessage($"Создаем PDF файл{vbCrLf}{String.Concat(IO.Path.GetFileNameWithoutExtension(path_to_html), ".pdf")}")
				' The PDF is written to path_to_html plus ".pdf", that is folderPath joined with
				' the original documentName.
				ComBO.TryConvertDocToPdf(String.Concat(path_to_doc, ".doc"), String.Concat(path_to_html, ".pdf"))
				If IO.File.Exists(String.Concat(path_to_doc, ".doc")) Then
					Progress.ShowMessage("Удаляем временные файлы..")
					IO.File.Delete(String.Concat(path_to_doc, ".doc"))
				End If
				Return String.Concat(path_to_html, ".pdf")
			Catch ex As Exception
				Progress.ShowMessage($"Произошла ошибка при сохранении {path_to_html.ToString}")
				TypeLogger.Error($"Произошла ошибка при сохранении {path_to_html.ToString}", ex)
				Return String.Empty
			End Try
		End Function

	End Class
End Namespace
