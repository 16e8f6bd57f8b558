' Builds creditor-meeting bulletins, agenda packages and single documents for the action form,
' using the shared parameter cache in `_generationContext.paramCache` as the source of template
' values. Bulletin and contact paths fill debt, currency and sum lists through GenerationBO, then
' hand them to package or send routines. GenerateDocument either delegates to DocumentGenerator2
' or runs the archive-based flow. That flow temporarily writes recipient, continue-reason and
' mail-number values into cache rows, generates and opens the archive document, then restores
' those rows and accepts the changes.
Imports OBVEVO.Data
Imports log4net
Imports OBVEVO.Analytics
Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports GARTARO.Data.CS.CreditorMeeting
Imports GARTARO.Data.CS.ProcedureContinueReason
Imports OBVEVO.Data.BO.AssemblyBO
Imports OBVEVO.Reports.BO
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Reports
Imports OBVEVO.Domain.CreditorMeetings
Imports App.Interop
Imports App.Tuples

Namespace CreditorClaims
Partial Public Class ActionDocumentForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Source identifier passed through to every generate and open call, so produced archives and
    ''' mail-outs carry the same origin.
    ''' </summary>
    Private _sourceId As Guid
    ''' <summary>
    ''' Continue reason used both by DocumentGenerator2 and to build the text placed in the
    ''' decision.confirm_type row.
    ''' </summary>
    Private _continueReason As [Enum]

    ''' <summary>
    ''' Returns the last dot-separated segment as "." plus its integer value, or an empty string
    ''' when that segment is not a number. Examples: "Bulletin.03" gives ".3", because parsing drops
    ''' leading zeros; "Bulletin" and "Bulletin." both give "".
    ''' </summary>
    Private Function ExtractNumberSuffix(ByVal title As String) As String
        Dim romeNumber As String
        ' With no dot, Split yields the whole title as the single element, so the last element
        ' always exists.
        Dim mass As String() = title.Split(".")
        romeNumber = mass(mass.Length - 1)
        Try
            romeNumber = "." + Integer.Parse(romeNumber).ToString()
        Catch exp As FormatException
            romeNumber = ""
        End Try
        Return romeNumber
    End Function

    ''' <summary>
    ''' An empty documentGroupId skips loading agenda items, so the lists are built from an empty
    ''' agenda array and an empty id list.
    ''' </summary>
    Private Sub GenerateBulletins(ByVal documentGroupId As Guid, ByVal mailOutId As Guid, documentDate As Date, Optional infoText As String = "")
        Dim arAI(-1) As AgendaItem
        Dim AIIds As New ArrayList
        If documentGroupId <> Guid.Empty Then
            ' Agenda items come from the manager procedure's current assembly, not from
            ' documentGroupId; the group id only goes into the id list.
            arAI = New AssemblyAdapter(AssemblyBO.GetCurrentAssemblyWithoutType(_managerProcedureId).assembly_id).GetAgendaItems()
            AIIds.Add(documentGroupId)
        End If
        Dim newParamCache As InternalDS
        ' Works on a copy of the cache so that values written for this bulletin do not leak into
        ' the form's shared parameters.
        newParamCache = CType(_generationContext.paramCache.Copy, InternalDS)

        Dim arDebts As New ArrayList
        Dim arEndCurr As New ArrayList
        Dim arSums As New ArrayList
        Dim sCountsOfVotersPerMeeting As New Dictionary(Of Guid, System.Collections.Generic.List(Of String))

        ' GenerationBO fills arDebts, arEndCurr, arSums and the voter-count map by reference;
        ' those lists are then the only data passed on for sending.
        GenerationBO.GenerateParamsForBulletins(_managerProcedureId, _managerId, _procedureId, ObjectId, _actionId,
                                                arAI.ToList(), newParamCache, AIIds, arDebts, arEndCurr, arSums,
                                                sCountsOfVotersPerMeeting, True, Nothing)
        GenerateAndSendDocuments(mailOutId, arDebts, documentDate, arSums, arEndCurr, infoText)
    End Sub

    ''' <summary>
    ''' The assembly id of the current assembly acts as the document group here; when it is empty,
    ''' no agenda items are loaded and participants stay Nothing.
    ''' </summary>
    Private Sub GenerateForContacts(ByVal mailOutList As ArrayList, ByVal mailId As Guid, ByVal docDate As Date)
        Dim document_group_id As Guid = AssemblyBO.GetCurrentAssemblyWithoutType(_managerProcedureId).assembly_id
        Dim arAI(-1) As AgendaItem
        Dim participants As System.Collections.Generic.List(Of AssemblyParticipant)
        participants = Nothing
        If document_group_id <> Guid.Empty Then
            Dim assemblyAdapter As New AssemblyAdapter(document_group_id)
            arAI = assemblyAdapter.GetAgendaItems()
            participants = assemblyAdapter.AssemblyParticipantList
        End If
        Dim newParamCache As InternalDS
        newParamCache = CType(_generationContext.paramCache.Copy, InternalDS)

        Dim arDebts As New ArrayList
        Dim arEndCurr As New ArrayList
        Dim arSums As New ArrayList
        ' Without the package setting, each contact gets its own bulletin run: its id goes in as
        ' the group id and its full name as the info text. The lists prepared in this method go
        ' unused on that branch.
        If Not Settings.Instance.ASomeContactInPackage Then
            For Each contactId As Guid In mailOutList
                ' Takes the first Contact row returned for the id, so a contact id with no row
                ' would fail here.
                Dim fullName As String = ContactBO.GetFullName(ContactBO.GetById(contactId, Nothing).Contact(0))
                GenerateBulletins(contactId, mailId, docDate, fullName)
            Next
        Else
            Dim sCountsOfVotersPerMeeting As New Dictionary(Of Guid, System.Collections.Generic.List(Of String))

            If Not arAI Is Nothing Then
                ' In package mode all contacts are handled in one call against the copied cache,
                ' and the assembly participant list is supplied.
                GenerationBO.GenerateParamsForBulletins(_managerProcedureId, _managerId, _procedureId, ObjectId, _actionId,
                                                        arAI.ToList(), newParamCache, mailOutList, arDebts, arEndCurr, arSums,
                                                        sCountsOfVotersPerMeeting, True, participants)
            End If

            ' The package is always produced in this mode, even when no parameters were generated
            ' above; cbCopyFile decides whether a file copy is kept.
            GenerationBO.GenerateAndOpenPackageDocuments(_managerProcedureId, _managerId, _procedureId,
                                                         _actionId, mailId, arDebts, ObjectId, arEndCurr,
                                                         docDate, mailOutList, arSums,
                                                         cbCopyFile.Checked, _sourceId, sCountsOfVotersPerMeeting)

        End If
    End Sub

    ''' <summary>
    ''' Unlike GenerateBulletins, this writes straight into the shared paramCache rather than a
    ''' copy, so its changes persist for later generations on the form.
    ''' </summary>
    Private Sub GenerateAgendaPackage(ByVal mailOutList As ArrayList, ByVal recipientId As Guid, ByVal date_ As Date)
        Dim arDebts As New ArrayList
        Dim arAI As New ArrayList
        Dim arSums As New ArrayList

        ' The returned assembly type is not used by this method.
        BO.DocumentBO.GetAssemblyTypeByDocumentGroup(recipientId)

        ' Agenda ids for the recipient's document group; `_generationContext.arAIIds` holds
        ' positions into this list, not ids.
        Dim arAIIds As ArrayList = DBCommon.GetListAgendaByDocID(New AgendaItem() {}, recipientId)
        Dim mos_AI As New ArrayList

        Dim i As Int32
        ' Translates selected positions into agenda ids, dropping any position past the end.
        ' Example: positions {0, 2, 5} against 3 ids keeps the ids at 0 and 2 and ignores 5.
        For Each i In _generationContext.arAIIds
            If i < arAIIds.Count Then
                mos_AI.Add(arAIIds(i))
            End If
        Next

        ' Both branches make identical calls, so the package setting has no effect on this path.
        If Settings.Instance.ASomeContactInPackage Then
            GenerationBO.GenerateParamsForBulletins(_managerProcedureId, _managerId, _procedureId,
                                                    ObjectId, _actionId, mos_AI, _generationContext.paramCache,
                                                    mailOutList, arDebts, arAI, arSums, Nothing, False, Nothing)
            GenerateAndSendDocuments(recipientId, arDebts, date_, arSums, arAI, "")
        Else
            GenerationBO.GenerateParamsForBulletins(_managerProcedureId, _managerId, _procedureId,
                                                    ObjectId, _actionId, mos_AI, _generationContext.paramCache,
                                                    mailOutList, arDebts, arAI, arSums, Nothing, False, Nothing)
            GenerateAndSendDocuments(recipientId, arDebts, date_, arSums, arAI, "")
        End If

        ' Runs only after the documents above are produced. When more than one agenda item was
        ' selected, the single-item agenda fields in the shared cache are replaced with a list
        ' marker for later generations.
        If _generationContext.arAIIds.Count > 1 Then
            Dim pr As InternalDS.PropsRow = Nothing
            'property agenda.result
            pr = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.result", "result", "agenda")
            If Not pr Is Nothing Then pr.value = "список"
            'property agenda.type
            pr = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.type", "type", "agenda")
            If Not pr Is Nothing Then pr.value = "список"
            'property agenda.number
            pr = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.number", "number", "agenda")
            If Not pr Is Nothing Then pr.value = "список"
            'property agenda.name            
            pr = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.name", "name", "agenda")
            If Not pr Is Nothing Then pr.value = "список"
            'property agenda.table_variants            
            pr = PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props, "agenda.table_variants", "table_variants", "agenda")
            If Not pr Is Nothing Then pr.value = "список"
        End If

    End Sub

    ''' <summary>
    ''' Produces one document for documentGroupId and optionally registers outgoing mail. Recipient
    ''' and continue-reason rows are changed only for the duration of generation and are restored at
    ''' the end.
    ''' </summary>
    Private Sub GenerateDocument(ByVal documentGroupId As Guid, documentDate As Date, Optional infoText As String = "", Optional recipientsJson As String = "", Optional IsSigningByRepresentative As Boolean = False, _
                                  Optional defaultEmailAddress As String = Nothing, Optional isSendMailOutMessage As Boolean = False, Optional showRepresentative As Boolean = False)
        ' When the old archive-based generation is turned off, all work goes to DocumentGenerator2
        ' and the rest of this method is skipped.
        If Not Settings.Instance.OldDocumentGenerationWithDocumentArchive Then
            DocumentGenerator2.GenerateAndOpenDocument(_generationContext, _generator, _managerProcedureId, _procedureId, ObjectId, _managerId, _actionId, _sourceId, _continueReason,
                                   _continueReasonText, cbCopyFile.Checked, cbMailOut.Checked, InternalData, MailSender, ContinueReasonNote,
                                   IsRecepientCourt, documentGroupId, recipientsJson, showRepresentative, Me)
            If Settings.Instance.SaveDocumentInDocumentArchive Then
                LoadArchive()
            End If
            Return
        End If

        _logger.Debug("Начата генерация документа")
        Dim parObj As InternalDS.PropsRow
        ' Finds the object.employee row in the shared cache; it temporarily holds the recipients
        ' text used by the template.
        parObj = FindPropsRow(Nothing)

        If parObj IsNot Nothing Then
            If String.IsNullOrEmpty(recipientsJson) Then
                ' With no JSON, the display text is built from the current recipient list in
                ' `_generationContext.mailOutList`.
                parObj.value = RecipientsBuilder.GetRecipientsDisplay(_managerProcedureId, documentGroupId, _generator.GetDocumentExtend, GetRecipients())
            Else
                ' When recipientsJson is not empty it is read as recipients JSON, not as an amount.
                parObj.value = New RecipientTextBuilder(_managerProcedureId, "system", True, True).RecipientsFromJson(recipientsJson)
            End If
        End If

        ' Finds the decision.confirm_type row, which temporarily receives the continue-reason text
        ' for this procedure type.
        Dim ParameterRowVedom As InternalDS.PropsRow = FindPropsRowAlternate(Nothing)

        If ParameterRowVedom IsNot Nothing Then
            ParameterRowVedom.value = ProcedureContinueReasonHelper.GetTextByContinueReason(DBCommon.GetProcedureType(_procedureId, Nothing), _continueReason, _continueReasonText, ", ")
        End If

        Dim prow As InternalDS.PropsRow

        ' Rows still holding the selection placeholder are swapped for usable defaults: zero for
        ' the demanded sum, and a blank fill-in sentence for the first claim text.
        For Each prow In _generationContext.paramCache.Props
            Select Case prow.dataname
                Case "creditor.demandedsum"
                    If prow.value = "Выбрать…" Then
                        prow.value = "0"
                    End If
                Case "creditor.claims.1"
                    If prow.value = "Выбрать…" Then
                        Dim sb As New StringBuilder
                        sb.Append("__.__.____ г. ________________ направил в ________________ требование о включении в ____________ очередь ")
                        sb.Append("реестра требований кредиторов должника задолженности в общей сумме ____________ рублей.")
                        prow.value = sb.ToString()
                    End If
            End Select
            Trace.WriteLine(prow.dataname, prow.value)
        Next

        Dim isDocumentGenerated As Boolean = False
        ' showRepresentative decides signature handling; SyncSignatureParameters gets it by
        ' reference together with the signature rows.
        Dim IsSigningIsExists = showRepresentative
        Dim signatureRows As ArrayList = Nothing
        SyncSignatureParameters(IsSigningIsExists, signatureRows)

        ' Stays Nothing on the confirm-dialog path, so the later delete check sees Guid.Empty and
        ' deletes nothing.
        Dim documentArchiveId As Guid? = Nothing

        ' Analytics failures are only logged, so they never stop document generation.
        Try
            ' The event is sent only when the manager-signature checkbox is both visible and
            ' enabled; showRepresentative picks which event is sent.
            If Me.cbAddManagerSign.Visible And Me.cbAddManagerSign.Enabled Then
                If showRepresentative Then
                    GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа с подписью АУ", "Документ с подписью АУ")
                Else
                    GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа без подписи АУ", "Документ без подписи АУ")
                End If
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при отправке события о генерации документа с подписью АУ: {0}", ex)
        End Try

        If isSendMailOutMessage Then
            ' An empty address becomes Nothing, so only a real address is written into the
            ' mail_out row.
            Dim addressEMail As String = IIf(String.IsNullOrEmpty(defaultEmailAddress), Nothing, defaultEmailAddress)
            If Not String.IsNullOrEmpty(addressEMail) Then
                Dim dictValues As New Dictionary(Of String, String)
                dictValues.Add("mail_out", addressEMail)
                Dim rows As New ArrayList
                rows.Add(_generationContext.paramCache.Props)
                ApplyDictionaryValues(dictValues, rows)
            End If
        End If

        LoadArchive()

        ' Three paths follow. With mail-out checked and grid rows present, recipients are
        ' confirmed and mail-outs are created. With mail-out checked and an empty grid, a draft is
        ' generated and moved to the registry. With mail-out unchecked, the same registry flow
        ' runs but is linked by mail type.
        If cbMailOut.Checked Then
            If HasMailOutRowInGrid() Then
                Dim mailContact = GetRecipients()
                ' With no recipients, this whole branch does nothing, and the final block below
                ' still generates the document.
                If mailContact.Length > 0 Then
                    ' Each array holds three word forms; GetNumEnding picks one by count, so the
                    ' prompt agrees with the number of entries.
                    Dim PacketEndings = {"запись", "записи", "записей"}
                    Dim addToPacketEndings = {"будет добавлена", "будет добавлено", "будет добавлено"}
                    Dim piF As New StringBuilder
                    Dim mailCount = mailContact.Length
                    ' The next mail number is shown in the prompt only for a single recipient;
                    ' multi-recipient prompts show just the count.
                    Dim mailNumber = MailOutBO.GetNextMailNumber(_managerProcedureId, Nothing)
                    If mailContact.Length > 1 Then
                        piF.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(mailCount, addToPacketEndings), mailCount)
                        piF.AppendFormat(vbCrLf + "{0}. Продолжить?", StringUtils.GetNumEnding(mailCount, PacketEndings))
                    ElseIf mailContact.Length = 1 Then
                        piF.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(mailCount, addToPacketEndings), mailCount)
                        piF.AppendFormat(vbCrLf + "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(mailCount, PacketEndings), mailNumber)
                    End If

                    ' If the user cancels, no mail number is written and no mail-outs are created.
                    ' isDocumentGenerated stays False, so the document is still generated below.
                    If Alert.OkCancel(Me, piF.ToString) Then
                        If Not String.IsNullOrEmpty(mailNumber) Then
                            Dim dict As New Dictionary(Of String, String)
                            dict.Add("mail_out", mailNumber)
                            Dim rows As New ArrayList
                            rows.Add(_generationContext.paramCache.Props)
                            ApplyDictionaryValues(dict, rows)
                        End If
                        ' The mail-outs reference the first document row of the group, both by its
                        ' name and by its document id.
                        Dim documentGroup As DocumentDS = BO.DocumentBO.GetById(documentGroupId)
                        Dim name As String = documentGroup.Document.Item(0).name
                        MailSender _
                            .CreateMailOuts(mailContact, False, False, name, PartyKind.Debtor, _
                                            RequestDescriptionBuilder.SpouseRelation.None, Nothing, documentGroup.Document.Item(0).document_id)
                    End If
                Else
                    isDocumentGenerated = True
                    ' First pass generates without the file-copy option, because the document may
                    ' have to be rebuilt once a mail number is known.
                    documentArchiveId = GenerationBO.GenerateDocument(_actionId, documentGroupId, _generator, documentDate,
                                                                      _generationContext.paramCache.Props, False, _sourceId,
                                                                      "", Launcher.Host.IsTrial, "")
                    ' A failed generation refreshes the tabs and leaves the method early, so the
                    ' restore steps at the end do not run.
                    If Not documentArchiveId.HasValue Then
                        ReloadDocumentTabs()
                        Exit Sub
                    End If
                    LoadArchive()
                    ' A returned number equal to the underscore placeholder means no real number
                    ' was assigned, so the draft is kept as it is.
                    Dim info_mail_out As MailOutResult = MoveArchivesToRegistry()
                    If Not info_mail_out Is Nothing Then
                        If Not String.IsNullOrEmpty(info_mail_out.MailNumber) AndAlso info_mail_out.MailNumber <> "________________" AndAlso info_mail_out.MailOutId <> Guid.Empty Then
                            Dim dictValues As New Dictionary(Of String, String)
                            Dim rows As New ArrayList
                            dictValues.Add("mail_out", info_mail_out.MailNumber)
                            rows.Add(_generationContext.paramCache.Props)
                            ApplyDictionaryValues(dictValues, rows)

                            ' The draft lacks the mail number, so it is deleted and regenerated
                            ' with the number written into mail_out, this time honouring
                            ' cbCopyFile.
                            BO.DocumentArchiveBO.Delete(documentArchiveId.Value)

                            documentArchiveId = GenerationBO.GenerateDocument(_actionId, documentGroupId, _generator, documentDate, _generationContext.paramCache.Props, cbCopyFile.Checked, _sourceId, "", Launcher.Host.IsTrial, "")
                            If Not documentArchiveId.HasValue Then
                                ReloadDocumentTabs()
                                Exit Sub
                            End If

                            Dim doc As MailOutDS = BO.MailOutBO.GetById(info_mail_out.MailOutId)
                            Dim row As MailOutDS.MailOutRow = doc.MailOut.FindBymail_id(info_mail_out.MailOutId)

                            ' Links the registry entry to the regenerated archive, so the mail
                            ' record points at the copy that carries its own number.
                            DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(documentArchiveId.Value), DBCommon.DBTypeEnum.Guid)
                            MailOutBO.Update(doc, Nothing, Nothing)

                            ' Puts the blank placeholder back so the next generation does not
                            ' reuse this mail number.
                            dictValues("mail_out") = "________________"
                            ApplyDictionaryValues(dictValues, rows)
                        End If
                    End If
                End If
            Else
                isDocumentGenerated = True
                documentArchiveId = GenerationBO.GenerateDocument(_actionId, documentGroupId, _generator,
                                                                  documentDate, _generationContext.paramCache.Props,
                                                                  False, _sourceId, "", Launcher.Host.IsTrial, "")

                If Not documentArchiveId.HasValue Then
                    ReloadDocumentTabs()
                    Exit Sub
                End If
                LoadArchive()
                Dim info_mail_out As MailOutResult = MoveArchivesToRegistry()
                If Not info_mail_out Is Nothing Then
                    ' Because of `<> Nothing`, an empty number is rejected along with the blank
                    ' placeholder; a missing mail id also skips relinking.
                    If info_mail_out.MailNumber <> "________________" And info_mail_out.MailNumber <> Nothing AndAlso info_mail_out.MailOutId <> Guid.Empty Then

                        Dim dictValues As New Dictionary(Of String, String)
                        Dim rows As New ArrayList
                        dictValues.Add("mail_out", info_mail_out.MailNumber)
                        rows.Add(_generationContext.paramCache.Props)
                        ApplyDictionaryValues(dictValues, rows)

                        BO.DocumentArchiveBO.Delete(documentArchiveId.Value)

                        documentArchiveId = GenerationBO.GenerateDocument(_actionId, documentGroupId, _generator,
                                                                          documentDate, _generationContext.paramCache.Props, cbCopyFile.Checked,
                                                                          _sourceId, "", Launcher.Host.IsTrial, "")
                        If Not documentArchiveId.HasValue Then
                            ReloadDocumentTabs()
                            Exit Sub
                        End If

                        ' Stays 0 when the group has no document row or its mail_type is null; no
                        ' case below matches 0, so no registry record is linked then.
                        Dim mailTypeValue As Integer = 0

                        Dim docGroup As DocumentDS = BO.DocumentBO.GetById(documentGroupId)
                        If Not IsNothing(docGroup) AndAlso docGroup.Document.Count > 0 Then
                            Dim row As DocumentDS.DocumentRow = docGroup.Document(0)
                            If Not row.Ismail_typeNull() Then
                                mailTypeValue = CInt(row.mail_type)
                                ' A stored mail type of 0 is treated as ordinary document mail.
                                If mailTypeValue = 0 Then mailTypeValue = MailType.DocumentMail
                            End If
                        End If

                        ' Each mail type has its own registry table, so the archive link must be
                        ' written through the matching data set and BO.
                        Select Case mailTypeValue
                            Case MailType.OrderMail

                                Dim doc As MailOrderDS = BO.MailOrderBO.GetById(info_mail_out.MailOutId)
                                Dim row As MailOrderDS.MailOrderRow = doc.MailOrder.FindBymail_id(info_mail_out.MailOutId)

                                DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(documentArchiveId.Value), DBCommon.DBTypeEnum.Guid)
                                BO.MailOrderBO.Update(doc)

                            Case MailType.DocumentMail

                                Dim doc As MailOutDS = BO.MailOutBO.GetById(info_mail_out.MailOutId)
                                Dim row As MailOutDS.MailOutRow = doc.MailOut.FindBymail_id(info_mail_out.MailOutId)

                                DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(documentArchiveId.Value), DBCommon.DBTypeEnum.Guid)
                                BO.MailOutBO.Update(doc, Nothing, Nothing)

                            Case MailType.CourtDelivery

                                Dim doc As MailOtherDS = BO.MailOtherBO.GetById(info_mail_out.MailOutId)
                                Dim row As MailOtherDS.MailOtherRow = doc.MailOther.FindBymail_id(info_mail_out.MailOutId)

                                DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(documentArchiveId.Value), DBCommon.DBTypeEnum.Guid)
                                BO.MailOtherBO.Update(doc)

                        End Select

                        dictValues("mail_out") = "________________"
                        ApplyDictionaryValues(dictValues, rows)
                    End If
                End If
            End If
        End If

        ' Covers the confirm-dialog path and any path that did not generate. A previous archive
        ' id, when present, is removed before final generation with the copy option.
        If Not isDocumentGenerated Then
            If documentArchiveId.GetValueOrDefault() <> Guid.Empty Then
                BO.DocumentArchiveBO.Delete(documentArchiveId.Value)
            End If
            documentArchiveId = GenerationBO.GenerateDocument(_actionId, documentGroupId, _generator, documentDate,
                                              _generationContext.paramCache.Props, cbCopyFile.Checked, _sourceId, "", Launcher.Host.IsTrial, "")

            If Not documentArchiveId.HasValue Then
                ReloadDocumentTabs()
                Exit Sub
            End If
        End If

        LoadArchive()
        ' The flag passed to OpenDocument is true only when the manager's name equals one fixed
        ' name string.
        Dim debtName As Boolean = IIf(ManagerBO.GetManagerName(_managerId, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False)
        GenerationBO.OpenDocument(documentArchiveId.Value, Launcher.Host.IsTrial,
                                  debtName, False, "", _sourceId)

        ' Restores the recipients row to a short summary. AcceptChanges then keeps these temporary
        ' edits from being tracked as pending changes to the cache.
        If Not parObj Is Nothing Then
            parObj.value = RecipientsBuilder.GetRecipientsSummary(CType(_generationContext.mailOutList, IEnumerable(Of RecipientsModel)))
            _generationContext.paramCache.Props.AcceptChanges()
        End If
        If Not ParameterRowVedom Is Nothing Then
            ' The continue-reason row gets back the form's note text after generation.
            ParameterRowVedom.value = ContinueReasonNote
            _generationContext.paramCache.Props.AcceptChanges()
        End If


    End Sub

    ''' <summary>
    ''' Returns an empty array instead of Nothing, so callers can test Length directly; a non-null
    ''' list is expected to already be a RecipientsModel array.
    ''' </summary>
    Private Function GetRecipients() As RecipientsModel()
        If _generationContext.mailOutList Is Nothing Then
            Return New RecipientsModel(-1) {}
        Else
            Return CType(_generationContext.mailOutList, RecipientsModel())
        End If
    End Function


    ''' <summary>
    ''' True when the parameter grid has at least one non-null data row; the rows themselves are not
    ''' inspected.
    ''' </summary>
    Private Function HasMailOutRowInGrid() As Boolean
        Dim del_it = From row As Xceed.Grid.DataRow In ctlParamGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)()
                Where row IsNot Nothing

        If del_it.FirstOrDefault IsNot Nothing Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Without a list, searches the shared cache for object.employee. With a list, treats its first
    ''' item as a props table and searches for object-employee. An empty list gives Nothing.
    ''' </summary>
    Private Function FindPropsRow(Optional ByVal propsList As ArrayList = Nothing) As InternalDS.PropsRow
        If propsList Is Nothing Then
            Return _generationContext.paramCache.Props.FirstOrDefault(Function(row As InternalDS.PropsRow)
                                                                          Return row.dataname = "object.employee"
                                                                      End Function)
        ElseIf propsList.Count > 0 Then
            Dim pd As InternalDS.PropsDataTable = CType(propsList.Item(0), InternalDS.PropsDataTable)
            Return pd.FirstOrDefault(Function(row As InternalDS.PropsRow)
                                         Return row.dataname = "object-employee"
                                     End Function)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Same lookup scheme as FindPropsRow, for decision.confirm_type in the shared cache or
    ''' decision-confirm_type in a passed table.
    ''' </summary>
    Private Function FindPropsRowAlternate(Optional propsList As ArrayList = Nothing) As InternalDS.PropsRow
        If propsList Is Nothing Then
            Return _generationContext.paramCache.Props.FirstOrDefault(Function(row As InternalDS.PropsRow) row.dataname = "decision.confirm_type")
        ElseIf propsList.Count > 0 Then
            Dim pd As InternalDS.PropsDataTable = CType(propsList.Item(0), InternalDS.PropsDataTable)
            Return pd.FirstOrDefault(Function(row As InternalDS.PropsRow) row.dataname = "decision-confirm_type")
        Else
            Return Nothing
        End If
    End Function

End Class
End Namespace
