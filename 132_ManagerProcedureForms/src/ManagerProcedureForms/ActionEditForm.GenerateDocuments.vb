' Generates the documents of an action step and saves the step's status. Each generation method
' either hands the work to a background service or, when the old archive-based flow is on, fills
' parameter rows itself and generates into the archive. When outgoing mail is requested, that flow
' registers the mail, regenerates the document with the mail number filled in, and links the mail
' record to the new document. Both methods share the form's generation context, whose parameter
' cache and id lists are changed in place, so values written before a generation call decide what
' that call renders. Form load builds the step and its document list before the caller's callback
' runs, and OK saves status changes after confirmation.
Namespace ManagerProcedureForms
    Partial Public Class ActionEditForm
        Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Generates one document covering all given contacts. In the archive flow with mail-out
        ''' checked it generates twice: the first archive entry is registered as outgoing mail, then
        ''' deleted and regenerated with the assigned number in the mail_out parameter, and the mail
        ''' record is pointed at the second archive id.
        ''' </summary>
        Private Sub GenerateDocuments(
            documentId As System.Guid,
            contactIds As ArrayList,
            documentDate As Date,
            paramFolders As ArrayList,
            additionalIds As ArrayList,
            Optional extraText As String = ""
            )
            ' When the old archive flow is off, the background service does the whole job and the
            ' method returns here; the archive grid is refreshed only if documents are still saved
            ' to the archive.
            If Not OBVEVO.Common.Settings.Instance.OldDocumentGenerationWithDocumentArchive Then
                Call BackgroundTasks.DocumentGenerationService.GenerateAndOpenMoreInSingleDocument(
                    _generationContext,
                    _generator,
                    _actionId,
                    _internalData,
                    _tracker,
                    ContinueReason,
                    ContinueCustomText,
                    ContinueReasonText,
                    cbCopyFile.Checked,
                    cbMailOut.Checked,
                    Me.IsRecepientCourt,
                    documentId,
                    contactIds,
                    documentDate,
                    paramFolders,
                    additionalIds,
                    extraText,
                    Me.cbAddManagerSign.Checked,
                    Me
                    )

                If OBVEVO.Common.Settings.Instance.SaveDocumentInDocumentArchive Then LoadArchive()

                Exit Sub
            End If

            ' ds is reused in turn for the document-props row, the continue-reason row and each
            ' cached parameter row.
            Dim ds As OBVEVO.Data.InternalDS.PropsRow

            ' The document-props row, when found, receives text describing the selected
            ' recipients, built from the form's recipient list.
            ds = Me.FindDocumentProps(
            paramFolders)
            If Not ds Is Nothing Then
                ds.value = RecipientsBuilder.GetSelectionText(_procedureId, documentId, _generator.GetDocumentExtend, Me.GetRecipients())
            End If

            ' The continue-reason row gets text built from the procedure type and the chosen
            ' reason, with parts joined by a comma and a space.
            ds = Me.FindContinueReasonProps(Nothing)
            If Not ds Is Nothing Then
                ds.value = GARTARO.Data.CS.ProcedureContinueReason.ProcedureContinueReasonHelper.GetTextByContinueReason(
                    OBVEVO.Data.DBCommon.GetProcedureType(_procedureId2, Nothing), ContinueReason, ContinueCustomText, ", ")
            End If

            ' A creditor.demandedsum parameter still holding the selection prompt text would be
            ' rendered as that text, so it is set to "0"; every other data name is left unchanged.
            For Each ds In _generationContext.paramCache.Props

                Dim sn As String = ds.dataname
                Select Case sn
                    Case "creditor.demandedsum"

                        If ds.value = "Выбрать…" Then
                            ds.value = "0"
                        End If

                End Select
            Next

            ' Facsimile parameters are applied before generating, so the manager-sign checkbox
            ' already affects the first render.
            Me.ApplyFacsimileParams(Me.cbAddManagerSign.Checked, paramFolders)

            ' sId holds the archive id of the generated document; it is replaced if the document
            ' is regenerated with a mail number below.
            Dim sId As Guid = OBVEVO.Reports.BO.GenerationBO.GenerateMoreInSingleDocument(
                _procedureId,
                _managerId,
                _procedureId2,
                _actionId,
                documentId,
                contactIds,
                ContextId,
                additionalIds,
                documentDate,
                paramFolders,
                cbCopyFile.Checked,
                FolderId,
                extraText
                )
            ' Row 0 of the archive grid is selected and registered below, so the grid has to be
            ' reloaded first to contain the new entry.
            LoadArchive()

            If cbMailOut.Checked Then
                ctlArchiveGrid.Select(0)
                Dim result As MailOutResult = Me.RegisterSelectedDocuments()

                ' Registration counts only when a real number came back (neither the underscore
                ' placeholder nor Nothing) and the mail id is not empty; otherwise the first
                ' document is simply opened.
                If result IsNot Nothing AndAlso (result.MailNumber <> "________________" And result.MailNumber <> Nothing) AndAlso result.MailId <> System.Guid.Empty Then
                    Dim hash As New System.Collections.Generic.Dictionary(Of String, String)
                    hash.Add("mail_out", result.MailNumber)
                    Dim firstProp As ArrayList = New ArrayList()
                    ' ApplyFolderValues takes a list of folders, so the whole parameter cache is
                    ' wrapped as a single folder to receive the mail_out value.
                    firstProp.Add(_generationContext.paramCache.Props)
                    Me.ApplyFolderValues(hash, firstProp)

                    ' The unnumbered archive entry is deleted before regenerating, so only the
                    ' numbered copy stays in the archive.
                    OBVEVO.Data.BO.DocumentArchiveBO.Delete(sId)
                    sId = OBVEVO.Reports.BO.GenerationBO.GenerateMoreInSingleDocument(
                        _procedureId,
                        _managerId,
                        _procedureId2,
                        _actionId,
                        documentId,
                        contactIds,
                        ContextId,
                        additionalIds,
                        documentDate,
                        paramFolders,
                        cbCopyFile.Checked,
                        FolderId,
                        extraText
                        )

                    ' The mail type comes from the document row: a null column leaves DocMailType
                    ' at 0, and a stored 0 is mapped to DocumentMail.
                    Dim DocMailType As Integer = 0
                    ' Expects GetById to return at least one row for documentId, since Document(0)
                    ' is read directly.
                    Dim docDs As OBVEVO.Data.DocumentDS = OBVEVO.Data.BO.DocumentBO.GetById(documentId)
                    Dim docRow As OBVEVO.Data.DocumentDS.DocumentRow = docDs.Document(0)
                    If Not docRow.Ismail_typeNull() Then
                        DocMailType = CInt(docRow.mail_type)
                        If DocMailType = 0 Then DocMailType = OBVEVO.Data.DBCommon.MailType.DocumentMail
                    End If

                    ' Each mail kind lives in its own table. The matching record gets
                    ' original_document_id set to the regenerated archive id, which ties the
                    ' register entry to the numbered document.
                    Select Case DocMailType
                        Case OBVEVO.Data.DBCommon.MailType.OrderMail
                            Dim mailDs As OBVEVO.Data.MailOrderDS = OBVEVO.Data.BO.MailOrderBO.GetById(result.MailId)
                            Dim mailRow As OBVEVO.Data.MailOrderDS.MailOrderRow = mailDs.MailOrder.FindBymail_id(result.MailId)
                            Dim mailTable As OBVEVO.Data.MailOrderDS.MailOrderDataTable = mailDs.MailOrder
                            Call OBVEVO.Data.DBCommon.SetDbValue(
                                mailRow,
                                "original_document_id",
                                OBVEVO.Common.Util.FormatGuid(sId),
                                OBVEVO.Data.DBCommon.DBTypeEnum.Guid
                                )
                            Call OBVEVO.Data.BO.MailOrderBO.Update(mailDs)

                        Case OBVEVO.Data.DBCommon.MailType.DocumentMail

                            Dim mailDs As OBVEVO.Data.MailOutDS = OBVEVO.Data.BO.MailOutBO.GetById(result.MailId)
                            Dim mailRow As OBVEVO.Data.MailOutDS.MailOutRow = mailDs.MailOut.FindBymail_id(result.MailId)
                            Dim mailTable As OBVEVO.Data.MailOutDS.MailOutDataTable = mailDs.MailOut
                            Call OBVEVO.Data.DBCommon.SetDbValue(
                                mailRow,
                                "original_document_id",
                                OBVEVO.Common.Util.FormatGuid(sId),
                                OBVEVO.Data.DBCommon.DBTypeEnum.Guid
                                )

                            Call OBVEVO.Data.BO.MailOutBO.Update(mailDs, Nothing, Nothing)

                        Case OBVEVO.Data.DBCommon.MailType.OtherDocument
                            Dim mailDs As OBVEVO.Data.MailOtherDS = OBVEVO.Data.BO.MailOtherBO.GetById(result.MailId)
                            Dim mailRow As OBVEVO.Data.MailOtherDS.MailOtherRow = mailDs.MailOther.FindBymail_id(result.MailId)
                            Dim mailTable As OBVEVO.Data.MailOtherDS.MailOtherDataTable = mailDs.MailOther
                            Call OBVEVO.Data.DBCommon.SetDbValue(
                                mailRow,
                                "original_document_id",
                                OBVEVO.Common.Util.FormatGuid(sId),
                                OBVEVO.Data.DBCommon.DBTypeEnum.Guid
                                )

                            Call OBVEVO.Data.BO.MailOtherBO.Update(mailDs)
                    End Select


                    ' The mail_out parameter is put back to the blank underscore value, so later
                    ' generations from this form do not carry this number.
                    hash("mail_out") = "________________"

                    Me.ApplyFolderValues(hash, firstProp)
                End If
            End If

            ' Opens the final document. The third argument is True only when the manager's name
            ' equals one fixed name string.
            Call OBVEVO.Reports.BO.GenerationBO.OpenDocument(
                sId, Launcher.Host.IsTrial, IIf(
                OBVEVO.Data.BO.ManagerBO.GetManagerName(_managerId, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False), False, "", FolderId)

            LoadArchive()

        End Sub


        ''' <summary>
        ''' Generates one document per contact, or a single package when inOnePackage is set.
        ''' Generated ids and contacts are matched by position: nIndex pairs each archive id with
        ''' contactIds(nIndex) and with an address id taken from the debtor list, the US list, or
        ''' the member and contact lists.
        ''' </summary>
        Private Sub GenerateDocumentsWithOptions(
            documentId As System.Guid,
            documentDate As Date,
            contactIds As ArrayList,
            paramFolders As ArrayList,
            Optional ByVal useDebtorIds As Boolean = False,
            Optional ByVal useUsIds As Boolean = False,
            Optional ByVal withMemberInfo As Boolean = False,
            Optional inOnePackage As Boolean = False
            )

            ' contactIds must hold only strings, because ArrayList.ToArray(Type) throws
            ' InvalidCastException when an element cannot be cast.
            If Not OBVEVO.Common.Settings.Instance.OldDocumentGenerationWithDocumentArchive Then
                Call BackgroundTasks.DocumentGenerationService.GenerateAndOpenContactDocuments(
                    _generationContext,
                    _generator,
                    _procedureId,
                    _actionId,
                    cbAddManagerSign.Checked,
                    cbCopyFile.Checked,
                    cbMailOut.Checked,
                    _internalData,
                    _tracker,
                    IsRecepientCourt,
                    documentId,
                    CType(contactIds.ToArray(GetType(String)), String()),
                    paramFolders,
                    useDebtorIds,
                    useUsIds,
                    withMemberInfo,
                    inOnePackage,
                    Me
                    )

                If OBVEVO.Common.Settings.Instance.SaveDocumentInDocumentArchive Then LoadArchive()

                Exit Sub
            End If

            Dim ds As OBVEVO.Data.InternalDS.PropsRow

            ds = Me.FindDocumentProps(
            paramFolders)
            If Not ds Is Nothing Then
                ds.value = RecipientsBuilder.GetSelectionText(_procedureId, documentId, _generator.GetDocumentExtend, Me.GetRecipients())
            End If
            Me.ApplyFacsimileParams(Me.cbAddManagerSign.Checked, paramFolders)

            ' Resulting blnCopy for the two checkboxes: copy plus mail-out gives False, copy only
            ' gives True, mail-out only gives False, and neither gives True.
            Dim blnCopy As Boolean = cbCopyFile.Checked
            If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                blnCopy = False
            End If
            If Not cbCopyFile.Checked AndAlso Not cbMailOut.Checked Then blnCopy = True

            ' Package mode suppresses mail-out for generation and forces blnCopy to True, whatever
            ' the checkboxes say.
            Dim blnMailOut As Boolean = CType(IIf(inOnePackage, False, cbMailOut.Checked), Boolean)
            If inOnePackage Then blnCopy = True

            ' sIds stays empty in package mode; that mode skips the registration loop and
            ' generates once at the end instead.
            Dim sIds As New List(Of Guid)
            If Not inOnePackage Then
                ' Returns the archive ids of the generated documents, which the registration loop
                ' below walks in step with contactIds.
                sIds =
                    OBVEVO.Reports.BO.GenerationBO.GenerateDocumentForListContact(
                        _procedureId,
                        _managerId,
                        _procedureId2,
                        _actionId,
                        documentId,
                        ContextId,
                        _generator,
                        documentDate,
                        contactIds,
                        paramFolders,
                        cbCopyFile.Checked,
                        FolderId,
                        OBVEVO.Common.Settings.Instance.ASomeContactInPackage,
                        Not blnMailOut,
                        (contactIds.Count - 1), blnCopy)

            End If


            LoadArchive()

            Dim nIndex As Integer = 0 'счетчик для правильной привязки адреса
            ' A one-element list whose single slot is overwritten each pass, so one contact's
            ' document can be regenerated on its own.
            Dim arSubList As New ArrayList(1)
            arSubList.Add(String.Empty)
            Dim blnIsSDIPs As Boolean = False 'проверка на ИП, чтобы различать одинаковых должников (должник - ИП)

            If Not inOnePackage Then

                If cbMailOut.Checked Then
                    ' Registration happens only after the user confirms; if the user declines, the
                    ' generated documents stay in the archive unregistered.
                    If OBVEVO.Common.Alert.YesNo(Me, "Перенести выбранные документы в реестр исходящей корреспонденции?") Then
                        Dim listContact As New System.Collections.Generic.List(Of Dictionary(Of String, String))
                        Dim sCourtName As String = String.Empty
                        Dim nCourtAddr As String = String.Empty
                        ' packageMails records (contact position, mail id) pairs so that, when
                        ' several contacts share a package, the mail records can be linked to the
                        ' package documents once those exist.
                        Dim packageMails As New List(Of KeyValuePair(Of Integer, Guid))
                        Dim packageMailType As Integer = 0

                        For Each Id As System.Guid In sIds
                            Dim aId As Guid
                            If useDebtorIds Then
                                aId = _generationContext.arDIds(nIndex)
                            ElseIf useUsIds Then
                                aId = _generationContext.arUSIds(nIndex)
                            Else
                                ' Member entries in arCCIds come first: while nIndex is inside
                                ' them, the member info supplies the id, name and address. Later
                                ' positions index arCIds offset by the member count, so with 2
                                ' members nIndex 3 reads arCIds(1). Once that switch happens with
                                ' both lists non-empty, blnIsSDIPs stays True and member info is
                                ' off for the rest of the loop.
                                If nIndex < _generationContext.arCCIds.Count AndAlso blnIsSDIPs = False Then
                                    Dim Resp As OBVEVO.Domain.CreditorMeetings.Document.PrintMemberInfo = _generationContext.arCCIds(nIndex)
                                    aId = Resp.Id
                                    sCourtName = Resp.FullName
                                    nCourtAddr = Resp.Address
                                    withMemberInfo = True
                                Else
                                    If _generationContext.arCCIds.Count > 0 AndAlso _generationContext.arCIds.Count > 0 Then
                                        blnIsSDIPs = True
                                        withMemberInfo = False
                                    End If
                                    aId = _generationContext.arCIds.Item(nIndex - _generationContext.arCCIds.Count)
                                End If
                            End If
                            ' The contact is copied before nIndex advances, so nIndex - 1 below
                            ' always refers to the current contact.
                            arSubList(0) = contactIds(nIndex)
                            nIndex += 1

                            Call ctlArchiveGrid.Select(0)

                            Dim aOneDocIntoPack As Boolean = False
                            ' aOneDocIntoPack is True only when exactly one contact was given.
                            If contactIds.Count = 1 Then aOneDocIntoPack = True

                            If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                                blnCopy = False
                            End If

                            ' Registers the archive entry Id as mail for the address aId; member
                            ' name and address are passed along and take effect only when
                            ' withMemberInfo is set.
                            Dim result As MailOutResult = Me.RegisterArchiveDocuments(aId, Id, useDebtorIds, aOneDocIntoPack, withMemberInfo, sCourtName, nCourtAddr)

                            If result IsNot Nothing AndAlso (result.MailNumber <> "________________" And result.MailNumber <> Nothing) AndAlso result.MailId <> System.Guid.Empty Then
                                Dim hash2 As New System.Collections.Generic.Dictionary(Of String, String)
                                hash2.Add("mail_out", result.MailNumber)

                                ' When several contacts share a package, each number is collected
                                ' to be applied to all contacts after the loop; otherwise the
                                ' number is applied now and this contact's document is regenerated
                                ' alone.
                                If OBVEVO.Common.Settings.Instance.ASomeContactInPackage Then listContact.Add(hash2)

                                Call Me.ApplyFolderValues(hash2, paramFolders)
                                ' The unnumbered entry for this contact is removed from the
                                ' archive before any regeneration.
                                OBVEVO.Data.BO.DocumentArchiveBO.Delete(Id)
                                If OBVEVO.Common.Settings.Instance.ASomeContactInPackage = False Then


                                    ' Regenerates only the current contact (arSubList, position
                                    ' nIndex - 1) with the number in place. The first returned id
                                    ' replaces Id and is the one linked to the mail record.
                                    Id = OBVEVO.Reports.BO.GenerationBO.GenerateDocumentForListContact(
                                        _procedureId,
                                        _managerId,
                                        _procedureId2,
                                        _actionId,
                                        documentId,
                                        ContextId,
                                        _generator,
                                        documentDate,
                                        arSubList,
                                        paramFolders,
                                        cbCopyFile.Checked,
                                        FolderId,
                                        OBVEVO.Common.Settings.Instance.ASomeContactInPackage,
                                        True,
                                        nIndex - 1,
                                        True)(0)


                                End If

                                ' Same mail-type resolution as in GenerateDocuments: a null column
                                ' leaves 0, and a stored 0 becomes DocumentMail.
                                Dim DocMailType As Integer = 0
                                Dim docDs As OBVEVO.Data.DocumentDS = OBVEVO.Data.BO.DocumentBO.GetById(documentId)
                                Dim docRow As OBVEVO.Data.DocumentDS.DocumentRow = docDs.Document(0)
                                If Not docRow.Ismail_typeNull() Then
                                    DocMailType = CInt(docRow.mail_type)
                                    If DocMailType = 0 Then DocMailType = OBVEVO.Data.DBCommon.MailType.DocumentMail
                                End If

                                ' In package mode Id is still the per-contact entry deleted above;
                                ' after the loop the link is written again with the package
                                ' document id when one is returned.
                                Select Case DocMailType

                                    Case OBVEVO.Data.DBCommon.MailType.OrderMail
                                        Dim mailDs As OBVEVO.Data.MailOrderDS = OBVEVO.Data.BO.MailOrderBO.GetById(result.MailId)
                                        Dim mailRow As OBVEVO.Data.MailOrderDS.MailOrderRow = mailDs.MailOrder.FindBymail_id(result.MailId)
                                        Dim mailTable As OBVEVO.Data.MailOrderDS.MailOrderDataTable = mailDs.MailOrder
                                        Call OBVEVO.Data.DBCommon.SetDbValue(
                                            mailRow,
                                            "original_document_id",
                                            OBVEVO.Common.Util.FormatGuid(Id),
                                            OBVEVO.Data.DBCommon.DBTypeEnum.Guid
                                            )
                                        Call OBVEVO.Data.BO.MailOrderBO.Update(mailDs)

                                    Case OBVEVO.Data.DBCommon.MailType.DocumentMail
                                        Dim mailDs As OBVEVO.Data.MailOutDS = OBVEVO.Data.BO.MailOutBO.GetById(result.MailId)
                                        Dim mailRow As OBVEVO.Data.MailOutDS.MailOutRow = mailDs.MailOut.FindBymail_id(result.MailId)
                                        Dim mailTable As OBVEVO.Data.MailOutDS.MailOutDataTable = mailDs.MailOut
                                        Call OBVEVO.Data.DBCommon.SetDbValue(
                                            mailRow,
                                            "original_document_id",
                                            OBVEVO.Common.Util.FormatGuid(Id),
                                            OBVEVO.Data.DBCommon.DBTypeEnum.Guid
                                            )

                                        Call OBVEVO.Data.BO.MailOutBO.Update(mailDs, Nothing, Nothing)
                                    Case OBVEVO.Data.DBCommon.MailType.OtherDocument

                                        Dim mailDs As OBVEVO.Data.MailOtherDS = OBVEVO.Data.BO.MailOtherBO.GetById(result.MailId)
                                        Dim mailRow As OBVEVO.Data.MailOtherDS.MailOtherRow = mailDs.MailOther.FindBymail_id(result.MailId)
                                        Dim mailTable As OBVEVO.Data.MailOtherDS.MailOtherDataTable = mailDs.MailOther
                                        Call OBVEVO.Data.DBCommon.SetDbValue(
                                            mailRow,
                                            "original_document_id",
                                            OBVEVO.Common.Util.FormatGuid(Id),
                                            OBVEVO.Data.DBCommon.DBTypeEnum.Guid
                                            )

                                        Call OBVEVO.Data.BO.MailOtherBO.Update(mailDs)
                                End Select

                                ' Stores the contact position with its mail id. packageMailType
                                ' keeps the last type seen, and every package link after the loop
                                ' uses that one type.
                                If OBVEVO.Common.Settings.Instance.ASomeContactInPackage Then
                                    packageMails.Add(New KeyValuePair(Of Integer, Guid)(nIndex - 1, result.MailId))
                                    packageMailType = DocMailType
                                End If

                                ' Outside package mode the number is reset to the blank value, so
                                ' the next contact starts without it.
                                If OBVEVO.Common.Settings.Instance.ASomeContactInPackage = False Then
                                    hash2("mail_out") = "________________"

                                    Me.ApplyFolderValues(hash2, paramFolders)
                                End If

                            End If

                        Next
                        ' After the loop all collected numbers are applied together and the
                        ' package is generated once for all contacts; the package id at position k
                        ' is linked to the mail registered for contact k.
                        If OBVEVO.Common.Settings.Instance.ASomeContactInPackage Then
                            Me.ApplyFolderValues(listContact, paramFolders)
                            Dim packageIds As List(Of Guid) = OBVEVO.Reports.BO.GenerationBO.GenerateDocumentForListContact(
                                _procedureId,
                                _managerId,
                                _procedureId2,
                                _actionId,
                                documentId,
                                ContextId,
                                _generator,
                                documentDate,
                                contactIds,
                                paramFolders,
                                cbCopyFile.Checked,
                                FolderId,
                                OBVEVO.Common.Settings.Instance.ASomeContactInPackage,
                                True,
                                0,
                                True
                                )

                            ' With cbCopyFile the package is not archived and no ids come back.
                            For Each pm As KeyValuePair(Of Integer, Guid) In packageMails
                                ' Positions with no matching package id keep the link that was set
                                ' inside the loop.
                                If pm.Key < packageIds.Count Then Me.SetOriginalDocumentId(packageMailType, pm.Value, packageIds(pm.Key))
                            Next

                        End If
                    End If
                End If

            ElseIf cbMailOut.Checked Then
                ' Package mode with mail-out registers no archive entries. Instead, after
                ' confirmation, one mail-out record is created per recipient. These arrays give
                ' GetNumEnding the word forms that match the count in the prompt.
                Dim sN() As String = {"запись", "записи", "записей"}
                Dim sB() As String = {"будет добавлена", "будет добавлено", "будет добавлено"}
                Dim builder As New System.Text.StringBuilder
                Dim arContacts() As OBVEVO.RecipientsSerialization.RecipientsModel = GetRecipients()
                Dim nCountOfContact As Integer = arContacts.Length
                ' The next mail number is read before asking, both to show it in the
                ' single-recipient prompt and to write it into the parameters.
                Dim nextMailNumber As String = OBVEVO.Data.BO.MailOutBO.GetNextMailNumber(_procedureId, Nothing)
                If arContacts.Length > 1 Then
                    builder.AppendFormat("В реестр исходящей корреспонденции {0} {1}", OBVEVO.Common.StringUtils.GetNumEnding(nCountOfContact, sB), nCountOfContact)
                    builder.AppendFormat(vbNewLine & "{0}. Продолжить?", OBVEVO.Common.StringUtils.GetNumEnding(nCountOfContact, sN))
                ElseIf arContacts.Length = 1 Then
                    builder.AppendFormat("В реестр исходящей корреспонденции {0} {1}", OBVEVO.Common.StringUtils.GetNumEnding(nCountOfContact, sB), nCountOfContact)
                    builder.AppendFormat(vbNewLine & "{0} под номером {1}. Продолжить?", OBVEVO.Common.StringUtils.GetNumEnding(nCountOfContact, sN), nextMailNumber)
                End If

                ' With no recipients the builder stays empty, so nothing is asked and nothing is
                ' registered.
                If arContacts.Length > 0 AndAlso OBVEVO.Common.Alert.OkCancel(Me, builder.ToString) Then
                    Dim hash2 As New System.Collections.Generic.Dictionary(Of String, String)
                    hash2.Add("mail_out", nextMailNumber)
                    Call Me.ApplyFolderValues(hash2, paramFolders)
                    ' The mail records take their name and document id from ItemId's document row,
                    ' not from documentId.
                    Dim docDs As OBVEVO.Data.DocumentDS = OBVEVO.Data.BO.DocumentBO.GetById(ItemId)
                    _tracker.CreateRecipientMailOuts(arContacts, False, False, docDs.Document(0).name, PartyKind.Debtor, App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, Nothing, docDs.Document(0).document_id)
                End If
            End If

            ' The package is generated after the mail-out parameters were applied above, so a
            ' confirmed number appears in the package document.
            If inOnePackage Then
                OBVEVO.Reports.BO.GenerationBO.GenerateDocumentForListContact(
                    _procedureId,
                    _managerId,
                    _procedureId2,
                    _actionId,
                    documentId,
                    ContextId,
                    _generator,
                    documentDate,
                    contactIds,
                    paramFolders,
                    cbCopyFile.Checked,
                    FolderId,
                    OBVEVO.Common.Settings.Instance.ASomeContactInPackage,
                    Not blnMailOut,
                    (contactIds.Count - 1), blnCopy)
            End If

            LoadArchive()

        End Sub

        ''' <summary>
        ''' Writes docId into original_document_id of the given mail record, choosing the table by
        ''' mail type; a type matching none of the three cases changes nothing.
        ''' </summary>
        Private Sub SetOriginalDocumentId(docMailType As Integer, mailId As Guid, docId As Guid)
            Select Case docMailType
                Case OBVEVO.Data.DBCommon.MailType.OrderMail
                    Dim mailDs As OBVEVO.Data.MailOrderDS = OBVEVO.Data.BO.MailOrderBO.GetById(mailId)
                    Call OBVEVO.Data.DBCommon.SetDbValue(mailDs.MailOrder.FindBymail_id(mailId), "original_document_id", OBVEVO.Common.Util.FormatGuid(docId), OBVEVO.Data.DBCommon.DBTypeEnum.Guid)
                    Call OBVEVO.Data.BO.MailOrderBO.Update(mailDs)
                Case OBVEVO.Data.DBCommon.MailType.DocumentMail
                    Dim mailDs As OBVEVO.Data.MailOutDS = OBVEVO.Data.BO.MailOutBO.GetById(mailId)
                    Call OBVEVO.Data.DBCommon.SetDbValue(mailDs.MailOut.FindBymail_id(mailId), "original_document_id", OBVEVO.Common.Util.FormatGuid(docId), OBVEVO.Data.DBCommon.DBTypeEnum.Guid)
                    Call OBVEVO.Data.BO.MailOutBO.Update(mailDs, Nothing, Nothing)
                Case OBVEVO.Data.DBCommon.MailType.OtherDocument
                    Dim mailDs As OBVEVO.Data.MailOtherDS = OBVEVO.Data.BO.MailOtherBO.GetById(mailId)
                    Call OBVEVO.Data.DBCommon.SetDbValue(mailDs.MailOther.FindBymail_id(mailId), "original_document_id", OBVEVO.Common.Util.FormatGuid(docId), OBVEVO.Data.DBCommon.DBTypeEnum.Guid)
                    Call OBVEVO.Data.BO.MailOtherBO.Update(mailDs)
            End Select
        End Sub

        ''' <summary>
        ''' Setting DialogResult to None keeps the form open when saving is declined or throws;
        ''' otherwise the result already set stays in place.
        ''' </summary>
        Private Sub OnOkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
            Try
                If Not Me.ConfirmAndSave(False) Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                End If

            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex, Nothing)
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            End Try
        End Sub

        ''' <summary>
        ''' Loads the step, shows its documents with the caller's document chosen and loads that
        ''' document's parameters; the caller's callback then fills them, before anything is generated.
        ''' </summary>
        Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            LoadAction()
            ' State is initialised from the document items filled by LoadAction, so LoadAction
            ' must run first.
            State.Init(_documentItems, ItemId)
            ehDocs.Child = State
            ' Every change of the current document reloads the parameter grid for that document.
            AddHandler State.State.OnChangeCurrentItem, AddressOf ReloadParamGrid
            _sorter = New DocumentGridView(ctlParamGrid.Grid)
            _uiController = New DocumentGridController(_sorter, AddressOf EditSelectedParam)
            _gridSettings = OBVEVO.Common.CS.UI.Helpers.GridHelper.FillGridSettings(New OBVEVO.Common.CS.USettings.GridSettings("DocumentParams", "", "", True), _sorter.DefaultColumns)
            ReloadParamGrid()
            ' The callback runs last, after the grid holds the parameters, and is skipped when
            ' none was given.
            _onCompleted?.Invoke(Me)
        End Sub

        Private Sub LoadAction()
            ' _doneManuallySet is True for the whole load and is reset only at the end.
            _doneManuallySet = True
            Me.Cursor = Cursors.WaitCursor
            _actionData = OBVEVO.Data.BO.ActionBO.GetById(_actionId)
            _viewActionData = OBVEVO.Data.BO.ViewMngProcActionBO.GetOneById(_managerId, _procedureId2, ContextId, _actionId)
            LoadDocumentItems()
            ' _isLoaded is set before the archive, the view binding and validation run.
            _isLoaded = True

            LoadArchive()
            BindActionView()
            ValidateInputs()

            Me.Cursor = Cursors.Default
            _doneManuallySet = False
        End Sub

        ''' <summary>
        ''' Lists only Confirm, Request, DocumentOnBuilding and GroupLetter documents. A document
        ''' whose first group row belongs to the building groups is hidden unless IsBuilder is set,
        ''' and documents with no group row are always listed.
        ''' </summary>
        Private Sub LoadDocumentItems()
            _documentItems.Clear()
            Dim dsDocList As OBVEVO.Data.DocumentDS = OBVEVO.Data.BO.DocumentBO.GetDocListByAction(_procedureId2, _actionId)
            Dim dsDocGroupValues As OBVEVO.Data.DocumentGroupValuesDS = OBVEVO.Data.BO.DocumentGroupValuesBO.GetAll()
            For Each docRow As OBVEVO.Data.DocumentDS.DocumentRow In dsDocList.Document
                If docRow.type = OBVEVO.Data.DBCommon.DocumentType.Confirm OrElse docRow.type = OBVEVO.Data.DBCommon.DocumentType.Request OrElse docRow.type = OBVEVO.Data.DBCommon.DocumentType.DocumentOnBuilding OrElse docRow.type = OBVEVO.Data.DBCommon.DocumentType.GroupLetter Then
                    Dim drDocumentGroupValues As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow = dsDocGroupValues.DocumentGroupValues.FirstOrDefault(Function(x) x.document_id = docRow.document_id)
                    If (drDocumentGroupValues Is Nothing OrElse IsBuilder OrElse Not OBVEVO.Data.BO.DocumentGroupBO.DocumentsOnBuildings.Contains(drDocumentGroupValues.documentgroup_id)) Then
                        _documentItems.Add(New DocumentComboBoxItem(docRow.document_id, docRow.name, CType(docRow.type, OBVEVO.Data.DBCommon.DocumentType)))
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns False only when there are changes and the user cancels the prompt; returns True
        ''' when nothing changed or after saving. With blnSuccessMessage True the prompt is skipped.
        ''' </summary>
        Private Function ConfirmAndSave(
            blnSuccessMessage As Boolean
            ) As Boolean
            ' A change means any of these: the done flag differs, done is checked with
            ' _doneChanged set, the deadline was modified, the hidden flag differs, or the
            ' description changed.
            If _isDone <> chkDone.Checked OrElse (chkDone.Checked AndAlso _doneChanged) OrElse _deadlineModified2 OrElse
                _isEditing <> chkHided.Checked OrElse _descriptionChanged Then
                If Not (blnSuccessMessage OrElse OBVEVO.Common.Alert.OkCancel(Me, "Информация по мероприятию была изменена. Сохранить изменения?")) Then
                    Return False
                End If
            Else
                Return True
            End If

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            Try
                If _isDone <> chkDone.Checked OrElse _deadlineModified2 OrElse _doneChanged OrElse _deadlineModified2 OrElse
                    _isEditing <> chkHided.Checked OrElse _descriptionChanged Then
                    Dim dsActionStatus As OBVEVO.Data.ActionStatusDS = OBVEVO.Data.BO.ActionStatusBO.GetByID(_procedureId, _actionId, Nothing)
                    ' Expects an existing status row for this procedure and action.
                    Dim drActionStatus As OBVEVO.Data.ActionStatusDS.ActionStatusRow = dsActionStatus.ActionStatus(0)
                    drActionStatus.done_action = chkDone.Checked
                    drActionStatus.is_hided = chkHided.Checked

                    ' The done date is parsed from its text box only when the action is marked
                    ' done; otherwise it is cleared.
                    If drActionStatus.done_action Then
                        OBVEVO.Data.DBCommon.SetDbValue(
                            drActionStatus,
                            "done_date",
                            txtDate_Done.Text,
                            OBVEVO.Data.DBCommon.DBTypeEnum.DateTime)
                    Else
                        drActionStatus.Setdone_dateNull()
                    End If

                    ' An empty report is stored as null rather than as an empty string.
                    If Not String.IsNullOrEmpty(txtActionReport.Text) Then
                        drActionStatus.document_body = txtActionReport.Text
                    Else
                        drActionStatus.Setdocument_bodyNull()
                    End If
                    ' deadline_modified is written only when the action has a deadline kind other
                    ' than NotSet.
                    If _viewActionRow.a_deadline <> OBVEVO.Data.DBCommon.AppointmentDeadline.NotSet Then
                        drActionStatus.deadline_modified = _deadlineModified
                    End If
                    ' The planned date follows _deadlineModified: it is parsed from the text box
                    ' when that flag is set and cleared otherwise.
                    If _deadlineModified Then
                        OBVEVO.Data.DBCommon.SetDbValue(
                            drActionStatus,
                            "planned_date",
                            txtDeadline.Text,
                            OBVEVO.Data.DBCommon.DBTypeEnum.DateTime)
                    Else
                        drActionStatus.Setplanned_dateNull()
                    End If
                    OBVEVO.Data.BO.ActionStatusBO.Update(dsActionStatus)

                    'обновляем контрольную дату
                    If drActionStatus.Isplanned_dateNull() Then
                        ' With no planned date the action's appointment is deleted; otherwise it
                        ' is updated from the saved status row.
                        OBVEVO.Data.BO.AppointmentBO.DeleteByActionID(
                            _procedureId,
                            _actionId,
                            Nothing)
                    Else
                        OBVEVO.Data.BO.AppointmentBO.UpdateAppointmentByAction(
                            _procedureId,
                            _actionId,
                            drActionStatus,
                            WorkspaceState.CurrentUser,
                            Nothing)
                    End If
                End If

                ' _acceptOnClose is raised only when the done state itself changed; the Finally
                ' block restores the cursor even if saving throws.
                If _isDone <> chkDone.Checked Then _acceptOnClose = True
            Finally
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End Try

            Return True

        End Function

    End Class
End Namespace
