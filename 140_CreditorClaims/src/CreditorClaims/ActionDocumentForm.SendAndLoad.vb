' Generates documents from a template for the current action and, on request, registers them in
' the outgoing-mail registry, alongside the form's load and save logic. When the new-generation
' setting is on, both generation methods hand everything to DocumentGenerator2. Otherwise they
' fill parameter rows, generate through GenerationBO and reload the archive grid. If a real mail
' number comes back, they merge it into the parameters, delete and regenerate the document so it
' carries that number, and point the registry row's original_document_id at the new archive id.
' The cbCopyFile, cbMailOut and cbAddManagerSign check boxes steer every path. Loading runs
' OnFormLoad, LoadForm, LoadDocumentItems and LoadArchive in that order, and the OK button saves
' the action status through GetMainPropRow.
Imports System.Text

Imports OBVEVO.Common
Imports OBVEVO.Common.Util
Imports OBVEVO.Common.Alert
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.BO

Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.RecipientsSerialization

Imports GARTARO.Data.CS.ProcedureContinueReason
Imports App.Interop
Imports App.Tuples

Namespace CreditorClaims
    Partial Public Class ActionDocumentForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Passed as the owner argument to every GenerationBO generate and open call in this file.
        ''' </summary>
        Private _ownerId As Guid


#Region " Generate Report "

        ''' <summary>
        ''' Builds one merged document for all contacts. On the new path, nothing else happens here
        ''' unless archive saving is enabled, in which case only the grid is reloaded. On the old
        ''' path, the document is opened for editing at the end, whether or not mail-out is checked.
        ''' </summary>
        Private Sub GenerateAndSendDocuments(ByVal templateID As Guid, ByVal contacts As ArrayList, ByVal documentDate As DateTime, ByVal propsList As ArrayList, ByVal additionalItems As ArrayList, Optional ByVal infoText As String = "")
            If Not Settings.Instance.OldDocumentGenerationWithDocumentArchive Then
                ' The new generator gets all form state at once, including the check box values
                ' and this form as owner window.
                DocumentGenerator2.GenerateMergedDocument(_generationContext, _generator, _actionId, InternalData, MailSender, _continueReason, _continueReasonText, ContinueReasonNote, cbCopyFile.Checked, cbMailOut.Checked, IsRecepientCourt, templateID, contacts, documentDate, propsList, additionalItems, infoText, cbAddManagerSign.Checked, Me)
                If Settings.Instance.SaveDocumentInDocumentArchive Then
                    LoadArchive()
                    Return
                End If
            Else
                ' 1. Формируем настройки для генерации отчёта

                Dim cpConcatField As InternalDS.PropsRow = FindPropsRow(propsList)
                ' Fills the row FindPropsRow returns with the display text of the current
                ' recipients; if no such row is found, the step is skipped.
                If Not cpConcatField Is Nothing Then
                    cpConcatField.value = RecipientsBuilder.GetRecipientsDisplay(_managerProcedureId, templateID, _generator.GetDocumentExtend, GetRecipients())
                End If

                ' Fills the continue-reason row with text for this procedure's type, the chosen
                ' reason and its free text, joined with ", ".
                Dim CpConcatFieldReason As InternalDS.PropsRow = FindPropsRowAlternate(Nothing)
                If Not CpConcatFieldReason Is Nothing Then
                    CpConcatFieldReason.value = ProcedureContinueReasonHelper.GetTextByContinueReason(DBCommon.GetProcedureType(_procedureId, Nothing), _continueReason, _continueReasonText, ", ")
                End If

                ' Works on the shared parameter cache, not on propsList. A demanded sum still
                ' holding the picker placeholder text would be merged literally, so it is replaced
                ' with "0".
                For Each paramcollectionrow As InternalDS.PropsRow In _generationContext.paramCache.Props
                    Dim dataname As String = paramcollectionrow.dataname

                    If dataname = "creditor.demandedsum" AndAlso paramcollectionrow.value = "Выбрать…" Then
                        paramcollectionrow.value = "0"
                    End If
                Next
                ' Brings the signature parameters in line with the check box before generation, so
                ' the merged document reflects the current choice.
                SyncSignatureParameters(cbAddManagerSign.Checked, propsList)

                ' Holds the archive id of the generated document. It is replaced if the document
                ' is regenerated with a mail number, and it is the id that gets opened at the end.
                Dim documentGuid As Guid
                'Генерим
                documentGuid = GenerationBO.GenerateMoreInSingleDocument(_managerProcedureId, _managerId, _procedureId, _actionId, templateID, contacts, ObjectId, additionalItems, documentDate, propsList, cbCopyFile.Checked, _ownerId, infoText)

                ' Reloads the archive before registry work, because MoveArchivesToRegistry acts on
                ' the grid selection and row 0 is selected first.
                LoadArchive()
                'Пытаемся перенести в реестр исходящей корреспонденции
                If cbMailOut.Checked Then
                    'Кладём данные в реестр исходящей корреспонденции
                    ctlArchiveGrid.Select(0)
                    ' Returns Nothing, or a result carrying the assigned mail number and the
                    ' registry row id.
                    Dim doc As MailOutResult = MoveArchivesToRegistry()
                    ' Goes on only for a real number: the blank underscore placeholder, Nothing
                    ' and an empty string all fail (VB treats Nothing as "" in string
                    ' comparisons), and so does an empty registry id.
                    If doc IsNot Nothing AndAlso (doc.MailNumber <> "________________" And doc.MailNumber <> Nothing) AndAlso Not doc.MailOutId = Guid.Empty Then
                        ' The mail_out merge field is applied to the shared parameter cache,
                        ' wrapped in a one-item list. The document without a number is then
                        ' deleted and regenerated, so the archived copy shows the registry number.
                        Dim mergeFields As New Dictionary(Of String, String)
                        mergeFields.Add("mail_out", doc.MailNumber)
                        Dim repdsch As New ArrayList
                        repdsch.Add(_generationContext.paramCache.Props)
                        ApplyDictionaryValues(mergeFields, repdsch)
                        'Удаляем существующий документ из документ-архива
                        DocumentArchiveBO.Delete(documentGuid)
                        'Создаем новый
                        documentGuid = GenerationBO.GenerateMoreInSingleDocument(_managerProcedureId, _managerId, _procedureId, _actionId, templateID, contacts, ObjectId, additionalItems, documentDate, propsList, cbCopyFile.Checked, _ownerId, infoText)
                        ' The template's mail_type picks the registry table. An explicit Undefined
                        ' maps to MailOut, while a null mail_type leaves docTypeFrom at 0 and
                        ' reaches the Select unchanged.
                        Dim docTypeFrom As Integer = 0
                        Dim docum = DocumentBO.GetById(templateID).Document(0)
                        If Not docum.Ismail_typeNull Then
                            docTypeFrom = docum.mail_type
                            If docTypeFrom = DBCommon.MailTypeEnum.Undefined Then docTypeFrom = DBCommon.MailTypeEnum.MailOut
                        End If

                        ' Each case loads the registry dataset by the mail id, points
                        ' original_document_id at the regenerated archive document and saves the
                        ' dataset.
                        Select Case docTypeFrom
                            Case DBCommon.MailTypeEnum.MailOrder
                                Dim dsMailOrder = MailOrderBO.GetById(doc.MailOutId)
                                Dim mailOrderRow = dsMailOrder.MailOrder.FindBymail_id(doc.MailOutId)
                                Dim mailOrder = dsMailOrder.MailOrder
                                SetDbValue(mailOrderRow, "original_document_id", FormatGuid(documentGuid), DBTypeEnum.Guid)
                                MailOrderBO.Update(dsMailOrder)
                            Case DBCommon.MailTypeEnum.MailOut
                                Dim mailOut = MailOutBO.GetById(doc.MailOutId)
                                Dim mailOutRow = mailOut.MailOut.FindBymail_id(doc.MailOutId)
                                Dim mailOutTable = mailOut.MailOut
                                SetDbValue(mailOutRow, "original_document_id", FormatGuid(documentGuid), DBTypeEnum.Guid)
                                MailOutBO.Update(mailOut)
                            Case DBCommon.MailTypeEnum.MailOther
                                Dim dsMailOther = MailOtherBO.GetById(doc.MailOutId)
                                Dim mailOtherRow = dsMailOther.MailOther.FindBymail_id(doc.MailOutId)
                                Dim mailOther = dsMailOther.MailOther
                                SetDbValue(mailOtherRow, "original_document_id", FormatGuid(documentGuid), DBTypeEnum.Guid)
                                MailOtherBO.Update(dsMailOther)
                        End Select
                        ' Puts the placeholder back in the shared cache, so later generations from
                        ' the same cache do not reuse this number.
                        mergeFields.Item("mail_out") = "________________"
                        ApplyDictionaryValues(mergeFields, repdsch)
                    End If

                End If
                'Открываем документ на редактирование
                Dim isTestManager As Boolean = IIf(ManagerBO.GetManagerName(_managerId).Equals("Тестов Тест Тестович"), True, False)
                GenerationBO.OpenDocument(documentGuid, Launcher.Host.IsTrial, isTestManager, False, "", _ownerId)
                ' Reloads again so the grid shows the regenerated document.
                LoadArchive()
            End If
        End Sub

        ''' <summary>
        ''' Generates per-contact documents, or one document for all contacts when
        ''' generateWhenAllforOne is set. The switches useDocumentIds, useUserIds and
        ''' needDocumentFromArchive choose which context id list feeds each registry entry.
        ''' </summary>
        Private Sub GenerateDocumentsForContacts(ByVal templateID As Guid, ByVal documentDate As DateTime, ByVal contacts As ArrayList, ByVal propsList As ArrayList, Optional ByVal useDocumentIds As Boolean = False, Optional ByVal useUserIds As Boolean = False, Optional ByVal needDocumentFromArchive As Boolean = False, Optional ByVal generateWhenAllforOne As Boolean = False)

            If Not Settings.Instance.OldDocumentGenerationWithDocumentArchive Then
                ' The contact list must hold only strings, because it is cast to String() for the
                ' new generator.
                DocumentGenerator2.GenerateDocumentsForContacts(_generationContext, _generator, _managerProcedureId, _actionId, cbAddManagerSign.Checked, cbCopyFile.Checked, cbMailOut.Checked, InternalData, MailSender, IsRecepientCourt, templateID, DirectCast(contacts.ToArray(GetType(String)), String()), propsList, useDocumentIds, useUserIds, needDocumentFromArchive, generateWhenAllforOne, Me)
                If Settings.Instance.SaveDocumentInDocumentArchive Then
                    LoadArchive()
                    Return
                End If
            Else
                'Определяем шаблон документа списка контактов рассылки
                Dim cpConcatField As InternalDS.PropsRow = FindPropsRow(propsList)
                If Not cpConcatField Is Nothing Then
                    cpConcatField.value = RecipientsBuilder.GetRecipientsDisplay(_managerProcedureId, templateID, _generator.GetDocumentExtend, GetRecipients())
                End If

                ' 2. Формируем входные данные
                SyncSignatureParameters(cbAddManagerSign.Checked, propsList)

                ' The net effect is that _NeedToCopyFile equals Not cbMailOut.Checked. Copy plus
                ' mail gives False, copy only gives True, mail only stays False and neither gives
                ' True. All-for-one then forces it to True.
                Dim _NeedToCopyFile = cbCopyFile.Checked
                If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                    _NeedToCopyFile = False
                End If
                If Not cbCopyFile.Checked AndAlso Not cbMailOut.Checked Then
                    _NeedToCopyFile = True
                End If
                Dim _NeedToGetDocumentName As Boolean
                ' The name is only needed when documents go to the registry one by one, so
                ' all-for-one turns it off. The value is passed negated to the generator.
                _NeedToGetDocumentName = IIf(generateWhenAllforOne, False, cbMailOut.Checked)
                If generateWhenAllforOne Then
                    _NeedToCopyFile = True
                End If

                ' Left empty in all-for-one mode, where the single document is generated at the
                ' end, after the registry prompt.
                Dim documentGuids As New List(Of Guid)
                ' contacts.Count - 1 is passed as the index argument; for an empty contact list
                ' that is -1.
                If Not generateWhenAllforOne Then
                    'Генерим список Контактов рассылки
                    documentGuids = GenerationBO.GenerateDocumentForListContact(
                                                                        _managerProcedureId,
                                                                        _managerId,
                                                                        _procedureId,
                                                                        _actionId,
                                                                        templateID,
                                                                        ObjectId,
                                                                        _generator,
                                                                        documentDate,
                                                                        contacts,
                                                                        propsList,
                                                                        cbCopyFile.Checked,
                                                                        _ownerId,
                                                                        Settings.Instance.ASomeContactInPackage,
                                                                        Not _NeedToGetDocumentName,
                                                                        contacts.Count - 1,
                                                                        _NeedToCopyFile)
                End If

                ' The grid must be refreshed before the registry loop, which selects row 0.
                LoadArchive()

                Dim planDocId As MailOutResult 'Документ в Реестре почтовой корреспонденции
                ' lng walks contacts and the context id lists in step with documentGuids, one step
                ' per generated document.
                Dim lng = 0
                ' A one-item contact list, reused to regenerate the single contact currently being
                ' processed.
                Dim langString As New ArrayList(1)
                langString.Add(String.Empty)
                ' Once set, later iterations stop reading arCCIds and take ids from arCIds.
                Dim goCrcAsOne As Boolean = False
                'Пытаемся перенести в реестр исходящей корреспонденции
                If Not generateWhenAllforOne Then
                    ' A No answer skips all registry work; the documents stay as generated.
                    If cbMailOut.Checked AndAlso YesNo(Me, "Перенести выбранные документы в реестр исходящей корреспонденции?") Then
                        Dim docsMailOut As New List(Of Dictionary(Of String, String))
                        Dim packageMails As New List(Of KeyValuePair(Of Integer, Guid))
                        Dim packageMailType As Integer = 0
                        Dim crdName As String = String.Empty
                        Dim crdAdres As String = String.Empty
                        ' Id choice: document ids, then user ids, then arCCIds entries (with name
                        ' and address) first, followed by arCIds offset by the arCCIds count. For
                        ' example, with 2 arCCIds entries, lng = 2 reads arCIds(0).
                        For Each FollowdocumentGuid As Guid In documentGuids
                            Dim documentGuid As Guid
                            If useDocumentIds Then
                                documentGuid = _generationContext.arDIds(lng)
                            ElseIf useUserIds Then
                                documentGuid = _generationContext.arUSIds(lng)
                            ElseIf lng < _generationContext.arCCIds.Count AndAlso goCrcAsOne = False Then
                                Dim memberInfo = _generationContext.arCCIds(lng)
                                documentGuid = memberInfo.Id
                                crdName = memberInfo.FullName
                                crdAdres = memberInfo.Address
                                ' Each arCCIds entry makes the registry code take the document
                                ' from the archive.
                                needDocumentFromArchive = True
                            Else
                                'Если во входных данных есть КУ и КДЛ, тогда отключаем поиск КУ
                                If _generationContext.arCCIds.Count > 0 AndAlso _generationContext.arCIds.Count > 0 Then
                                    ' When both lists have entries, the archive lookup is turned
                                    ' off for the arCIds part.
                                    goCrcAsOne = True
                                    needDocumentFromArchive = False
                                End If
                                Dim index = lng - _generationContext.arCCIds.Count
                                documentGuid = _generationContext.arCIds(index)
                            End If
                            ' Set before lng is increased, so lng - 1 below still refers to this
                            ' contact.
                            langString(0) = contacts.Item(lng)
                            lng = lng + 1

                            ctlArchiveGrid.Select(0)

                            Dim isThereAnyContact = False
                            ' Tells CreateRegistryEntries whether the whole list is a single
                            ' contact.
                            If contacts.Count = 1 Then
                                isThereAnyContact = True
                            End If
                            If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                                _NeedToCopyFile = False
                            End If

                            ' Creates or updates the registry entry for this document, using the
                            ' chosen source id and, for arCCIds members, their name and address.
                            planDocId = CreateRegistryEntries(documentGuid, FollowdocumentGuid, useDocumentIds, isThereAnyContact, needDocumentFromArchive, crdName, crdAdres)
                            'Добавление или изменение данных в реестре исходящей корреспонденции
                            If planDocId IsNot Nothing AndAlso (planDocId.MailNumber <> "________________" And planDocId.MailNumber <> Nothing) AndAlso Not planDocId.MailOutId = Guid.Empty Then
                                Dim mergeFields As New Dictionary(Of String, String)
                                mergeFields.Add("mail_out", planDocId.MailNumber)
                                ' In package mode the numbers are collected for one combined merge
                                ' after the loop, instead of regenerating per contact.
                                If Settings.Instance.ASomeContactInPackage Then
                                    docsMailOut.Add(mergeFields)
                                End If
                                ' Merged into propsList, so the regenerated document, or the
                                ' package later, carries the number.
                                ApplyDictionaryValues(mergeFields, propsList)
                                'Удаляем существующий документ из документ-архива
                                DocumentArchiveBO.Delete(FollowdocumentGuid)

                                'Создаем новый
                                If Not Settings.Instance.ASomeContactInPackage Then
                                    ' Regenerates only this contact, at index lng - 1, and takes
                                    ' the first returned id. Assigning it to the loop variable
                                    ' lets the registry update below use the new id.
                                    FollowdocumentGuid = GenerationBO.GenerateDocumentForListContact(
                                                                                        _managerProcedureId,
                                                                                        _managerId,
                                                                                        _procedureId,
                                                                                        _actionId,
                                                                                        templateID,
                                                                                        ObjectId,
                                                                                        _generator,
                                                                                        documentDate,
                                                                                        langString,
                                                                                        propsList,
                                                                                        cbCopyFile.Checked,
                                                                                        _ownerId,
                                                                                        Settings.Instance.ASomeContactInPackage,
                                                                                        True,
                                                                                        lng - 1,
                                                                                        True)(0)
                                End If

                                ' Works out the registry table exactly as in the merged path.
                                Dim docTypeFrom As Integer = 0
                                Dim docum = DocumentBO.GetById(templateID).Document(0)
                                If Not docum.Ismail_typeNull Then
                                    docTypeFrom = docum.mail_type
                                    If docTypeFrom = DBCommon.MailTypeEnum.Undefined Then docTypeFrom = DBCommon.MailTypeEnum.MailOut
                                End If
                                ' Points the registry row at the current FollowdocumentGuid and
                                ' saves it.
                                Select Case docTypeFrom
                                    Case DBCommon.MailTypeEnum.MailOrder
                                        Dim mailOrder = MailOrderBO.GetById(planDocId.MailOutId)
                                        Dim mailOrderRow = mailOrder.MailOrder.FindBymail_id(planDocId.MailOutId)
                                        Dim mailOrderTable = mailOrder.MailOrder
                                        SetDbValue(mailOrderRow, "original_document_id", FormatGuid(FollowdocumentGuid), DBTypeEnum.Guid)
                                        MailOrderBO.Update(mailOrder)
                                    Case DBCommon.MailTypeEnum.MailOut
                                        Dim mailOut = MailOutBO.GetById(planDocId.MailOutId)
                                        Dim mailOutRow = mailOut.MailOut.FindBymail_id(planDocId.MailOutId)
                                        Dim mailOutTable = mailOut.MailOut
                                        SetDbValue(mailOutRow, "original_document_id", FormatGuid(FollowdocumentGuid), DBTypeEnum.Guid)
                                        MailOutBO.Update(mailOut)
                                    Case DBCommon.MailTypeEnum.MailOther
                                        Dim mailOther = MailOtherBO.GetById(planDocId.MailOutId)
                                        Dim mailOtherRow = mailOther.MailOther.FindBymail_id(planDocId.MailOutId)
                                        Dim mailOtherTable = mailOther.MailOther
                                        SetDbValue(mailOtherRow, "original_document_id", FormatGuid(FollowdocumentGuid), DBTypeEnum.Guid)
                                        MailOtherBO.Update(mailOther)

                                End Select

                                If Settings.Instance.ASomeContactInPackage Then
                                    ' Remembers the contact index and the registry id, so the row
                                    ' can be linked to the package document with the same index.
                                    ' packageMailType keeps the last iteration's type.
                                    packageMails.Add(New KeyValuePair(Of Integer, Guid)(lng - 1, planDocId.MailOutId))
                                    packageMailType = docTypeFrom
                                End If

                                If Not Settings.Instance.ASomeContactInPackage Then
                                    'Если нужно класть в реестр по одному контакту рассылки на одно действие
                                    mergeFields.Item("mail_out") = "________________"
                                    ' Clears the number before the next contact, so each
                                    ' regenerated document carries only its own number.
                                    ApplyDictionaryValues(mergeFields, propsList)
                                End If


                            End If

                        Next
                        If Settings.Instance.ASomeContactInPackage Then
                            ' All collected numbers are merged at once, and then a single package
                            ' for all contacts is generated with index 0.
                            ApplyDictionaryListValues(docsMailOut, propsList)

                            Dim packageIds As List(Of Guid) = GenerationBO.GenerateDocumentForListContact(_managerProcedureId, _managerId, _procedureId, _actionId, templateID, ObjectId, _generator, documentDate, contacts, propsList, cbCopyFile.Checked, _ownerId, Settings.Instance.ASomeContactInPackage, True, 0, True)
                            ' With cbCopyFile the package is not archived and no ids come back.
                            For Each pm As KeyValuePair(Of Integer, Guid) In packageMails
                                ' Links each registry row to the package id at its contact index,
                                ' skipping indexes past the returned list.
                                If pm.Key < packageIds.Count Then SetOriginalDocumentId(packageMailType, pm.Value, packageIds(pm.Key))
                            Next
                        End If

                    End If
                ElseIf cbMailOut.Checked Then
                    ' Holds three word forms each; GetNumEnding picks one by count to build the
                    ' confirmation text.
                    Dim recordWords As String() = New String() {"запись", "записи", "записей"}
                    Dim creationPrefixes As String() = New String() {"будет добавлена", "будет добавлено", "будет добавлено"}

                    Dim sb As New StringBuilder
                    Dim rModels = GetRecipients()
                    Dim rModelsCount As Integer = rModels.Length
                    ' The next registry number is fetched before confirmation and shown only when
                    ' there is exactly one recipient.
                    Dim docId = MailOutBO.GetNextMailNumber(_managerProcedureId)
                    If rModels.Length > 1 Then
                        sb.AppendFormat("В реестр исходящей корреспонденции {0} {1}", GetNumEnding(rModelsCount, creationPrefixes), rModelsCount)
                        sb.AppendFormat(vbNewLine + "{0}. Продолжить?", GetNumEnding(rModelsCount, recordWords))
                    ElseIf rModels.Length = 1 Then
                        sb.AppendFormat("В реестр исходящей корреспонденции {0} {1}", GetNumEnding(rModelsCount, creationPrefixes), rModelsCount)
                        sb.AppendFormat(vbNewLine + "{0} под номером {1}. Продолжить?", GetNumEnding(rModelsCount, recordWords), docId)
                    End If

                    ' With no recipients, no message is shown and nothing is registered.
                    If rModels.Length > 0 AndAlso OkCancel(Me, sb.ToString) Then
                        'Кладём данные в реестр исходящей корреспонденции
                        Dim mergeFields As New Dictionary(Of String, String)
                        ' Merged into propsList before the all-for-one generation below, so that
                        ' document carries the number.
                        mergeFields.Add("mail_out", docId)
                        ApplyDictionaryValues(mergeFields, propsList)
                        Dim docDs As DocumentDS = DocumentBO.GetById(DocumentId)
                        ' Creates registry entries for all recipients, titled with the name of the
                        ' form's DocumentId document.
                        MailSender.CreateMailOuts(rModels, False, False, docDs.Document(0).name, PartyKind.Debtor, RequestDescriptionBuilder.SpouseRelation.None, Nothing, docDs.Document(0).document_id)
                    End If
                End If

                If generateWhenAllforOne Then
                    ' The single all-for-one generation runs after any mail number has been
                    ' merged; its returned ids are not used.
                    GenerationBO.GenerateDocumentForListContact(_managerProcedureId, _managerId, _procedureId, _actionId, templateID, ObjectId, _generator, documentDate, contacts, propsList, cbCopyFile.Checked, _ownerId, Settings.Instance.ASomeContactInPackage, Not _NeedToGetDocumentName, contacts.Count - 1, _NeedToCopyFile)
                End If

                LoadArchive()
            End If

        End Sub

        ''' <summary>
        ''' Sets original_document_id on the registry row of the given type; a type outside the
        ''' three cases changes nothing.
        ''' </summary>
        Private Sub SetOriginalDocumentId(ByVal docType As Integer, ByVal mailId As Guid, ByVal archiveId As Guid)
            Select Case docType
                Case DBCommon.MailTypeEnum.MailOrder
                    Dim mailOrder = MailOrderBO.GetById(mailId)
                    SetDbValue(mailOrder.MailOrder.FindBymail_id(mailId), "original_document_id", FormatGuid(archiveId), DBTypeEnum.Guid)
                    MailOrderBO.Update(mailOrder)
                Case DBCommon.MailTypeEnum.MailOut
                    Dim mailOut = MailOutBO.GetById(mailId)
                    SetDbValue(mailOut.MailOut.FindBymail_id(mailId), "original_document_id", FormatGuid(archiveId), DBTypeEnum.Guid)
                    MailOutBO.Update(mailOut)
                Case DBCommon.MailTypeEnum.MailOther
                    Dim mailOther = MailOtherBO.GetById(mailId)
                    SetDbValue(mailOther.MailOther.FindBymail_id(mailId), "original_document_id", FormatGuid(archiveId), DBTypeEnum.Guid)
                    MailOtherBO.Update(mailOther)
            End Select
        End Sub

        ''' <summary>
        ''' On OK, saves action changes. A declined save prompt or an exception sets DialogResult to
        ''' None, which keeps the form open.
        ''' </summary>
        Private Sub AddMailOutReference(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
            Try
                If Not GetMainPropRow(False) Then
                    DialogResult = System.Windows.Forms.DialogResult.None
                End If
            Catch ex As Exception
                ShowErrorBox(ex)
                DialogResult = System.Windows.Forms.DialogResult.None
            End Try
        End Sub

#End Region

#Region "Содержание формы. Общие методы"

        ''' <summary>
        ''' Loads the form, shows its documents with the caller's document chosen and loads that
        ''' document's parameters; the caller's callback then fills them, before anything is generated.
        ''' </summary>
        Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            LoadForm()
            ' Fills the document list state with the action's entries, with the caller's
            ' DocumentId chosen.
            _state.Init(ActionEntries, DocumentId)
            ehDocs.Child = _state
            ' Changing the current document reloads the parameter tab.
            AddHandler _state.State.OnChangeCurrentItem, AddressOf RefreshDocumentTab
            _reportState = New DocumentGridView(ctlParamGrid.Grid)
            ' Parameter edits go through EditParameterValue.
            ParamGridController = New DocumentGridController(_reportState, AddressOf EditParameterValue)
            ParamGridSettings = OBVEVO.Common.CS.UI.Helpers.GridHelper.FillGridSettings(New OBVEVO.Common.CS.USettings.GridSettings("DocumentParams", "", "", True), _reportState.DefaultColumns)
            ' Runs before the callback, so the callback sees the chosen document's parameters
            ' already loaded.
            RefreshDocumentTab()
            _onCompleted?.Invoke(Me)
        End Sub

        ''' <summary>
        ''' IsLoading and the wait cursor frame the whole load. IsLoaded is set before LoadArchive
        ''' and the detail loads.
        ''' </summary>
        Private Sub LoadForm()

            IsLoading = True
            Cursor = Cursors.WaitCursor

            ' Action and view data are loaded first; later steps read them.
            ActionData = ActionBO.GetById(_actionId)
            ViewData = ViewMngProcActionBO.GetOneById(_managerId, _procedureId, ObjectId, _actionId)

            'Формируем список документов, относящихся к действию
            LoadDocumentItems()

            IsLoaded = True

            LoadArchive()

            LoadActionDetails()

            ValidateDeadlineInputs()

            Cursor = Cursors.Default

            IsLoading = False

        End Sub

#End Region

#Region "Содержание формы. Методы необходимые для Вкладки Документы"

        ''' <summary>
        ''' Rebuilds ActionEntries from scratch, keeping only confirmation, request, on-building and
        ''' group-letter documents.
        ''' </summary>
        Private Sub LoadDocumentItems()
            ActionEntries.Clear()

            Dim documentDS As DocumentDS = DocumentBO.GetDocListByAction(_procedureId, _actionId)

            'Кэшируем данные о группах документов из справочников

            Dim docGroupValuesDS As DocumentGroupValuesDS = DocumentGroupValuesBO.GetAll()
            Dim docGroupValuesRow As DocumentGroupValuesDS.DocumentGroupValuesRow

            Dim docRow As DocumentDS.DocumentRow
            For Each docRow In documentDS.Document

                If docRow.type = DocumentType.Confirm OrElse docRow.type = DocumentType.Request OrElse _
                docRow.type = DocumentType.DocumentOnBuilding OrElse docRow.type = DocumentType.GroupLetter Then

                    ' Only the first group row for the document is checked.
                    docGroupValuesRow = docGroupValuesDS.DocumentGroupValues.FirstOrDefault(Function(docGr) docGr.document_id = docRow.document_id)

                    If docGroupValuesRow IsNot Nothing Then
                        If Not IgnoreBuildings Then
                            ' Unless IgnoreBuildings is set, documents whose group is in
                            ' DocumentsOnBuildings are hidden.
                            If DocumentGroupBO.DocumentsOnBuildings.Contains(docGroupValuesRow.documentgroup_id) Then
                                'Ничего не показываем
                                Continue For
                            End If
                        End If
                    End If
                    ActionEntries.Add(New DocumentItem(docRow.document_id, docRow.name, docRow.type))
                End If


            Next

        End Sub

        ''' <summary>
        ''' Saves done, hidden, report and deadline changes to the action status. It returns False
        ''' only when the prompt is declined and True otherwise, even when nothing changed.
        ''' SkipMsgBox skips the prompt, and exceptions reach the caller after the cursor is reset.
        ''' </summary>
        Private Function GetMainPropRow(ByVal SkipMsgBox As Boolean) As Boolean

            If (WasDone <> chkDone.Checked) OrElse _
               (chkDone.Checked AndAlso DeadlineChanged) OrElse _
               (ClearDeadlineText OrElse (WasHided <> chkHided.Checked) OrElse DocumentsChanged) Then

                If Not SkipMsgBox AndAlso Not OkCancel(Me, "Информация по мероприятию была изменена. Сохранить изменения?") Then
                    Return False
                End If

                Cursor = Cursors.WaitCursor

                Try

                    If WasDone <> chkDone.Checked OrElse ClearDeadlineText OrElse DeadlineChanged OrElse ClearDeadlineText OrElse (WasHided <> chkHided.Checked) OrElse DocumentsChanged Then

                        Dim actionStatusDS As ActionStatusDS = ActionStatusBO.GetByID(_managerProcedureId, _actionId)
                        ' Expects the status dataset to hold at least one row.
                        Dim actionStatusRow As ActionStatusDS.ActionStatusRow = actionStatusDS.ActionStatus(0)

                        actionStatusRow.done_action = chkDone.Checked
                        actionStatusRow.is_hided = chkHided.Checked

                        If actionStatusRow.done_action Then
                            ' The done date is parsed from the text box as a date only when the
                            ' action is marked done; otherwise it is nulled.
                            SetDbValue(actionStatusRow, "done_date", txtDate_Done.Text, DBTypeEnum.Date)
                        Else
                            actionStatusRow.Setdone_dateNull()
                        End If

                        If Not String.IsNullOrEmpty(txtActionReport.Text) Then
                            actionStatusRow.document_body = txtActionReport.Text
                        Else
                            actionStatusRow.Setdocument_bodyNull()
                        End If

                        'Меняем информацию об изменении срока действия
                        If ActionRow.a_deadline <> 2 Then
                            actionStatusRow.deadline_modified = DeadlineModified
                        End If

                        If DeadlineModified Then
                            SetDbValue(actionStatusRow, "planned_date", txtDeadline.Text, DBTypeEnum.Date)
                        Else
                            actionStatusRow.Setplanned_dateNull()
                        End If


                        ActionStatusBO.Update(actionStatusDS)

                        ' A null planned date deletes the action's appointments; otherwise they
                        ' are updated from the saved row for the current user.
                        If actionStatusRow.Isplanned_dateNull Then
                            'Удаляем все активности действия
                            AppointmentBO.DeleteByActionID(_managerProcedureId, _actionId)
                        Else
                            AppointmentBO.UpdateAppointmentByAction(_managerProcedureId, _actionId, actionStatusRow, WorkspaceState.CurrentUser)
                        End If

                    End If

                    ' Set only when the done state flipped; it is never reset here.
                    If WasDone <> chkDone.Checked Then
                        DoneChanged = True
                    End If

                Finally
                    Cursor = Cursors.Default
                End Try
            End If

            Return True

        End Function

#End Region

    End Class

End Namespace
