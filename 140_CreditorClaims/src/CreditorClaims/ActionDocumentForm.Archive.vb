' Handles the form's document archive and the outgoing-mail registry. Archive rows are read from
' ctlArchiveGrid by column position (0 is the archive id, 1 the name) to open, copy, rename or
' delete documents and to log statistics. Selected archive items become registry records: per-item
' mail data from FillArchiveMailInfo picks the record type, and CreateRegistryEntries can replace
' the recipient first. RefreshMailParameters copies a chosen outgoing request into both the
' parameter grid and _generationContext.paramCache, and MatchesSenderName reads the _mailOutRecord
' it has just stored. Editing actions that need permissions check the project group first, and
' only in enterprise mode.
Imports System.Data.SqlClient
Imports Xceed.Grid
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.BO
Imports OBVEVO.Reports
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Interop.Datamart

Imports OBVEVO.Analytics
Imports AMA.UIBase
Imports Xceed.Grid.Collections
Imports System.Linq

Imports GARTARO.MonitoringProcedures.Seed

Imports OBVEVO.Domain.Declension
Imports App.Tuples

Namespace CreditorClaims

Partial Public Class ActionDocumentForm
    Inherits Form

    ''' <summary>
    ''' Passed as the context object to both GenerationBO.OpenDocument and GenerationBO.CopyAndOpen.
    ''' </summary>
    Private _contextObjectId As Guid


#Region "Архив документаов"

    ''' <summary>
    ''' Lets the user pick an outgoing request and writes its data into the parameter grid cell at
    ''' rowIndex and into the three data_from_request props. Cancelling the dialog changes nothing.
    ''' Confirming with no row selected resets those props to underscore placeholders.
    ''' </summary>
    Private Sub RefreshMailParameters(ByVal rowIndex As Integer)
        Dim requestForm As New RequestSelectForm(_managerProcedureId, _mailOutRecord)
        ' Computed once so the open-dialog and OK statistics are sent for the same item, whatever
        ' the dialog changes.
        Dim isGroupSeven As Boolean = IsCurrentItemInGroupSeven()
        If isGroupSeven Then
            SendDatamartStatistic(DMStatisticSections.FormActionProps_ХодатайствоОбИстребованииДоказательствУТретьихЛиц_ДанныеИзЗапроса_Выбрать)
        End If

        If requestForm.ShowDialog(Me) = DialogResult.OK Then
            If requestForm.SelectedRow IsNot Nothing Then
                If isGroupSeven Then
                    SendDatamartStatistic(DMStatisticSections.ХодатайствоОбИстребованииДоказательствУТретьихЛиц_ДанныеИзЗапроса_OK)
                End If
                ' The record is stored before the loop because MatchesSenderName compares against
                ' _mailOutRecord.sender.
                _isRecommendationSet = True
                _mailOutRecord = requestForm.SelectedRow

                ' Example: mail_number 12, document_name "Запрос" and a null send_date give "№ 12
                ' Запрос от __.__.____".
                Dim notifyGrid As String = "№ " & _mailOutRecord.mail_number
                notifyGrid = notifyGrid & " " & _mailOutRecord.document_name
                Dim sendDate As String = "__.__.____"
                If Not _mailOutRecord.Issend_dateNull() Then
                    sendDate = _mailOutRecord.send_date.ToShortDateString()
                End If
                notifyGrid = notifyGrid & " от " & sendDate

                CType(ctlParamGrid.Grid.DataRows(rowIndex), Xceed.Grid.CellRow).Cells("value").Value = notifyGrid

                ' Only rows whose dataname equals one of the three keys below are changed; all
                ' other props keep their values.
                For Each rowParam1 As InternalDS.PropsRow In _generationContext.paramCache.Props.Rows
                    If rowParam1.dataname = "data_from_request.recipient" Then
                        ' A sender found in AutoInsurersUnionNames is kept as written, because
                        ' declining it would alter the name. Any other sender is put into the
                        ' ablative case.
                        If RequestDescriptionBuilder.AutoInsurersUnionNames.Any(AddressOf MatchesSenderName) Then
                            rowParam1.value = _mailOutRecord.sender
                        Else
                            rowParam1.value = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(_mailOutRecord.sender, Padezh.Ablative)
                        End If
                    End If
                    If rowParam1.dataname = "data_from_request.request" Then
                        rowParam1.value = " от " & sendDate & " г."
                    End If
                    If rowParam1.dataname = "data_from_request.requested_information" Then
                        ' Reloaded on each matching row. Item(0) assumes the manager procedure
                        ' exists.
                        Dim managProc As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure.Item(0)
                        ' Stays Nothing when declaration_date is null, and BuildInquiryText
                        ' receives it that way.
                        Dim declarationDate As Date? = Nothing
                        If managProc.Isdeclaration_dateNull() = False Then
                            declarationDate = managProc.declaration_date
                        End If

                        Dim isOGRN As [Boolean] = False
                        Dim isOGRNIP As [Boolean] = False

                        ' The two flags are mutually exclusive. isOGRN can be set only for a
                        ' physical debtor whose ogrn has exactly 15 characters. isOGRNIP can be
                        ' set only for a non-physical debtor whose procedure_id equals the
                        ' CompetitiveProceedingsNew guid.
                        If AMAState.IsPhysicalDeptor Then
                            Dim dr As DeptorDS.DeptorRow
                            dr = DeptorBO.GetById(AMAState.DebtorID).Deptor(0)
                            If Not dr.IsogrnNull AndAlso dr.ogrn.Length = 15 Then isOGRN = True
                        Else
                            isOGRNIP = managProc.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                        End If
                        rowParam1.value = InquiryTextBuilder.BuildInquiryText(CInt(_mailOutRecord.type_request), declarationDate, AMAState.IsPhysicalDeptor, isOGRN, isOGRNIP)
                    End If
                Next
            Else
                For Each rowParam As InternalDS.PropsRow In _generationContext.paramCache.Props.Rows
                    If rowParam.dataname = "data_from_request.recipient" Then
                        rowParam.value = "___________________"
                    End If
                    If rowParam.dataname = "data_from_request.request" Then
                        rowParam.value = " от __.__.____ г."
                    End If
                    If rowParam.dataname = "data_from_request.requested_information" Then
                        rowParam.value = "_____________________________________________________________________"
                    End If
                Next
            End If
        End If
        ' Reached on every path, including cancel, so the dialog is always disposed.
        requestForm.Dispose()
    End Sub

    ''' <summary>
    ''' Compared whole with the lowered sender, as RequestDescriptionBuilder compares creditor names.
    ''' </summary>
    Private Function MatchesSenderName(name As String) As Boolean
        ' Only the sender is lowered and the strings are compared exactly, so a list entry matches
        ' only if it is already lowercase and untrimmed.
        Return name = _mailOutRecord.sender.ToLower()
    End Function

    ''' <summary>
    ''' Re-runs the value-changed handler on every row's value cell with no event args, so each
    ''' current value is checked again as if it had just been edited.
    ''' </summary>
    Private Sub ValidateParamCells()
        For Each gridRow As Xceed.Grid.DataRow In ctlParamGrid.Grid.DataRows
            OnParamValueChanged(CType(gridRow, CellRow).Cells("value"), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Opens the current archive row and logs its age bucket. When the procedure's license state is
    ''' not OK, documents whose type is in GetDocumentTypeIds are gated: WarningState shows a
    ''' warning and still opens, while any other state shows the read-only dialog and stops.
    ''' Documents of other types open regardless of the state.
    ''' </summary>
    Private Sub OpenArchiveDocument()

        With ctlArchiveGrid
            If .CurrentRowIndex >= 0 Then

                Dim manProcMonitoringState As ItemState
                manProcMonitoringState = LicenseManager.GetProcedureState(_managerProcedureId)

                Dim genID As Guid
                genID = DirectCast(.Item(.CurrentRowIndex, 0), System.Guid)
                If (manProcMonitoringState <> ItemState.OKState) Then

                    Dim generationId As Guid = OBVEVO.Data.BO.DocumentArchiveBO.GetByID(genID).DocumentArchive(0).document_id

                    If GetDocumentTypeIds().Contains(generationId) Then

                        If manProcMonitoringState = ItemState.WarningState Then
                            OBVEVO.Common.Alert.Warning(Me, OBVEVO.Common.Settings.Instance().ProcedureWarningOnlyMessage)
                        Else
                            ProcedureReadonlyDialog.ShowProcedureMessageOwned(Me)
                            Return
                        End If

                    End If

                End If

                ' True only when the manager's name is an exact match for this literal; any other
                ' name passes False to OpenDocument.
                Dim e_handled As Boolean = CBool(IIf(OBVEVO.Data.BO.ManagerBO.GetManagerName(_managerId, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False))
                GenerationBO.OpenDocument(
                    DirectCast(.Item(.CurrentRowIndex, 0), System.Guid),
                    Launcher.Host.IsTrial,
                    e_handled,
                    False, "",
                    _contextObjectId)

                Dim sm As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
                sm.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchive, Nothing)
                ' Example: a document created 45 days ago gives 45, which falls in the Less180Days
                ' bucket. A missing row or null date gives 0 and is counted as 30 days or less, as
                ' is a creation date in the future.
                Dim days As Long = GetArchiveAgeDays(genID)

                If days <= 30 Then
                    sm.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchiveLess30Days, Nothing)

                ElseIf days > 30 AndAlso days <= 180 Then
                    sm.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchiveLess180Days, Nothing)
                Else
                    sm.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchiveMore180Days, Nothing)

                End If
            End If
        End With

        ' Outside the With block, so this action is sent even when no row is current.
        GoogleAnalytics.Instance().SendAction("Документы", "Архив документов", "Открыть документ из Архива документов")
    End Sub

    ''' <summary>
    ''' Returns whole calendar days between the archive row's creation date and today, ignoring time
    ''' of day. The row is looked up in the grid's DocumentArchiveDS when the grid is bound to one,
    ''' and otherwise fetched by id.
    ''' </summary>
    Private Function GetArchiveAgeDays(archiveDocumentID As Guid) As Long
        Dim result As Long
        Dim dsAD As DocumentArchiveDS = TryCast(ctlArchiveGrid.DataSource, DocumentArchiveDS)
        Dim AD As DocumentArchiveDS.DocumentArchiveRow = Nothing

        If Not dsAD Is Nothing Then
            AD = dsAD.DocumentArchive.FirstOrDefault(Function(ad1) ad1.id = archiveDocumentID)
        Else
            dsAD = OBVEVO.Data.BO.DocumentArchiveBO.GetByID(archiveDocumentID)

            If dsAD.DocumentArchive.Count > 0 Then
                AD = dsAD.DocumentArchive(0)
            End If
        End If

        If (Not AD Is Nothing) AndAlso Not AD.Isdate_createdNull Then
            ' The week arguments do not affect a Day interval. The result is later date minus
            ' earlier, so older rows give larger numbers.
            result = DateAndTime.DateDiff(DateInterval.Day, AD.date_created.Date, DateTime.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        Else
            result = 0
        End If

        Return result
    End Function

    ''' <summary>
    ''' Deletes every selected grid row plus the current row, after confirmation, then reloads the
    ''' grid. Rows are deleted one at a time, so a failure partway leaves the earlier deletions in
    ''' place.
    ''' </summary>
    Private Sub DeleteSelectedArchives()

        OBVEVO.Data.BO.ActionBO.GetById(_actionId).Action(0).manproc_id = _managerProcedureId

        'UseProjectGroups
        Dim e_hasAccess As Boolean = True
        If Common.g_IsEnterprise Then e_hasAccess = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete)

        If Not e_hasAccess Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            Exit Sub
        End If
        'end UseProjectGroups

        If ctlArchiveGrid.CurrentRowIndex < 0 Then Exit Sub
        Dim mess As String = "Вы уверены, что хотите удалить документ(ы) из архива?"
        If Alert.YesNo(Me, mess) = True Then

            ' Iterates by row position, so grid positions must line up with the DataTable rows.
            For i As Integer = 0 To CType(ctlArchiveGrid.DataSource, DataTable).Rows.Count - 1

                If ctlArchiveGrid.IsSelected(i) = True OrElse i = ctlArchiveGrid.CurrentRowIndex Then
                    Dim docarch_id As Guid
                    docarch_id = DirectCast(ctlArchiveGrid.Item(i, 0), Guid)
                    OBVEVO.Data.BO.DocumentArchiveBO.Delete(docarch_id)
                End If
            Next
            ' Reloaded only after all deletions, so the grid indices stay valid inside the loop.
            LoadArchive()
        End If
    End Sub

    ''' <summary>
    ''' Renames the current archive row using the prompt's result. An empty result skips the rename
    ''' and the reload.
    ''' </summary>
    Private Sub RenameArchiveDocument()

        OBVEVO.Data.BO.ActionBO.GetById(_actionId).Action(0).manproc_id = _managerProcedureId


        'UseProjectGroups
        Dim e_hasAccess As Boolean = True
        If Common.g_IsEnterprise Then e_hasAccess = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)

        If Not e_hasAccess Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            Exit Sub
        End If
        'end UseProjectGroups

        With ctlArchiveGrid
            If ctlArchiveGrid.CurrentRowIndex >= 0 Then
                Dim documentName As String = CStr(.Item(.CurrentRowIndex, 1))
                documentName = New FormPromptParam().Show(Me, "Название документа", documentName, False, Nothing, False)
                If documentName = String.Empty Then Exit Sub
                OBVEVO.Data.BO.DocumentArchiveBO.Rename(DirectCast(.Item(.CurrentRowIndex, 0), System.Guid), documentName)
                LoadArchive()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Creates a new document from the current archive row's stored content and opens it. Columns 4
    ''' and 6 hold the procedure id and the document id. Nothing is copied unless the archive row
    ''' still exists.
    ''' </summary>
    Private Sub CopyArchiveDocument()
        'UseProjectGroups
        Dim e_hasAccess As Boolean = True
        If Common.g_IsEnterprise Then e_hasAccess = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)

        If Not e_hasAccess Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            Exit Sub
        End If
        'end UseProjectGroups

        With ctlArchiveGrid
            If .DataSource IsNot Nothing Then
                If ctlArchiveGrid.CurrentRowIndex >= 0 Then
                    Dim docarch_id As Guid = DirectCast(.Item(.CurrentRowIndex, 0), Guid)
                    Dim documentName As String = CStr(.Item(.CurrentRowIndex, 1))
                    Dim procID As Guid = Util.ParseGuid(.Item(.CurrentRowIndex, 4).ToString)
                    Dim doc_id As Guid = CType(.Item(.CurrentRowIndex, 6), Guid)
                    Dim docarch As DocumentArchiveDS = OBVEVO.Data.BO.DocumentArchiveBO.GetByID(docarch_id)

                    If docarch.DocumentArchive.Count > 0 Then
                        Dim d As OBVEVO.Data.DocumentDS.DocumentRow = OBVEVO.Data.BO.DocumentBO.GetById(doc_id).Document(0)

                        Dim m As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
                        m = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(procID).ManagerProcedure(0)
                        ' The excel flag is taken from the document's extend value ending in
                        ' "excel". The manager, procedure and debtor come from the row's own
                        ' procedure, not the form's.
                        GenerationBO.CopyAndOpen(m.manager_id, m.procedure_id, doc_id, m.deptor_id, _contextObjectId, docarch.DocumentArchive(0).document, d.extend.EndsWith("excel"), documentName, docarch.DocumentArchive(0).zipped_data)
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Creates a registry record for each selected archive item and returns the result of the last
    ''' one created. Returns Nothing when nothing is selected, when validation fails on the first
    ''' item, or when no item has type 4, 2 or 5.
    ''' </summary>
    Private Function CreateRegistryEntries(ByVal contactId As Guid, Optional requestId As Guid = Nothing, Optional isDebitor As Boolean = False, Optional allowMailOutForm As Boolean = False, Optional useCustomRecipient As Boolean = False, Optional customContact As String = "", Optional customAddress As String = "") As MailOutResult

        Dim mail_type As Integer
        Dim maxid As MailOutResult = Nothing
        Dim listInfo As List(Of CachedProcedureInfo) = GetSelectedArchiveItems(ctlArchiveGrid)

        If Not listInfo.Any Then
            Alert.Warning(Me, "Нет документов для создания записи в реестре.")
            Return maxid
        End If

        Dim contact As String = String.Empty
        Dim address As String = String.Empty

        For Each arc As CachedProcedureInfo In listInfo

            ' Fills mail_type, contact and address for this item. The branches below may overwrite
            ' contact and address, but never mail_type.
            FillArchiveMailInfo(arc, mail_type, contact, address, True)

            If isDebitor = True Then

                ' If the debt row is missing, the values from FillArchiveMailInfo are kept.
                Dim child As DeptorsDebtDS = DeptorDebtsBO.GetByID(contactId, Nothing)
                If child.DeptorsDebt.Count > 0 Then
                    With child.DeptorsDebt(0)
                        contact = .DebitorName
                        address = .DebitorAddress
                    End With
                End If

            ElseIf IsRecepientCourt Then

                contact = ManagerProcedureBO.GetCourtTitle(_managerId, _procedureId, ObjectId, Nothing)
                Dim mp As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_managerProcedureId)
                If mp.ManagerProcedure.Count > 0 Then
                    ContactBO.GetById(mp.ManagerProcedure.Item(0).contact_id, Nothing)
                    With ContactBO.GetById(mp.ManagerProcedure.Item(0).contact_id, Nothing).Contact(0)
                        ' The second address set is used first, and the first set only when the
                        ' second formats to empty.
                        address = StringUtils.Address(.post_index2, .region2, .city2, .a_address2, StringUtils.AddressForm.ForDispatchRegistry)

                        If String.IsNullOrEmpty(address) Then
                            address = StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.ForDispatchRegistry)
                        End If
                    End With
                End If

            Else    ' Дебиторка и Лицо в процедуре

                If ContactBO.GetById(contactId, Nothing).Contact.Count > 0 Then
                    With ContactBO.GetById(contactId, Nothing).Contact(0)

                        ' shortname is used only when it is non-null and non-empty; otherwise the
                        ' full name is used.
                        If .IsshortnameNull = False AndAlso (Not String.IsNullOrEmpty(.shortname)) Then
                            contact = .shortname
                        Else
                            contact = .ContactFullName
                        End If

                        address = StringUtils.Address(.post_index2, .region2, .city2, .a_address2, StringUtils.AddressForm.ForDispatchRegistry)
                        If String.IsNullOrEmpty(address) Then address = StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.ForDispatchRegistry)
                    End With
                Else
                    ' Reached only when contactId matches no contact. It is then treated as an
                    ' assembly representative unless a custom recipient was requested; Item(0)
                    ' assumes that row exists.
                    If useCustomRecipient = True Then
                        contact = customContact
                        address = customAddress
                    Else
                        Dim ass As AssemblyRepresentativeDS.AssemblyRepresentativeRow = AssemblyRepresentativeBO.GetByID(contactId).AssemblyRepresentative.Item(0)
                        contact = ass.name
                        address = ass.address
                    End If
                End If

            End If

            ' A failure stops the whole batch and returns the last result. Records already created
            ' for earlier items stay in place.
            If ValidateTransferInput(mail_type, contact, address, arc.ProcedureName, False) = False Then Return maxid

            Select Case mail_type
                Case 4
                    maxid = CreateMailRegistryRecord(arc.ProcedureId, arc.ProcedureName, arc.ModifiedAt, listInfo.Count)
                Case 2
                    ' For type 2, a non-empty requestId replaces the item's ProcedureId as the
                    ' first argument. Types other than 4, 2 and 5 create nothing.
                    If Not requestId.Equals(Guid.Empty) Then
                        maxid = CreateMailOutDocument(requestId, contact, address, arc.ProcedureCode, arc.ModifiedAt, listInfo.Count, arc.ReferenceId, allowMailOutForm)
                    Else
                        maxid = CreateMailOutDocument(arc.ProcedureId, contact, address, arc.ProcedureCode, arc.ModifiedAt, listInfo.Count, arc.ReferenceId, allowMailOutForm)
                    End If
                Case 5
                    maxid = CreateOtherMailDocument(arc.ProcedureId, arc.ProcedureName, arc.ModifiedAt, listInfo.Count)
            End Select
        Next

        Return maxid
    End Function

    ''' <summary>
    ''' Same per-item flow as CreateRegistryEntries, but with a permission check and a confirmation
    ''' first. The recipient always comes from FillArchiveMailInfo, ProcedureName is passed where
    ''' CreateRegistryEntries passes ProcedureCode, and the mail-out form is always allowed.
    ''' </summary>
    Private Function MoveArchivesToRegistry() As MailOutResult
        Dim mail_type As Integer
        Dim maxid As MailOutResult = Nothing

        OBVEVO.Data.BO.ActionBO.GetById(_actionId).Action(0).manproc_id = _managerProcedureId

        'UseProjectGroups
        Dim e_hasAccess As Boolean = True
        If Common.g_IsEnterprise Then e_hasAccess = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)

        If Not e_hasAccess Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            Return maxid
        End If
        'end UseProjectGroups

        Dim listInfo As List(Of CachedProcedureInfo) = GetSelectedArchiveItems(ctlArchiveGrid)

        If Not listInfo.Any Then
            Alert.Warning(Me, "Нет документов для создания записи в реестре.")
            Return maxid
        End If

        If Alert.YesNo(Me, "Перенести выбранные документы в реестр?") = False Then Return maxid
        Dim contact As String = String.Empty
        Dim address As String = String.Empty

        For Each arc As CachedProcedureInfo In listInfo

            FillArchiveMailInfo(arc, mail_type, contact, address, True)

            If ValidateTransferInput(mail_type, contact, address, arc.ProcedureName, False) = False Then Return maxid

            Select Case mail_type
                Case 4
                    maxid = CreateMailRegistryRecord(arc.ProcedureId, arc.ProcedureName, arc.ModifiedAt, listInfo.Count)
                Case 2
                    maxid = CreateMailOutDocument(arc.ProcedureId, contact, address, arc.ProcedureName, arc.ModifiedAt, listInfo.Count, arc.ReferenceId, True)
                Case 5
                    maxid = CreateOtherMailDocument(arc.ProcedureId, arc.ProcedureName, arc.ModifiedAt, listInfo.Count)
            End Select
        Next

        Return maxid
    End Function

    ''' <summary>
    ''' Registers the form's current document rather than archive rows. A null mail_type counts as
    ''' 0, so anything other than 4 or 5 goes to CreateMailOutDocument with no archive id and an
    ''' empty recipient.
    ''' </summary>
    Private Function MoveCurrentDocumentToRegistry() As MailOutResult

        'UseProjectGroups
        Dim e_hasAccess As Boolean = True
        If Common.g_IsEnterprise Then e_hasAccess = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)

        If Not e_hasAccess Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            Return Nothing
        End If
        'end UseProjectGroups

        If Alert.YesNo(Me, "Перенести выбранный документ в реестр?") = False Then Return Nothing

        Dim doc As OBVEVO.Data.DocumentDS.DocumentRow = OBVEVO.Data.BO.DocumentBO.GetById(_state.StateT.CurrentItemT.Id).Document.Item(0)
        Dim mail_type As Integer = 0

        If doc.Ismail_typeNull = False Then
            mail_type = CInt(doc.mail_type)
        End If

        Select Case mail_type
            Case 4
                Return CreateMailRegistryRecord(Guid.Empty, doc.name, DateTime.Now, 1)

            Case 5
                Return CreateOtherMailDocument(Guid.Empty, doc.name, DateTime.Now, 1)

        End Select
        Return CreateMailOutDocument(Guid.Empty, String.Empty, String.Empty, doc.name, DateTime.Now, 1, doc.document_id, True)

    End Function

    ''' <summary>
    ''' Adds one mail order record to the registry and returns its id with its number. Declining to
    ''' replace an existing record returns Nothing. Example: with documentCount 1 the properties
    ''' dialog opens; OK returns the number typed there, while cancel deletes the new record and
    ''' returns Guid.Empty.
    ''' </summary>
    Private Function CreateMailRegistryRecord(ByVal archive_id As Guid, ByVal documentName As String, ByVal createdDate As Date, ByVal documentCount As Integer) As MailOutResult

        Dim maxid As MailOutResult = Nothing
        Dim all As Boolean = True
        ' A non-empty result means this archive item is already in the registry; replacing it
        ' deletes the old record before the new one is created.
        Dim maxman As Guid = MailOrderBO.FindDocument(archive_id)

        If maxman <> Guid.Empty Then
            If Alert.YesNo(Me, "Документ «" & documentName & "» (дата создания: " & createdDate.ToString & ") уже перенесён в реестр " & GetRegistryName(4) & "." & vbCrLf & vbCrLf & "Заменить его?") Then
                MailOrderBO.Delete(maxman)
            Else
                all = False
            End If
        End If
        If all = True Then
            ' Numbers are taken per manager procedure, before the record is saved.
            Dim mail_number As Long = MailOrderBO.GetNextMailNumber(_managerProcedureId)
            Dim pddata As New MailOrderDS
            Dim pdrow As MailOrderDS.MailOrderRow = MailOrderBO.NewMailOrderRow(pddata)
            Dim pdtable As MailOrderDS.MailOrderDataTable = pddata.MailOrder

            DBCommon.SetDbValue(pdrow, "manproc_id", Util.FormatGuid(_managerProcedureId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(pdrow, "document_name", documentName, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(pdrow, "send_date", Util.GetDate(createdDate.Date, Util.DateFormat.Short), DBCommon.DBTypeEnum.DateTime)
            DBCommon.SetDbValue(pdrow, "mail_number", mail_number.ToString, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(pdrow, "original_document_id", Util.FormatGuid(archive_id), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(pdrow, "document_type", 4.ToString, DBCommon.DBTypeEnum.Integer)

            pdtable.AddMailOrderRow(pdrow)
            ' Until the dialog confirms, the result carries an underscore placeholder instead of
            ' the real number. Batches (documentCount above 1) keep this placeholder.
            maxid = New MailOutResult(pdrow.mail_id, "________________")
            Dim maxperson As Guid = MailOrderBO.Create(pddata)

            If documentCount = 1 Then
                If maxperson <> Guid.Empty Then
                    Dim dr As New MailRegistryForms.MailPropertiesForm(_managerProcedureId, maxperson, DBCommon.MailTypeEnum.MailOrder, Guid.Empty, False)
                    If dr.ShowDialog(Me) = DialogResult.OK Then
                        maxid = New MailOutResult(pdrow.mail_id, dr.txtMailNumber.Text)
                    Else
                        ' Cancelling removes the record created just above, so no registry entry
                        ' remains for this document.
                        MailOrderBO.Delete(maxperson)
                        maxid = New MailOutResult(Guid.Empty, "________________")
                    End If
                End If
            End If

        End If

        Return maxid
    End Function

#End Region

End Class

End Namespace
