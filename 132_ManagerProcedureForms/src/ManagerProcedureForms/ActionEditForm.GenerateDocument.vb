' Produces report documents for the action being edited, working from the shared parameter cache
' in _generationContext. The bulletin paths load the current assembly's agenda items and fill
' parameters through GenerationBO.GenerateParamsForBulletins. They then pass the collected agenda
' ids, types and sort order to GenerateDocuments, either once per contact or as one package.
' GenerateAndOpenDocument either hands the work to the background generation service or, in the
' older archive mode, edits the recipient and continue-reason rows, may register outgoing mail,
' generates the document (sometimes twice, to embed a mail number) and opens it. The lookup
' helpers find parameter rows by fixed data names through the shared RowFilters instance.
Imports log4net
Imports GARTARO.Data.CS.CreditorMeeting
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO

Namespace ManagerProcedureForms
    Partial Public Class ActionEditForm
        Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Returns the last dot-separated segment of dataName as ".N" when it parses as an integer,
        ''' and an empty string otherwise. For example, "agenda.name.3" gives ".3", "agenda.name.03"
        ''' gives ".3" because the parse drops the leading zero, and "agenda.name" gives "" because
        ''' "name" fails to parse. dataName must not be Nothing, since Split is called on it
        ''' directly.
        ''' </summary>
        Private Function GetNumberSuffix(dataName As String) As String
            Dim ExtendNumArray As String()
            ExtendNumArray = dataName.Split("."c)
            ' An input with no dot yields a one-element array, so the whole string is the segment
            ' tried.
            Dim ExtendNumTemp = ExtendNumArray(ExtendNumArray.Length - 1)
            Try
                ExtendNumTemp = "." & Integer.Parse(ExtendNumTemp).ToString
            Catch ex As FormatException
                ExtendNumTemp = ""
            End Try
            Return ExtendNumTemp
        End Function

        ''' <summary>
        ''' Builds the bulletin for one contact. When contactId is Guid.Empty, no agenda items are
        ''' loaded and no contact is passed, so parameters are built from an empty agenda.
        ''' </summary>
        Private Sub GenerateBulletinDocument(contactId As Guid, agendaId As Guid, sendCreditors As DateTime, Optional ByVal contactName As String = "")

            ' Starts as an empty array so that AI.ToList() below still works when no contact is
            ' given and nothing is loaded.
            Dim AI As AssemblyBO.AgendaItem() = New AssemblyBO.AgendaItem() {}
            Dim alAI As New ArrayList
            If contactId <> Guid.Empty Then
                ' Looks up the procedure's current assembly on every call, so a per-contact loop
                ' repeats this lookup for each contact.
                Dim adapter As New AssemblyAdapter(AssemblyBO.GetCurrentAssemblyWithoutType(Me._procedureId).assembly_id)
                AI = adapter.GetAgendaItems()
                ' The single contact becomes the only entry of the recipient list passed to the
                ' parameter builder.
                alAI.Add(contactId)
            End If

            ' Works on a copy of the cached parameters so that one contact's bulletin values are
            ' not written back into the shared cache used by later contacts and documents.
            Dim ds As InternalDS = DirectCast(_generationContext.paramCache.Copy(), InternalDS)
            ' These three lists are passed to GenerateParamsForBulletins and then on to
            ' GenerateDocuments as the agenda ids, types and sort order, so both calls must
            ' receive the same instances.
            Dim arAIIds As New ArrayList
            Dim arAITypes As New ArrayList
            Dim arAISort As New ArrayList

            ' The contact dictionary is only consumed by the parameter builder here and is not
            ' read again in this method.
            Dim arrContact As New Dictionary(Of System.Guid, List(Of String))

            ' Passes True and no participant list, unlike the package path in
            ' GenerateForEachContact, which supplies the assembly participants.
            GenerationBO.GenerateParamsForBulletins(Me._procedureId, Me._managerId, Me._procedureId2, Me.ContextId, Me._actionId, AI.ToList(), ds, alAI, arAIIds, arAITypes, arAISort, arrContact, True, Nothing)

            ' agendaId and contactName go straight to GenerateDocuments, and contactName carries the
            ' contact's full name when called per contact.
            GenerateDocuments(agendaId, arAIIds, sendCreditors, arAISort, arAITypes, contactName)

        End Sub

        ''' <summary>
        ''' contactIds must hold boxed Guid contact ids. CType throws on any other element type.
        ''' </summary>
        Private Sub GenerateForEachContact(contactIds As ArrayList, assignor As Guid, sendCreditors As DateTime)
            ' Guid.Empty here means the procedure has no current assembly, so the agenda stays
            ' empty and participants stay Nothing.
            Dim manager As Guid = AssemblyBO.GetCurrentAssemblyWithoutType(Me._procedureId).assembly_id
            Dim AI As AssemblyBO.AgendaItem()
            Dim participants As List(Of AssemblyParticipant) = Nothing

            If manager <> Guid.Empty Then
                Dim adapter As New AssemblyAdapter(manager)
                AI = adapter.GetAgendaItems
                participants = adapter.AssemblyParticipantList
            Else
                AI = New AssemblyBO.AgendaItem() {}
            End If

            ' The cache copy and the id lists below are used only by the package branch; the
            ' per-contact branch builds its own in GenerateBulletinDocument.
            Dim ds As InternalDS = DirectCast(_generationContext.paramCache.Copy(), InternalDS)
            Dim arAIIds As New ArrayList
            Dim arAITypes As New ArrayList
            Dim arAISort As New ArrayList

            ' The setting selects between one bulletin document per contact and a single package
            ' covering all contacts.
            If Settings.Instance.ASomeContactInPackage = False Then
                For Each contactId As Object In contactIds

                    ' Unboxes each element; a non-Guid element makes CType throw and stops the
                    ' loop partway through.
                    Dim contactIDWithType As Guid = CType(contactId, Guid)

                    ' Assumes GetById returns at least one contact row, because row 0 is read
                    ' without a check; the full name is forwarded as contactName.
                    Dim contactFullName As String = ContactBO.GetFullName(ContactBO.GetById(contactIDWithType).Contact(0))
                    ' assignor is passed in the agendaId position, so it reaches GenerateDocuments
                    ' as its first argument.
                    GenerateBulletinDocument(contactIDWithType, assignor, sendCreditors, contactFullName)
                Next
            Else
                Dim arrContact As New Dictionary(Of System.Guid, List(Of String))

                ' Guards against GetAgendaItems returning Nothing; when skipped, the id lists and
                ' arrContact stay empty and the package is generated from them as they are.
                If AI IsNot Nothing Then
                    ' Unlike the per-contact path, all contact ids and the assembly participants
                    ' are passed in one call, which builds the parameters for the whole package at
                    ' once.
                    GenerationBO.GenerateParamsForBulletins(Me._procedureId, Me._managerId, Me._procedureId2, Me.ContextId, Me._actionId, AI.ToList(), ds, contactIds, arAIIds, arAITypes, arAISort, arrContact, True, participants)
                End If

                ' Receives arrContact and the id lists filled by the call above, so this call must
                ' come after it; the copy-file checkbox and FolderId are read from the form at
                ' this moment.
                GenerationBO.GenerateAndOpenPackageDocuments(_procedureId,
                                                             _managerId,
                                                             _procedureId2,
                                                             _actionId,
                                                             assignor,
                                                             arAIIds,
                                                             ContextId,
                                                             arAITypes,
                                                             sendCreditors,
                                                             contactIds,
                                                             arAISort,
                                                             cbCopyFile.Checked,
                                                             FolderId,
                                                             arrContact)
            End If
        End Sub

        Private Sub GenerateAgendaPackage(contactIds As ArrayList, assignor As Guid, sendCreditors As DateTime)
            Dim arAIIds As New ArrayList
            Dim arAITypes As New ArrayList
            Dim arAISort As New ArrayList

            DocumentBO.GetAssemblyTypeByDocumentGroup(assignor)

            ' Loads the agenda list for the document given by assignor; _generationContext.arAIIds
            ' holds positions into this list.
            Dim AI As ArrayList = DBCommon.GetListAgendaByDocID(New AssemblyBO.AgendaItem() {}, assignor)

            Dim bulletinAgenda As New ArrayList
            Dim aId As Integer
            ' Keeps only the selected positions that exist in the list. For example, with 3 agenda
            ' entries and arAIIds {0, 4, 2}, entries 0 and 2 are kept and 4 is skipped.
            For Each aId In _generationContext.arAIIds
                If aId < AI.Count Then
                    bulletinAgenda.Add(AI.Item(aId))
                End If
            Next
            If Settings.Instance.ASomeContactInPackage = False Then
                ' Here the shared paramCache itself is filled, not a copy, so the values written
                ' stay in the cache after this method returns.
                GenerationBO.GenerateParamsForBulletins(Me._procedureId, Me._managerId, Me._procedureId2, Me.ContextId, Me._actionId, bulletinAgenda, _generationContext.paramCache, contactIds, arAIIds, arAITypes, arAISort, DirectCast(Nothing, Dictionary(Of Guid, List(Of String))), False, Nothing)

                GenerateDocuments(assignor, arAIIds, sendCreditors, arAISort, arAITypes, "")
            Else

                GenerationBO.GenerateParamsForBulletins(Me._procedureId, Me._managerId, Me._procedureId2, Me.ContextId, Me._actionId, bulletinAgenda, _generationContext.paramCache, contactIds, arAIIds, arAITypes, arAISort, DirectCast(Nothing, Dictionary(Of Guid, List(Of String))), False, Nothing)

                GenerateDocuments(assignor, arAIIds, sendCreditors, arAISort, arAITypes, "")
            End If

            ' When more than one agenda item is selected, the single-item agenda rows are
            ' overwritten with the literal "список". This runs after GenerateDocuments, so it
            ' changes the cache for later generation and display, not the documents just produced.
            If _generationContext.arAIIds.Count > 1 Then
                Dim prop As InternalDS.PropsRow = Nothing
                ' Each lookup may find nothing, and then that row is left untouched.
                prop = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.result", "result", "agenda")
                If prop IsNot Nothing Then prop.value = "список"
                prop = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.type", "type", "agenda")
                If prop IsNot Nothing Then prop.value = "список"
                prop = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.number", "number", "agenda")
                If prop IsNot Nothing Then prop.value = "список"
                prop = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.name", "name", "agenda")
                If prop IsNot Nothing Then prop.value = "список"
                prop = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.table_variants", "table_variants", "agenda")
                If prop IsNot Nothing Then prop.value = "список"
            End If
        End Sub

        ''' <summary>
        ''' The optional parameters only steer the older path below, apart from assignor,
        ''' recipientsJson and addManagerSign, which are also passed to the background service.
        ''' </summary>
        Private Sub GenerateAndOpenDocument(assignor As Guid, sendCreditors As DateTime, Optional ByVal assport As String = "", Optional ByVal recipientsJson As String = "", Optional isGeneratePackage As Boolean = False, Optional ByVal mailNumber As String = Nothing, Optional ByVal setMailNumber As Boolean = False, Optional ByVal addManagerSign As Boolean = False)

            Dim claim As InternalDS.PropsRow
            Dim rejoinder As InternalDS.PropsRow
            ' The setting chooses between the background generation service and the older in-form
            ' generation that writes to the document archive.
            If Not Settings.Instance.OldDocumentGenerationWithDocumentArchive Then

                BackgroundTasks.DocumentGenerationService.GenerateAndOpenDocument(_generationContext,
                                                                                  _generator,
                                                                                  _procedureId,
                                                                                  _procedureId2,
                                                                                  ContextId,
                                                                                  _managerId,
                                                                                  _actionId,
                                                                                  FolderId,
                                                                                  ContinueReason,
                                                                                  ContinueCustomText,
                                                                                  cbCopyFile.Checked,
                                                                                  cbMailOut.Checked,
                                                                                  _internalData,
                                                                                  _tracker,
                                                                                  ContinueReasonText,
                                                                                  IsRecepientCourt,
                                                                                  assignor,
                                                                                  recipientsJson,
                                                                                  addManagerSign,
                                                                                  Me)
                ' The archive view is refreshed only when documents are saved to the archive.
                If Settings.Instance.SaveDocumentInDocumentArchive Then
                    LoadArchive()
                End If
            Else
                _log.Debug("Начата генерация документа")
                ' claim is the recipient row ("object.employee") of the shared cache; its value is
                ' overwritten for generation and restored after the document is opened.
                claim = FindDocumentProps()

                If claim IsNot Nothing Then
                    ' Without JSON, the text is built from the procedure, the document, the
                    ' generator's extension and the current recipient list; with JSON, the text is
                    ' formatted from it.
                    If String.IsNullOrEmpty(recipientsJson) Then
                        claim.value = RecipientsBuilder.GetSelectionText(Me._procedureId,
                                                                         assignor,
                                                                         Me._generator.GetDocumentExtend,
                                                                         GetRecipients())
                    Else
                        claim.value = (New RecipientsLetterBuilder(Me._procedureId, "system", True, True)).FormatRecipientsJson(recipientsJson)
                    End If
                End If

                ' The continue-reason row gets text built from the procedure type, the chosen
                ' reason and custom text joined with ", ", and is reset to ContinueReasonText
                ' after opening.
                rejoinder = FindContinueReasonProps()
                If rejoinder IsNot Nothing Then
                    rejoinder.value = GARTARO.Data.CS.ProcedureContinueReason.ProcedureContinueReasonHelper.GetTextByContinueReason(
                        DBCommon.GetProcedureType(_procedureId2), ContinueReason, ContinueCustomText, ", "
                    )
                End If
                Dim row As InternalDS.PropsRow
                ' Rows still holding the unselected placeholder value are given printable
                ' defaults: the demanded sum becomes "0" and the first claim gets a
                ' fill-in-the-blanks sentence.
                For Each row In _generationContext.paramCache.Props
                    Select Case row.dataname
                        Case "creditor.demandedsum"
                            If row.value = "Выбрать…" Then
                                row.value = "0"
                            End If
                        Case "creditor.claims.1"
                            If row.value = "Выбрать…" Then
                                Dim claimText As New System.Text.StringBuilder()
                                claimText.Append("__.__.____ г. ________________ направил в ________________ требование о включении в ____________ очередь ")
                                claimText.Append("реестра требований кредиторов должника задолженности в общей сумме ____________ рублей.")
                                row.value = claimText.ToString()
                            End If
                    End Select
                    Trace.WriteLine(row.dataname, row.value)
                Next

                ' Set to True by any branch that has already produced the final document;
                ' otherwise the generic generation near the end runs.
                Dim isOneDocument = False

                Dim doc As Guid?
                'Подпись АУ в документах
                Dim addSignPhrase As Boolean = addManagerSign
                Dim addSignPhraseInfo As ArrayList = Nothing

                ApplyFacsimileParams(addSignPhrase, addSignPhraseInfo)

                doc = Nothing
                ' The analytics event is sent only when the sign checkbox is visible and enabled;
                ' any failure is logged and ignored so that generation still goes ahead.
                Try
                    If cbAddManagerSign.Visible And cbAddManagerSign.Enabled Then
                        If addManagerSign Then
                            GoogleAnalytics.Instance().SendAction("Подпись",
                                 "Генерация документа с подписью АУ",
                                 "Документ с подписью АУ")
                        Else
                            GoogleAnalytics.Instance().SendAction("Подпись",
                                 "Генерация документа без подписи АУ",
                                 "Документ без подписи АУ")
                        End If
                    End If
                Catch exGA As Exception
                    _log.ErrorFormat("Ошибка при отправке события о генерации документа с подписью АУ: {0}", exGA)
                End Try

                ' A caller-supplied mail number is written into the "mail_out" parameter, with the
                ' cache's Props table as the only folder; an empty or Nothing number leaves it
                ' unchanged.
                If setMailNumber Then
                    Dim str As String = CStr(IIf(String.IsNullOrEmpty(mailNumber), Nothing, mailNumber))
                    If Not String.IsNullOrEmpty(str) Then
                        Dim arrayList1 As Dictionary(Of String, String) = New Dictionary(Of String, String)()
                        arrayList1.Add("mail_out", str)
                        Dim arrayList2 As ArrayList = New ArrayList()
                        arrayList2.Add(_generationContext.paramCache.Props)
                        ApplyFolderValues(arrayList1, arrayList2)
                    End If

                End If

                LoadArchive()
                ' при реестре Должен создаться и документ
                If cbMailOut.Checked Then
                    ' True when the parameter grid has at least one data row.
                    If HasMatchingGridRow() Then
                        Dim _listCbGenerateCopiesItems As RecipientsModel() = GetRecipients()
                        ' With recipients, a confirmation is shown whose Russian word forms
                        ' GetNumEnding picks from the count; a single recipient also sees the next
                        ' mail number.
                        If _listCbGenerateCopiesItems.Length > 0 Then
                            Dim str() As String = {"запись", "записи", "записей"}
                            Dim str2() As String = {"будет добавлена", "будет добавлено", "будет добавлено"}
                            Dim sb As New System.Text.StringBuilder
                            Dim recordCount As Integer = _listCbGenerateCopiesItems.Length
                            Dim nextMailNumber = MailOutBO.GetNextMailNumber(Me._procedureId)
                            If _listCbGenerateCopiesItems.Length > 1 Then
                                sb.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(recordCount, str2), recordCount)
                                sb.AppendFormat(vbNewLine + "{0}. Продолжить?", StringUtils.GetNumEnding(recordCount, str))
                            ElseIf _listCbGenerateCopiesItems.Length = 1 Then
                                sb.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(recordCount, str2), recordCount)
                                sb.AppendFormat(vbNewLine + "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(recordCount, str), nextMailNumber)
                            End If

                            ' On OK, the next number goes into "mail_out" and one registry record
                            ' per recipient is created against the primary document; no document
                            ' is generated here, so isOneDocument stays False and the final
                            ' generation below uses that number. On Cancel, the same final
                            ' generation still runs.
                            If Alert.OkCancel(Me, sb.ToString()) Then
                                Dim primaryDocument As DocumentDS
                                If Not String.IsNullOrEmpty(nextMailNumber) Then
                                    ' Передача номера в таблицу параметров отчёта
                                    Dim mailOutValues As Dictionary(Of String, String) = New Dictionary(Of String, String)()
                                    mailOutValues.Add("mail_out", nextMailNumber)
                                    Dim str3 As ArrayList = New ArrayList()
                                    str3.Add(_generationContext.paramCache.Props)
                                    ApplyFolderValues(mailOutValues, str3)
                                End If

                                ' Reads row 0 of the primary document without a count check, so
                                ' assignor must name an existing document.
                                primaryDocument = DocumentBO.GetById(assignor)
                                _tracker.CreateRecipientMailOuts(_listCbGenerateCopiesItems,
                                                                 False,
                                                                 False,
                                                                 primaryDocument.Document(0).name,
                                                                 PartyKind.Debtor,
                                                                 App.Tuples.RequestDescriptionBuilder.SpouseRelation.None,
                                                                 Nothing,
                                                                 primaryDocument.Document(0).document_id)

                            End If
                        Else
                            ' Without recipients, a first draft is generated without the copy-file
                            ' flag, and the selected documents are then registered to obtain a
                            ' mail number.
                            isOneDocument = True
                            doc = GenerationBO.GenerateDocument(_actionId,
                                        assignor,
                                        _generator,
                                        sendCreditors,
                                        _generationContext.paramCache.Props,
                                        False,
                                        FolderId,
                                        "",
                                        Launcher.Host.IsTrial,
                                        "")
                            ' Nothing means generation failed; the archive and parameters are
                            ' reloaded and the method returns without opening anything.
                            If doc Is Nothing Then
                                ' отчет не сгенерирован
                                LoadArchiveAndProps()

                                Return
                            End If

                            LoadArchive()
                            Dim item As MailOutResult = RegisterSelectedDocuments()
                            ' Only a real registered number leads to a second pass; an empty
                            ' number, the blank placeholder or an empty mail id keeps the draft as
                            ' the final document.
                            If item IsNot Nothing AndAlso
                               String.IsNullOrEmpty(item.MailNumber) = False AndAlso
                               item.MailNumber <> "________________" AndAlso
                               item.MailId <> Guid.Empty Then

                                Dim mailValues As Dictionary(Of String, String) = New Dictionary(Of String, String)
                                Dim arr As New ArrayList
                                mailValues.Add("mail_out", item.MailNumber)
                                arr.Add(_generationContext.paramCache.Props)

                                ApplyFolderValues(mailValues, arr)

                                ' The draft is deleted and regenerated so that only the document
                                ' carrying the mail number remains in the archive.
                                DocumentArchiveBO.Delete(doc.Value)
                                doc = GenerationBO.GenerateDocument(_actionId,
                                                                    assignor,
                                                                    _generator,
                                                                    sendCreditors,
                                                                    _generationContext.paramCache.Props,
                                                                    cbCopyFile.Checked,
                                                                    FolderId,
                                                                    "",
                                                                    Launcher.Host.IsTrial,
                                                                    "")
                                If doc Is Nothing Then
                                    ' отчет не сгенерирован
                                    LoadArchiveAndProps()

                                    Return
                                End If

                                Dim MailOutDS = MailOutBO.GetById(item.MailId)
                                Dim MailOut = MailOutDS.MailOut.FindBymail_id(item.MailId)
                                ' Links the registry record to the regenerated document through
                                ' original_document_id.
                                DBCommon.SetDbValue(MailOut, "original_document_id", Util.FormatGuid(doc.Value))
                                MailOutBO.Update(MailOutDS)
                                ' Resets "mail_out" to the blank placeholder so that the number
                                ' does not carry over into the next document generated from the
                                ' cache.
                                mailValues.Item("mail_out") = "________________"
                                ApplyFolderValues(mailValues, arr)

                            End If

                        End If

                    Else
                        ' Without the mail-out checkbox, the same two-pass flow runs: generate,
                        ' register, then regenerate with the number when one was obtained.
                        isOneDocument = True
                        doc = GenerationBO.GenerateDocument(_actionId,
                                        assignor,
                                        _generator,
                                        sendCreditors,
                                        _generationContext.paramCache.Props,
                                        False,
                                        FolderId,
                                        "",
                                        Launcher.Host.IsTrial,
                                        "")
                        If doc Is Nothing Then
                            ' отчет не сгенерирован
                            LoadArchiveAndProps()

                            Return
                        End If
                        LoadArchive()
                        Dim item As MailOutResult = RegisterSelectedDocuments()

                        ' In Visual Basic, comparing a string with Nothing treats Nothing as an
                        ' empty string, so an empty MailNumber is also rejected here.
                        If item IsNot Nothing AndAlso
                           item.MailNumber <> "________________" AndAlso
                           item.MailNumber <> Nothing AndAlso
                           item.MailId <> Guid.Empty Then

                            Dim mailValues As Dictionary(Of String, String) = New Dictionary(Of String, String)
                            mailValues.Add("mail_out", item.MailNumber)
                            Dim arr As New ArrayList
                            arr.Add(_generationContext.paramCache.Props)
                            ApplyFolderValues(mailValues, arr)

                            DocumentArchiveBO.Delete(doc.Value)
                            doc = GenerationBO.GenerateDocument(_actionId,
                                                                assignor,
                                                                _generator,
                                                                sendCreditors,
                                                                _generationContext.paramCache.Props,
                                                                cbCopyFile.Checked,
                                                                FolderId,
                                                                "",
                                                                Launcher.Host.IsTrial,
                                                                "")
                            If doc Is Nothing Then
                                ' отчет не сгенерирован
                                LoadArchiveAndProps()

                                Return
                            End If

                            ' The registry table to link depends on the primary document's
                            ' mail_type. Only a non-null value of 0 is treated as DocumentMail, and
                            ' a null mail_type leaves typeDocument at 0.
                            Dim typeDocument As Integer = 0
                            ' For example, a mail_type of 0 becomes DocumentMail, and the
                            ' outgoing-mail record is linked.
                            Dim primaryDocument = DocumentBO.GetById(assignor)
                            If Not IsNothing(primaryDocument) AndAlso primaryDocument.Document.Count > 0 Then
                                Dim primaryDocRow = primaryDocument.Document(0)
                                If Not primaryDocRow.Ismail_typeNull Then
                                    typeDocument = CInt(primaryDocRow.mail_type)
                                    If typeDocument = 0 Then typeDocument = DBCommon.MailType.DocumentMail
                                End If
                            End If

                            ' A typeDocument matching none of these cases links no record, but
                            ' "mail_out" is still reset afterwards.
                            Select Case typeDocument

                                Case DBCommon.MailType.OrderMail

                                    Dim MailOrderDS = MailOrderBO.GetById(item.MailId)
                                    Dim MailOrder = MailOrderDS.MailOrder.FindBymail_id(item.MailId)
                                    DBCommon.SetDbValue(MailOrder, "original_document_id", Util.FormatGuid(doc.Value))
                                    MailOrderBO.Update(MailOrderDS)

                                Case DBCommon.MailType.DocumentMail

                                    Dim MailOutDS = MailOutBO.GetById(item.MailId)
                                    Dim MailOut = MailOutDS.MailOut.FindBymail_id(item.MailId)
                                    DBCommon.SetDbValue(MailOut, "original_document_id", Util.FormatGuid(doc.Value))
                                    MailOutBO.Update(MailOutDS)

                                Case DBCommon.MailType.CourtDelivery

                                    Dim MailOtherDS = MailOtherBO.GetById(item.MailId)
                                    Dim MailOther = MailOtherDS.MailOther.FindBymail_id(item.MailId)
                                    DBCommon.SetDbValue(MailOther, "original_document_id", Util.FormatGuid(doc.Value))
                                    MailOtherBO.Update(MailOtherDS)

                            End Select

                            mailValues.Item("mail_out") = "________________"
                            ApplyFolderValues(mailValues, arr)

                        End If

                    End If
                End If

                ' Runs when no branch above produced the final document, for example after the
                ' recipient registry prompt; any document already held is deleted first so that
                ' only one copy remains.
                If Not isOneDocument Then
                    Dim emtyGuid = Guid.Empty
                    If doc.HasValue AndAlso doc.Value <> emtyGuid Then
                        DocumentArchiveBO.Delete(doc.Value)
                    End If

                    ' Unlike the drafts, this generation honours the copy-file checkbox.
                    doc = GenerationBO.GenerateDocument(_actionId,
                                                        assignor,
                                                        _generator,
                                                        sendCreditors,
                                                        _generationContext.paramCache.Props,
                                                        cbCopyFile.Checked,
                                                        FolderId,
                                                        "",
                                                        Launcher.Host.IsTrial,
                                                        "")
                    If doc Is Nothing Then
                        ' отчет не сгенерирован
                        LoadArchiveAndProps()

                        Return
                    End If

                End If

                LoadArchive()

                ' The second trial flag is True only when the manager's name equals a fixed test
                ' name; it is passed alongside the host's own trial flag.
                Dim isTrial As Boolean = ManagerBO.GetManagerName(Me._managerId).Equals("Тестов Тест Тестович")
                GenerationBO.OpenDocument(doc.Value, Launcher.Host.IsTrial, isTrial, False, "", FolderId)

                ' After opening, the recipient row gets a description of the mail-out list, and
                ' AcceptChanges clears the pending edit on the table.
                If claim IsNot Nothing Then
                    claim.value = RecipientsBuilder.DescribeRecipients(CType(_generationContext.mailOutList, IEnumerable(Of RecipientsModel)))
                    _generationContext.paramCache.Props.AcceptChanges()
                End If
                If rejoinder IsNot Nothing Then
                    rejoinder.value = ContinueReasonText
                    _generationContext.paramCache.Props.AcceptChanges()
                End If

            End If
        End Sub

        ''' <summary>
        ''' Returns an empty array when no list is set, so callers can read Length without a null
        ''' check; a list that is not a RecipientsModel array makes DirectCast throw.
        ''' </summary>
        Private Function GetRecipients() As RecipientsModel()
            If _generationContext.mailOutList IsNot Nothing Then
                Return DirectCast(_generationContext.mailOutList, RecipientsModel())
            Else
                Return New RecipientsModel() {}
            End If
        End Function

        ''' <summary>
        ''' The filters of the recipient and continue-reason lookups: the dotted parameter names in
        ''' the cache, the hyphenated ones in a passed table.
        ''' </summary>
        Private NotInheritable Class RowFilters
            ''' <summary>
            ''' A single shared instance supplies the AddressOf delegates used by the lookups below.
            ''' </summary>
            Public Shared ReadOnly Instance As New RowFilters()

            ''' <summary>
            ''' Accepts any row that is not Nothing, so the grid check only tests whether a row
            ''' exists.
            ''' </summary>
            Public Function IsReportRecipientGridRow(row As Xceed.Grid.DataRow) As Boolean
                Return row IsNot Nothing
            End Function

            Public Function IsReportRecipient(row As InternalDS.PropsRow) As Boolean
                Return row.dataname = "object.employee"
            End Function

            Public Function IsReportRecipientName(row As InternalDS.PropsRow) As Boolean
                Return row.dataname = "object-employee"
            End Function

            Public Function IsProcedureContinueReason(row As InternalDS.PropsRow) As Boolean
                Return row.dataname = "decision.confirm_type"
            End Function

            Public Function IsProcedureContinueReasonName(row As InternalDS.PropsRow) As Boolean
                Return row.dataname = "decision-confirm_type"
            End Function
        End Class

        Private Function HasMatchingGridRow() As Boolean
            ' Takes the first data row of the parameter grid, which is found whenever the grid has
            ' any data rows.
            Dim itemCopy As Xceed.Grid.DataRow = ctlParamGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(AddressOf RowFilters.Instance.IsReportRecipientGridRow)
            Return itemCopy IsNot Nothing
        End Function

        ''' <summary>
        ''' Without folders, searches the shared cache for the recipient row; with folders, only the
        ''' first element is searched, and it must be a PropsDataTable or CType throws. An empty
        ''' folder list returns Nothing.
        ''' </summary>
        Private Function FindDocumentProps(Optional paramFolders As ArrayList = Nothing) As InternalDS.PropsRow

            If paramFolders Is Nothing Then
                Return _generationContext.paramCache.Props.FirstOrDefault(AddressOf RowFilters.Instance.IsReportRecipient)
            Else
                If paramFolders.Count > 0 Then
                    Dim typeProp As InternalDS.PropsDataTable = CType((paramFolders(0)), InternalDS.PropsDataTable)
                    Return typeProp.FirstOrDefault(AddressOf RowFilters.Instance.IsReportRecipientName)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Same lookup pattern as FindDocumentProps, applied to the continue-reason row.
        ''' </summary>
        Private Function FindContinueReasonProps(Optional paramFolders As ArrayList = Nothing) As InternalDS.PropsRow

            If paramFolders Is Nothing Then
                Return _generationContext.paramCache.Props.FirstOrDefault(AddressOf RowFilters.Instance.IsProcedureContinueReason)
            Else
                If paramFolders.Count > 0 Then
                    Dim typeProp As InternalDS.PropsDataTable = CType((paramFolders(0)), InternalDS.PropsDataTable)
                    Return typeProp.FirstOrDefault(AddressOf RowFilters.Instance.IsProcedureContinueReasonName)
                End If
            End If
            Return Nothing
        End Function

    End Class
End Namespace
