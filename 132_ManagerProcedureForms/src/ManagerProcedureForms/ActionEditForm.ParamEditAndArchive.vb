' Handles two parts of the action form: editing the parameter grid and working with the document
' archive grid. EditSelectedParam reads the current row's `dataname` cell and picks a handler: a
' recipients dialog, a continue-reason dialog, spouse selection, request selection, or the generic
' MasterDialogs editor. Results go into shared `_generationContext` state (`mailOutList`,
' `paramCache.Props` rows) and, for display, into the row's `value` cell. The archive methods
' open, delete, rename and copy archived documents; when `g_IsProPlus` is set they first pass a
' permission check, and they refresh the grid with LoadArchive. Opening a document also sends
' datamart statistics grouped by the document's age.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.DebtorFamily.Spouse
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Analytics
Imports GARTARO.Common.CS.AppCommands
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.ProcedureContinueReason
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports App.Analytics.Requests

Namespace ManagerProcedureForms
    Partial Public Class ActionEditForm
        Inherits Form

        ''' <summary>
        ''' Last continuation reason chosen in the dialog. It is passed back in as the starting
        ''' selection, so reopening the dialog shows the earlier choice. An integer value of 0 is
        ''' treated as no reason chosen.
        ''' </summary>
        Private ContinueReason As System.Enum

        ''' <summary>
        ''' Does nothing when the grid has no current row. The index is taken once from the current
        ''' row, and every later read or write goes through DataRows at that index, so all of them
        ''' hit the same row.
        ''' </summary>
        Private Sub EditSelectedParam()
            Dim dataName As String
            Dim binderIndex As Integer
            ' The null check on the current row keeps every branch below from running while
            ' nothing is selected.
            If Not ctlParamGrid.Grid.CurrentRow Is Nothing Then
                binderIndex = CType(ctlParamGrid.Grid.CurrentRow, Xceed.Grid.DataRow).Index
                dataName = CType(ctlParamGrid.Grid.DataRows(binderIndex), Xceed.Grid.CellRow).Cells("dataname").Value.ToString()
                ' Each ElseIf catches one special parameter name; any name not listed falls
                ' through to the generic MasterDialogs editor at the end.
                If dataName = "report_recipient" Then
                    ' The document is looked up by the current tree item's id; if no row comes
                    ' back, only a warning is shown and the recipients dialog never opens.
                    Dim docds = DocumentBO.GetById(State.StateT.CurrentItemT.Id)
                    If docds.Document.Count > 0 Then
                        Dim docds_row = docds.Document(0)
                        Dim extended As String = docds_row.extend
                        ' The statistic is sent only when the `custom` column is non-null and
                        ' true; in every other case the dialog still opens, just without it.
                        If Not docds_row.IscustomNull Then
                            If docds_row.custom Then
                                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenDocTreeNode, Nothing)
                            End If
                        End If
                        ' The dialog starts from the current `mailOutList`, and the list is
                        ' replaced only on OK, so Cancel keeps the earlier recipients. The grid
                        ' cell shows a text summary built from the new list.
                        Using frm As New RecipientsForm(_procedureId)
                        frm._selectedRecipients = _generationContext.mailOutList
                        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            _generationContext.mailOutList = frm._selectedRecipients
                            CType(ctlParamGrid.Grid.DataRows(binderIndex), Xceed.Grid.CellRow).Cells("value").Value = RecipientsBuilder.DescribeRecipients(_generationContext.mailOutList)
                        End If
                        End Using
                    Else
                        Alert.Warning(Me, "Документ не найден")
                    End If
                ElseIf dataName = "procedure_continue_reason" Then
                    ' The procedure type comes from `_procedureId2`. The stored reason and custom
                    ' text are passed in so the dialog opens with the previous state, and all
                    ' three values are stored only on OK.
                    Dim procedureReason = ProcedureContinueReasonHelper.ShowProcedureContinueForm(DBCommon.GetProcedureType(_procedureId2, Nothing), ContinueReason, ContinueCustomText, Me)
                    If procedureReason.DialogResult = DialogResult.OK Then
                        ContinueCustomText = procedureReason.CustomText
                        ContinueReason = procedureReason.ContinueReason
                        ' A reason of 0 or an empty formulation brings back the placeholder label.
                        ' Otherwise the label shows the selected count, followed by one of the
                        ' three noun forms that GetNumEnding picks for that count.
                        If CInt(procedureReason.ContinueReason) = 0 OrElse String.IsNullOrEmpty(procedureReason.FormulationText) Then
                            ContinueReasonText = "Выбрать…"
                        Else
                            ContinueReasonText = String.Format("Выбрано: {0} {1}", procedureReason.SelectedReasonCount, StringUtils.GetNumEnding(procedureReason.SelectedReasonCount, New String() {"причина", "причины", "причин"}))
                        End If
                        ' The same label is written to the grid cell so the row reflects the new
                        ' choice at once.
                        CType(ctlParamGrid.Grid.DataRows(binderIndex), Xceed.Grid.CellRow).Cells("value").Value = ContinueReasonText
                        ' The statistic is sent only after OK, never on Cancel.
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SelectReasonToProcedureContinue, Nothing)
                    End If

                ElseIf dataName = "spouse.info" Then
                    ' Nothing is changed if the dialog is cancelled or closed without a spouse
                    ' selected.
                    Using form As New SpouseSelectForm(_procedureId)
                    If form.ShowDialog(Me) = DialogResult.OK Then
                        If Not form.SelectedSpouse Is Nothing Then
                            Dim fam As Spouse = form.SelectedSpouse
                            ' Every Props row in the parameter cache is checked. Column 2 is
                            ' compared against each spouse key and column 5 receives the formatted
                            ' text. The keys are all different, so each row is written at most
                            ' once, and keys absent from the cache are simply not filled.
                            For Each prow As InternalDS.PropsRow In _generationContext.paramCache.Props.Rows
                                If CStr(prow.Item(2)) = "spouse.fullname" Then
                                    prow.Item(5) = SpouseFormatter.FormatFullName(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.firstname_lastname" Then
                                    prow.Item(5) = SpouseFormatter.FormatFirstMiddleName(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.fullname.rodpadezh" Then
                                    prow.Item(5) = SpouseFormatter.GetFullNameCaseOne(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.fullname.tvorpadezh" Then
                                    prow.Item(5) = SpouseFormatter.GetFullNameCaseTwo(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.fullname.datpadezh" Then
                                    prow.Item(5) = SpouseFormatter.GetFullNameCaseThree(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.lastname.shortname" Then
                                    prow.Item(5) = SpouseFormatter.FormatShortName(fam)
                                End If

                                ' The dative short-name key is filled by
                                ' FormatSurnameWithInitials, not by FormatShortName, which the
                                ' plain short-name key uses.
                                If CStr(prow.Item(2)) = "spouse.lastname.shortname.datpadezh" Then
                                    prow.Item(5) = SpouseFormatter.FormatSurnameWithInitials(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.inn" Then
                                    prow.Item(5) = SpouseFormatter.GetInn(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.address_reg" Then
                                    prow.Item(5) = SpouseFormatter.GetFullAddress(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.passport.series" Then
                                    prow.Item(5) = SpouseFormatter.GetPassportSeries(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.passport.number" Then
                                    prow.Item(5) = SpouseFormatter.GetPassportNumber(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.passport.given" Then
                                    prow.Item(5) = SpouseFormatter.GetPassportIssuer(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.passport.given_code" Then
                                    prow.Item(5) = SpouseFormatter.GetPassportDivisionCode(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.passport.birthplace" Then
                                    prow.Item(5) = SpouseFormatter.GetBirthPlace(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.passport.birthdate" Then
                                    prow.Item(5) = SpouseFormatter.GetBirthDate(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.passport.full" Then
                                    prow.Item(5) = SpouseFormatter.FormatPassportDescription(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.marriage.date" Then
                                    prow.Item(5) = SpouseFormatter.GetMarriageCertDate(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.marriage.series" Then
                                    prow.Item(5) = SpouseFormatter.GetMarriageCertSerial(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.marriage.number" Then
                                    prow.Item(5) = SpouseFormatter.GetMarriageCertNumber(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.marriage.given" Then
                                    prow.Item(5) = SpouseFormatter.GetMarriageCertIssuer(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.marriage.full" Then
                                    prow.Item(5) = SpouseFormatter.FormatMarriageCertDescription(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.divorce.date" Then
                                    prow.Item(5) = SpouseFormatter.GetDivorceCertDate(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.divorce.series" Then
                                    prow.Item(5) = SpouseFormatter.GetDivorceCertSerial(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.divorce.number" Then
                                    prow.Item(5) = SpouseFormatter.GetDivorceCertNumber(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.divorce.given" Then
                                    prow.Item(5) = SpouseFormatter.GetDivorceCertIssuer(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.divorce.full" Then
                                    prow.Item(5) = SpouseFormatter.FormatDivorceCertDescription(fam)
                                End If
                                ' This key alone is matched and written through the typed
                                ' `dataname` and `value` accessors instead of column indexes.
                                If prow.dataname = "spouse.marriage.contract" Then
                                    prow.value = SpouseFormatter.FormatMarriageContract(fam)
                                End If
                                If CStr(prow.Item(2)) = "spouse.snils" Then
                                    prow.Item(5) = SpouseFormatter.GetSnils(fam)
                                End If
                            Next
                            ' The `spouse.info` row itself shows only the full name; all other
                            ' spouse details go into the cached Props rows above.
                            CType(ctlParamGrid.Grid.DataRows(binderIndex), Xceed.Grid.CellRow).Cells("value").Value = SpouseFormatter.FormatFullName(fam)
                        End If
                    End If
                    End Using
                ElseIf dataName = "data_from_request" Then
                    ' Request data fills several cached rows as well as this row's text, so it has
                    ' its own method.
                    FillRequestParams(binderIndex)
                Else
                    ' The generic editor receives the generation context, generator, ids, row
                    ' index, current cell text and the grid itself, so it can write its result
                    ' straight back into the grid.
                    Dim ctrls As New MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, binderIndex, CType(CType(ctlParamGrid.Grid.DataRows(binderIndex), Xceed.Grid.CellRow).Cells("value").Value, String), ctlParamGrid.Grid, False)
                    If ctrls.Dialog.ShowDialog(Me) = DialogResult.OK Then
                        ' After OK, the value-cell style is applied again to every row, not only
                        ' the edited one.
                        NotifyParamCellsChanged()
                        ' The dialog was given the grid, so the row count is checked again before
                        ' this row is read.
                        If ctlParamGrid.Grid.DataRows.Count > binderIndex Then
                            ' The null-conditional `?.` yields Nothing when the cell value is
                            ' empty, which matches no Case and leaves both flags unchanged.
                            Select Case CType(ctlParamGrid.Grid.DataRows(binderIndex), Xceed.Grid.CellRow).Cells("dataname").Value?.ToString()
                                Case "contact.email"
                                    ContactEmailSelected = True
                                ' Both postal-address variants set the same flag.
                                Case "contact.bank.postal_address", "contact.bank.postal_address.4"
                                    PostalAddressSelected = True
                            End Select
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens the request picker with `SelectedMailOut` as the starting value. `IsItemOfKindG`
        ''' is checked once and controls both statistics: the one sent on opening and the one sent
        ''' on OK.
        ''' </summary>
        Private Sub FillRequestParams(rowIndex As Integer)
            Using form As New RequestSelectForm(_procedureId, SelectedMailOut)
            Dim statsended As Boolean = IsItemOfKindG()

            If statsended Then
                SendStatistic(DMStatisticSections.FormActionProps_ХодатайствоОбИстребованииДоказательствУТретьихЛиц_ДанныеИзЗапроса_Выбрать)
            End If

            ' Cancel changes nothing. OK with no row selected resets the three request rows to
            ' placeholders (see Else below).
            If form.ShowDialog(Me) = DialogResult.OK Then
                If Not form._selectedRow Is Nothing Then

                    If statsended Then
                        SendStatistic(DMStatisticSections.ХодатайствоОбИстребованииДоказательствУТретьихЛиц_ДанныеИзЗапроса_OK)
                    End If

                    ' `MailOutChosen` and `SelectedMailOut` are updated only when a row was
                    ' actually picked.
                    MailOutChosen = True
                    SelectedMailOut = form._selectedRow
                    Dim str = "№ " & SelectedMailOut.mail_number
                    str = str & " " & SelectedMailOut.document_name
                    ' The placeholder stays when `send_date` is null. For example, mail number 12,
                    ' document name X and no send date give "№ 12 X от __.__.____".
                    Dim dateStr As String = "__.__.____"
                    If Not SelectedMailOut.Issend_dateNull Then
                        Dim dateVal As Date = SelectedMailOut.send_date
                        ' ToShortDateString formats the date using the current culture.
                        dateStr = dateVal.ToShortDateString
                    End If
                    str = str & " от " & dateStr
                    CType(ctlParamGrid.Grid.DataRows(rowIndex), Xceed.Grid.CellRow).Cells("value").Value = str
                    ' Fills three Props rows from the chosen request; rows with any other
                    ' `dataname` are left as they are.
                    For Each prow As InternalDS.PropsRow In _generationContext.paramCache.Props.Rows
                        If prow.dataname = "data_from_request.recipient" Then
                            ' The sender is kept as written if any entry in
                            ' RequestDescriptionBuilder.AutoInsurersUnionNames matches it through IsSenderMatch.
                            ' Otherwise it is converted to the dative case.
                            Dim resultOfCheck = App.Tuples.RequestDescriptionBuilder.AutoInsurersUnionNames.Any(AddressOf IsSenderMatch)

                            If resultOfCheck Then
                                prow.value = SelectedMailOut.sender
                            Else
                                prow.value = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(SelectedMailOut.sender, Padezh.Dative)
                            End If
                        End If
                        If prow.dataname = "data_from_request.request" Then
                            ' Uses the same `dateStr` as the grid text, so a missing send date
                            ' shows the same placeholder here.
                            prow.value = " от " & dateStr & " г."
                        End If
                        If prow.dataname = "data_from_request.requested_information" Then
                            ' Null when the manager procedure has no declaration date;
                            ' BuildInquiryText receives that null as is.
                            Dim mproIsDeclared As Nullable(Of Date) = Nothing

                            ' Loads the first manager procedure row for `_procedureId`. This
                            ' happens only when the requested-information row is met in the loop.
                            Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_procedureId).ManagerProcedure(0)
                            If Not managerProcedure.Isdeclaration_dateNull Then
                                mproIsDeclared = managerProcedure.declaration_date
                            End If

                            Dim requestSentByLegalEntity As Boolean = False
                            Dim cameToShare As Boolean = False
                            ' The two flags exclude each other. For a physical debtor, only
                            ' `requestSentByLegalEntity` can be set, and only when `ogrn` is
                            ' non-null with exactly 15 characters. Otherwise, only `cameToShare`
                            ' can be set, when the procedure type equals the
                            ' CompetitiveProceedingsNew id.
                            If Me.AMAState.IsPhysicalDeptor Then
                                Dim debtor = DeptorBO.GetById(Me.AMAState.DebtorID).Deptor(0)
                                If Not debtor.IsogrnNull AndAlso debtor.ogrn.Length = 15 Then
                                    requestSentByLegalEntity = True
                                End If
                            Else
                                If managerProcedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
                                    cameToShare = True
                                End If
                            End If

                            ' The request type is converted to Integer; the final text comes from
                            ' InquiryTextBuilder using the debtor kind and both flags.
                            prow.value = InquiryTextBuilder.BuildInquiryText(CInt(SelectedMailOut.type_request), mproIsDeclared, Me.AMAState.IsPhysicalDeptor, requestSentByLegalEntity, cameToShare)
                        End If
                    Next
                Else
                    ' OK without a selected row: the three request rows get underscore
                    ' placeholders. The grid cell, `MailOutChosen` and `SelectedMailOut` are left
                    ' unchanged.
                    For Each prow As InternalDS.PropsRow In _generationContext.paramCache.Props.Rows
                        If prow.dataname = "data_from_request.recipient" Then
                            prow.value = "___________________"
                        End If
                        If prow.dataname = "data_from_request.request" Then
                            prow.value = " от __.__.____ г."
                        End If
                        If prow.dataname = "data_from_request.requested_information" Then
                            prow.value = "_____________________________________________________________________"
                        End If
                    Next
                End If
            End If
            End Using
        End Sub

        ''' <summary>
        ''' Passes every data row's `value` cell to ApplyValueCellStyle with Nothing as the second
        ''' argument; nothing else in the cells is changed.
        ''' </summary>
        Private Sub NotifyParamCellsChanged()
            For Each gridrows As Xceed.Grid.DataRow In ctlParamGrid.Grid.DataRows
                ApplyValueCellStyle(CType(gridrows, Xceed.Grid.CellRow).Cells("value"), Nothing)
            Next
        End Sub

        ''' <summary>
        ''' Column 0 of the current archive row holds the archive id. When the procedure's license
        ''' state is not OK and the archived document's id is among the hidden form ids, the warning
        ''' state shows a message and still opens the document, while any other state shows the
        ''' read-only dialog and stops. Documents not in that set open in any license state.
        ''' </summary>
        Private Sub OpenArchiveDocument()
            With ctlArchiveGrid
                If .CurrentRowIndex >= 0 Then
                    Dim procedureState As ValidationState = LicenseManager3.GetProcedureState(_procedureId)
                    Dim archiveId As Guid = CType(.Item(.CurrentRowIndex, 0), Guid)
                    If procedureState <> ValidationState.OKState Then
                        Dim documentId As Guid = DocumentArchiveBO.GetByID(archiveId).DocumentArchive(0).document_id
                        If GetHiddenFormIds().Contains(documentId) Then
                            If procedureState = ValidationState.WarningState Then
                                Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
                            Else
                                ProcedureReadOnlyDialog.ShowOwned(Me)
                                Return
                            End If
                        End If
                    End If
                    ' The manager-name check gives a Boolean that is passed to OpenDocument
                    ' together with the trial flag.
                    Dim isTestManager As Boolean = CBool(IIf(ManagerBO.GetManagerName(_managerId, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False))
                    GenerationBO.OpenDocument(CType(.Item(.CurrentRowIndex, 0), Guid), Launcher.Host.IsTrial, isTestManager, False, "", FolderId)
                    Dim controller As MainController = CType(AMABaseController.Instance, MainController)
                    controller.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchive, Nothing)
                    ' Age buckets: 0–30 days, 31–180 days, over 180 days. For example, 45 days
                    ' goes to Less180Days. An age of 0 from a missing row or date falls into the
                    ' first bucket, as does a negative age.
                    Dim ageDays As Long = GetArchiveAgeDays(archiveId)
                    If ageDays <= 30 Then
                        controller.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchiveLess30Days, Nothing)
                    ElseIf ageDays > 30 AndAlso ageDays <= 180 Then
                        controller.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchiveLess180Days, Nothing)
                    Else
                        controller.DoSendStatisticToDatamart(DMStatisticSections.OpenDocumentFromArchiveMore180Days, Nothing)
                    End If
                End If
            End With
            ' This analytics action sits outside the row check, so it is also sent when no archive
            ' row is current.
            GoogleAnalytics.Instance().SendAction("Документы", "Архив документов", "Открыть документ из Архива документов")
        End Sub

        ''' <summary>
        '''     Возвращает разницу между датой создания документа в архиве и текущей датой (в днях)
        ''' </summary>
        ''' <returns>Разница в днях</returns>
        Private Function GetArchiveAgeDays(documentId As Guid) As Long
            ' Uses the grid's bound DocumentArchiveDS when there is one, searching it by
            ' `document_id`; otherwise it fetches by id through DocumentArchiveBO. Returns 0 when
            ' no row is found or `date_created` is null.
            Dim documentRow As DocumentArchiveDS.DocumentArchiveRow = Nothing
            Dim documentDs As DocumentArchiveDS = Nothing
            Dim cachedDs = TryCast(ctlArchiveGrid.DataSource, DocumentArchiveDS)

            If cachedDs IsNot Nothing Then
                documentRow = cachedDs.DocumentArchive.FirstOrDefault(Function(l) l.document_id = documentId)
            Else
                documentDs = DocumentArchiveBO.GetByID(documentId)

                If documentDs.DocumentArchive.Count > 0 Then
                    documentRow = documentDs.DocumentArchive(0)
                End If
            End If

            If documentRow IsNot Nothing AndAlso Not documentRow.Isdate_createdNull Then
                ' Only the date parts are compared, so calendar days are counted. For example,
                ' created yesterday at 23:00 and checked today at 01:00 gives 1. A creation date
                ' in the future gives a negative number.
                Return DateDiff(DateInterval.Day, documentRow.date_created.Date, DateTime.Now.Date)
            End If

            Return 0
        End Function

        Private Sub DeleteArchiveDocuments()
            Dim _actionBO As ActionDS
            _actionBO = ActionBO.GetById(_actionId)
            _actionBO.Action(0).manproc_id = _procedureId

            Dim operationAvailable As Boolean = True
            ' Outside ProPlus no permission check is made and deletion is always allowed; inside
            ' it the current user needs Delete rights for `_projectGroup`.
            If g_IsProPlus Then
                operationAvailable = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Delete)
            End If
            If Not operationAvailable Then
                Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())

                Return
            End If
            ' Nothing happens without a current row or if the user declines the confirmation.
            If (ctlArchiveGrid.CurrentRowIndex >= 0) Then
                If Alert.YesNo(Me, "Вы уверены, что хотите удалить документ(ы) из архива?") Then
                    ' Iterates over the rows of the bound DataTable. Every selected row, plus the
                    ' current row even if it is not selected, is deleted by the archive id in
                    ' column 0, and the grid is then reloaded once.
                    For i As Integer = 0 To CType(ctlArchiveGrid.DataSource, DataTable).Rows.Count - 1
                        If ctlArchiveGrid.IsSelected(i) OrElse i = ctlArchiveGrid.CurrentRowIndex Then
                            Dim document = CType(ctlArchiveGrid.Item(i, 0), Guid)
                            DocumentArchiveBO.Delete(document)
                        End If
                    Next
                    LoadArchive()
                End If
            End If
        End Sub

        Private Sub RenameArchiveDocument()
            Dim _actionBO As ActionDS
            _actionBO = ActionBO.GetById(_actionId)
            _actionBO.Action(0).manproc_id = _procedureId

            Dim operationAvailable As Boolean = True
            ' Renaming needs Update rights, checked only in ProPlus.
            If g_IsProPlus Then
                operationAvailable = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update)
            End If
            If Not operationAvailable Then
                Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())

                Return
            End If

            Dim grid = Me.ctlArchiveGrid
            If ctlArchiveGrid.CurrentRowIndex >= 0 Then
                ' Column 1 holds the document name shown as the prompt's default value.
                Dim oldName As String = grid.Item(grid.CurrentRowIndex, 1)
                Dim form As New FormPromptParam
                Dim str As String = FormPromptParam.Show(Me, "Название документа", oldName, False, Nothing, False)
                ' An empty result leaves the name unchanged; any other text renames the archive
                ' entry and reloads the grid.
                If str <> String.Empty Then
                    Dim document = CType(grid.Item(grid.CurrentRowIndex, 0), Guid)
                    DocumentArchiveBO.Rename(document, str)
                    LoadArchive()
                End If
            End If
        End Sub

        Private Sub CopyArchiveDocument()
            Dim operationAvailable As Boolean = True
            ' Copying needs Create rights, checked only in ProPlus.
            If g_IsProPlus Then
                operationAvailable = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Create)
            End If
            If Not operationAvailable Then
                Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())

                Return
            End If

            Dim grid = Me.ctlArchiveGrid
            ' Requires both a bound data source and a current row; otherwise nothing happens.
            If Not grid.DataSource Is Nothing Then
                If ctlArchiveGrid.CurrentRowIndex >= 0 Then
                    ' Columns used: 0 is the archive id, 1 the name, 4 the manager procedure id
                    ' (parsed from text) and 6 the source document id.
                    Dim document As Guid = CType(grid.Item(grid.CurrentRowIndex, 0), Guid)
                    Dim archivename As String = grid.Item(grid.CurrentRowIndex, 1)
                    Dim mproId As Guid = Util.ParseGuid(grid.Item(grid.CurrentRowIndex, 4).ToString)
                    Dim originalDocId As Guid = grid.Item(grid.CurrentRowIndex, 6)
                    Dim datasource = DocumentArchiveBO.GetByID(document)
                    ' Continues only when the archive record still exists; if it has been deleted
                    ' in the meantime, nothing is copied.
                    If datasource.DocumentArchive.Count > 0 Then
                        Dim docm As DocumentDS.DocumentRow = DocumentBO.GetById(originalDocId).Document(0)
                        Dim managerprocDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(mproId)
                        Dim managerprocRs As ManagerProcedureDS.ManagerProcedureRow = managerprocDs.ManagerProcedure(0)
                        ' The copy is treated as Excel when the source document's `extend` value
                        ' ends with "excel".
                        Dim isexcel As Boolean = docm.extend.EndsWith("excel")
                        ' The manager, procedure and debtor come from the manager procedure row.
                        ' The stored document content and the `zipped_data` value come from the
                        ' archive record, and the archive name is passed on as well.
                        GenerationBO.CopyAndOpen(managerprocRs.manager_id, managerprocRs.procedure_id, originalDocId,
                            managerprocRs.deptor_id, FolderId, datasource.DocumentArchive(0).document,
                            isexcel, archivename, datasource.DocumentArchive(0).zipped_data)
                    End If
                End If
            End If
        End Sub

#Region "CellEditors"

#End Region
    End Class
End Namespace
