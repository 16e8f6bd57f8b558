' Turns archived documents, or the document now open, of a manager procedure into records in its
' outgoing, order and other-correspondence mail registers. The three Register methods gather the
' documents and take each one's register from its document's mail_type. Only the archive path with
' a recipient also looks up a name and address. Each document is then handed to
' CreateMailOutRecord, CreateMailOrderRecord or CreateMailOtherRecord. Each Create method offers
' to replace a record already made from the same original document, takes the procedure's next
' mail number and saves a new row. For a single document it also opens a properties dialog, and
' cancelling that dialog deletes the saved row.
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common.Util
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports GARTARO.UserPermission

Namespace ManagerProcedureForms
Partial Public Class ActionEditForm
    Inherits System.Windows.Forms.Form


#Region " Поля формы "


#End Region




#Region " Создание писем "


    ''' <summary>
    ''' Registers the selected archive rows for one recipient. recipientId is tried as a debtor debt
    ''' when bSpouseFolder is set, otherwise as the court when IsRecepientCourt holds, otherwise as
    ''' a contact. If no contact matches, the given fullName and address are used when
    ''' bUseGivenRecipient is set, and an assembly representative is used when it is not.
    ''' </summary>
    Private Function RegisterArchiveDocuments(ByVal recipientId As Guid, Optional originalDocumentId As Guid = Nothing,
                       Optional bSpouseFolder As Boolean = False, Optional bByConfig As Boolean = False, Optional bUseGivenRecipient As Boolean = False,
                       Optional ByVal fullName As String = "", Optional ByVal address As String = "") As MailOutResult

        Dim _obj As Integer
        Dim _selectedrows As List(Of MailRegistryEntry)
        Dim _result As MailOutResult = Nothing

        _selectedrows = GetSelectedArchiveRows(Me.ctlArchiveGrid)

        ' An empty selection shows a warning and returns Nothing before any recipient lookup.
        If Not _selectedrows.Any Then
            Alert.Warning(Me, "Нет документов для создания записи в реестре.")
            Return Nothing
        End If


        Dim _fullname As String = String.Empty
        Dim _address As String = String.Empty

        ' The recipient is resolved again for every row. ResolveArchiveRowParams first empties
        ' _fullname and _address, so a branch that finds nothing leaves them empty for
        ' ValidateTransferName to judge.
        For Each _srow In _selectedrows
            'Разбивка
            ResolveArchiveRowParams(_srow, _obj, _fullname, _address, True)

            'получаем получателей


            If bSpouseFolder Then
                ' Если это супружеская ячейка вычисляем фио
                Dim _debiotrdebtDS As DeptorsDebtDS
                ' In the spouse case recipientId is the key of a debtor debt. The first debt row
                ' supplies the debtor name and address, and with no row both stay empty.
                _debiotrdebtDS = DeptorDebtsBO.GetByID(recipientId)
                If _debiotrdebtDS.DeptorsDebt.Count > 0 Then
                    _fullname = _debiotrdebtDS.DeptorsDebt(0).DebitorName
                    _address = _debiotrdebtDS.DeptorsDebt(0).DebitorAddress
                End If

            ElseIf IsRecepientCourt Then
                'Если получатель суд
                _fullname = ManagerProcedureBO.GetCourtTitle(_managerId, _procedureId2, ContextId)
                ' For a court recipient the name is the court title, while the address comes from
                ' the contact of the procedure's manager record found by _procedureId.
                Dim _mprocDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_procedureId)
                If _mprocDS.ManagerProcedure.Count > 0 Then
                    'Берем адрес получателя из управляющего
                    Dim _manager As ManagerProcedureDS.ManagerProcedureRow = _mprocDS.ManagerProcedure(0)
                    ContactBO.GetById(_manager.contact_id)
                    Dim contactObj As ContactDS.ContactRow = ContactBO.GetById(_manager.contact_id).Contact.Item(0)
                    ' The second address set (post_index2, region2, city2, a_address2) is
                    ' preferred. The first set is used only when the short form of the second
                    ' comes out empty.
                    _address = StringUtils.Address(contactObj.post_index2,
                                                   contactObj.region2, contactObj.city2,
                                                   contactObj.a_address2, StringUtils.AddressForm.ShortForm)

                    If String.IsNullOrEmpty(_address) Then
                        _address = StringUtils.Address(contactObj.post_index,
                                                       contactObj.region1,
                                                       contactObj.city,
                                                       contactObj.a_address, StringUtils.AddressForm.ShortForm)
                    End If

                End If

            Else   ' Если это контакт
                Dim _contactListDS As ContactDS = ContactBO.GetById(recipientId)
                If _contactListDS.Contact.Count > 0 Then
                    Dim cont As ContactDS.ContactRow = _contactListDS.Contact(0)
                    ' A null or empty shortname falls back to ContactFullName. For example,
                    ' shortname "" gives the full name. The address follows the same
                    ' second-set-first rule as the court branch.
                    _fullname = If(cont.IsshortnameNull OrElse String.IsNullOrEmpty(cont.shortname), cont.ContactFullName, cont.shortname)
                    _address = StringUtils.Address(cont.post_index2,
                                                       cont.region2, cont.city2,
                                                       cont.a_address2, StringUtils.AddressForm.ShortForm)
                    If String.IsNullOrEmpty(_address) Then
                        _address = StringUtils.Address(cont.post_index,
                                                       cont.region1,
                                                       cont.city,
                                                       cont.a_address, StringUtils.AddressForm.ShortForm)
                    End If

                ElseIf bUseGivenRecipient Then
                    ' Reached only when recipientId matches no contact; the caller's name and
                    ' address are then taken as given.
                    _fullname = fullName
                    _address = address
                Else
                    ' With no contact and no given recipient, recipientId is read as an assembly
                    ' representative, and its first row supplies name and address.
                    Dim _assrepr As AssemblyRepresentativeDS.AssemblyRepresentativeRow
                    _assrepr = AssemblyRepresentativeBO.GetByID(recipientId).AssemblyRepresentative(0)
                    _fullname = _assrepr.name
                    _address = _assrepr.address
                End If
            End If

            'Проверка верности заполнения контрагента
            If Not ValidateTransferName(_obj, _fullname, _address, _srow.DocumentName, False) Then Return _result

            ' A failed ValidateTransferName check above ends the whole loop. It returns the
            ' previous row's result, or Nothing on the first row. Otherwise each row goes to the
            ' register named by its mail type, and a type matching no Case creates nothing.
            Select Case _obj
                Case DBCommon.TypeDocument.mail_other
                    ' Passing the total selected count makes every Create method open its
                    ' properties dialog only when exactly one row is selected.
                    _result = CreateMailOtherRecord(_srow.ManagerId, _srow.DocumentName, _srow.Deadline, _selectedrows.Count)
                Case DBCommon.TypeDocument.mail_out
                    ' For a Guid, comparing with Nothing compares with Guid.Empty. So a non-empty
                    ' originalDocumentId from the caller replaces the row's ManagerId as the
                    ' original document key for every row.
                    If originalDocumentId <> Nothing Then
                        _result = CreateMailOutRecord(originalDocumentId, _fullname, _address, _srow.Reference, _srow.Deadline, _selectedrows.Count, _srow.OwnerId, bByConfig)
                    Else

                        _result = CreateMailOutRecord(_srow.ManagerId, _fullname, _address, _srow.Reference, _srow.Deadline, _selectedrows.Count, _srow.OwnerId, bByConfig)
                    End If
                Case DBCommon.TypeDocument.mail_order
                    _result = CreateMailOrderRecord(_srow.ManagerId, _srow.DocumentName, _srow.Deadline, _selectedrows.Count)
            End Select

        Next _srow



        ' Only the last created record is returned; with several rows the earlier results are
        ' dropped.
        Return _result

    End Function

    ''' <summary>
    ''' Registers the selected archive rows with no recipient lookup, after a permission check and a
    ''' confirmation. Each mail_out row passes bByConfig True to CreateMailOutRecord.
    ''' </summary>
    Private Function RegisterSelectedDocuments() As MailOutResult

        Dim _obj As Integer
        Dim _selectrows As List(Of MailRegistryEntry)
        Dim _result As MailOutResult = Nothing

        ActionBO.GetById(_actionId).Action(0).manproc_id = _procedureId

        Dim bHasPermission As Boolean = True
        ' Permission is checked only when g_IsProPlus is set; otherwise bHasPermission stays True.
        If g_IsProPlus Then
            bHasPermission = PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
        End If
        If Not bHasPermission Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            Return _result
        End If

        _selectrows = GetSelectedArchiveRows(Me.ctlArchiveGrid)
        If Not _selectrows.Any Then
            Alert.Warning(Me, "Нет документов для создания записи в реестре.")
            Return _result
        End If

        ' The question is asked only after the selection check, so the user is never asked when
        ' there is nothing to register.
        If Not Alert.YesNo(Me, "Перенести выбранные документы в реестр?") Then
            Return _result
        End If

        Dim _fullname As String = String.Empty
        Dim _adress As String = String.Empty


        ' ResolveArchiveRowParams resets _fullname and _adress to empty and nothing here fills
        ' them, so every row is validated and saved with an empty recipient.
        For Each _srow In _selectrows
            'Разбивка

            ResolveArchiveRowParams(_srow, _obj, _fullname, _adress, True)


            If Not ValidateTransferName(_obj, _fullname, _adress, _srow.DocumentName, False) Then Return _result


            Select Case _obj
                Case DBCommon.TypeDocument.mail_other
                    _result = CreateMailOtherRecord(_srow.ManagerId, _srow.DocumentName, _srow.Deadline, _selectrows.Count)
                Case DBCommon.TypeDocument.mail_out
                    ' Unlike RegisterArchiveDocuments, the document name passed for outgoing mail
                    ' is DocumentName, not Reference.
                    _result = CreateMailOutRecord(_srow.ManagerId, _fullname, _adress, _srow.DocumentName, _srow.Deadline, _selectrows.Count, _srow.OwnerId, True)
                Case DBCommon.TypeDocument.mail_order
                    _result = CreateMailOrderRecord(_srow.ManagerId, _srow.DocumentName, _srow.Deadline, _selectrows.Count)
            End Select


        Next _srow

        ' As in RegisterArchiveDocuments, only the last row's result comes back.
        Return _result
    End Function

    ''' <summary>
    ''' Registers the document currently open in the form state instead of grid rows, after the same
    ''' permission check and a confirmation.
    ''' </summary>
    Private Function RegisterSingleDocument() As MailOutResult
        Dim _result As MailOutResult = Nothing

        'Проверять пермишен как обычно

        Dim bHasPermission As Boolean = True
        If g_IsProPlus Then
            bHasPermission = PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
        End If
        If Not bHasPermission Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            Return _result
        End If

        If Not Alert.YesNo(Me, "Перенести выбранный документ в реестр?") Then
            Return _result
        End If

        'Начало получение документа и его проверки

        Dim doc As DocumentDS.DocumentRow =
            DocumentBO.GetById(Me.State.StateT.CurrentItemT.Id).Document(0)

        ' A null mail_type becomes 0. Any value other than the order and other types, including
        ' that 0 when it matches neither, goes to the outgoing register through Case Else.
        Dim mailtype As Int32 = 0
        If Not doc.Ismail_typeNull Then
            mailtype = CType(doc.mail_type, Int32)
        End If

        Select Case mailtype
            Case CInt(DBCommon.TypeDocument.mail_order)
                _result = CreateMailOrderRecord(Guid.Empty,
                                             doc.name,
                                             Date.Now, 1)
            Case CInt(DBCommon.TypeDocument.mail_other)
                _result = CreateMailOtherRecord(Guid.Empty, doc.name, Date.Now, 1)
            Case Else
                ' Guid.Empty is the original document key and the recipient is empty. A count of 1
                ' makes the properties dialog appear. The document's own id is passed as
                ' templateId, so the template-specific name, report text and request type are
                ' chosen from it.
                _result = CreateMailOutRecord(Guid.Empty, String.Empty, String.Empty, doc.name, Date.Now, 1, doc.document_id, True)
        End Select

        Return _result

    End Function

    ''' <summary>
    ''' Creates one outgoing register record. A null sender or senderAddress returns Nothing at
    ''' once, while empty strings are accepted. The result carries the row's mail_id and a mail
    ''' number: the underscore placeholder, the number typed in the dialog, or the generated number.
    ''' </summary>
    Private Function CreateMailOutRecord(ByVal originalDocumentId As Guid, ByVal sender As String, ByVal senderAddress As String, ByVal documentName As String, ByVal sendDate As Date, ByVal count As Integer, templateId As Guid, Optional bByConfig As Boolean = True) As MailOutResult

        If sender Is Nothing OrElse senderAddress Is Nothing Then Return Nothing

        Dim bCreate As Boolean = True


        ' An existing record for the same original document is looked up first. The user may
        ' replace it, and the old record is deleted before the new one is built. Otherwise Nothing
        ' is returned and no number is taken.
        Dim lastId As Guid = MailOutBO.FindDocument(originalDocumentId)

        If lastId <> Guid.Empty Then
            If Alert.YesNo(Me, "Документ «" & documentName & "» (дата создания: " & sendDate & ") уже перенесён в реестр " & GetRegistryKindName(2) & "." & vbCrLf & vbCrLf & "Заменить его?") Then
                MailOutBO.Delete(lastId)
            Else
                bCreate = False
            End If
        End If

        If Not bCreate Then Return Nothing


        Dim _next_mail_number As String
        ' The next number is taken before the record is saved. In the dialog path the number typed
        ' by the user replaces it in the result.
        _next_mail_number = MailOutBO.GetNextMailNumber(_procedureId)


        Dim nmDS As New MailOutDS
        Dim nmRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(nmDS)
        Dim nmTable As MailOutDS.MailOutDataTable = nmDS.MailOut

        SetDbValue(nmRow, "manproc_id", FormatGuid(_procedureId), DBTypeEnum.Guid)
        SetDbValue(nmRow, "is_list", "False", DBTypeEnum.Boolean)
        ' For this one template id the stored document name is fixed, whatever documentName holds.
        If templateId.Equals(New Guid("0000294B-0000-0000-0000-000000000000")) Then
            SetDbValue(nmRow, "document_name", "Ходатайство об истребовании у должника документов и сведений об имеющемся имуществе", DBTypeEnum.String)
        Else
            SetDbValue(nmRow, "document_name", documentName, DBTypeEnum.String)
        End If
        SetDbValue(nmRow, "send_date", GetDate((sendDate).Date), DBTypeEnum.Date)
        SetDbValue(nmRow, "mail_number", _next_mail_number, DBTypeEnum.String)
        SetDbValue(nmRow, "receipt_date", String.Empty, DBTypeEnum.String)
        SetDbValue(nmRow, "original_document_id", FormatGuid(originalDocumentId), DBTypeEnum.Guid)
        SetDbValue(nmRow, "sender", sender, DBTypeEnum.String)
        SetDbValue(nmRow, "sender_address", senderAddress, DBTypeEnum.String)

        Dim m_Tpl As Guid = templateId

        ' Формирование блока "Подготовлено ..."
        Dim _reportString As New System.Text.StringBuilder

        ' Three fixed template ids each add a report line ending with the sender. For any other id
        ' the builder stays empty and include_report is stored as False.
        If m_Tpl.Equals(New Guid("00002949-0000-0000-0000-000000000000")) Then
            _reportString.Append("Направлено ходатайство об истребовании доказательств у третьих лиц в ")
            _reportString.Append(sender)
        ElseIf m_Tpl.Equals(New Guid("0000294A-0000-0000-0000-000000000000")) Then
            _reportString.Append("Направлено ходатайство об истребовании у должника документов и сведений ")
            _reportString.AppendFormat("об имеющемся имуществе в {0}", sender)
        ElseIf m_Tpl.Equals(New Guid("0000294B-0000-0000-0000-000000000000")) Then
            _reportString.Append("Направлено ходатайство об истребовании у должника банковских карт, ")
            _reportString.Append("ценных бумаг, товарно-материальных ценностей и иных ценностей, ")
            _reportString.AppendFormat("документов и сведений об имеющемся имуществе в {0}", sender)
        End If

        If _reportString.Length > 0 Then
            DBCommon.SetDbValue(nmRow, "include_report", True, DBTypeEnum.Boolean)
            DBCommon.SetDbValue(nmRow, "report_string", _reportString.ToString(), DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(nmRow, "include_report", False, DBTypeEnum.Boolean)
        End If

        ' type_request is first chosen from the submission template ids, with none as the default.
        Select Case m_Tpl
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.submission0001_tpl_id), DBCommon.GetGuid(DBCommon.TplDocumentID.submission0001_1_tpl_id)
                DBCommon.SetDbValue(nmRow, "type_request", CStr(DBCommon.RequestTypeEnum.provedenie_complementiy), DBTypeEnum.SmallInt)
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.submission0002_tpl_id)
                DBCommon.SetDbValue(nmRow, "type_request", CStr(DBCommon.RequestTypeEnum.docs_and_info_from_debtor), DBTypeEnum.SmallInt)
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.submission0003_tpl_id)
                DBCommon.SetDbValue(nmRow, "type_request", CStr(DBCommon.RequestTypeEnum.movables_from_debtor), DBTypeEnum.SmallInt)
            Case Else
                DBCommon.SetDbValue(nmRow, "type_request", CStr(DBCommon.RequestTypeEnum.none), DBTypeEnum.SmallInt)
        End Select

        ' A document name beginning with "ходатайство" in any letter case overrides the template
        ' choice with submission. For example, the fixed name set above for template 0000294B
        ' starts with "Ходатайство", so that record ends with type submission.
        Dim _type_request = New System.Text.RegularExpressions.Regex("^ходатайство", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If _type_request.IsMatch(nmRow.document_name) Then
            DBCommon.SetDbValue(nmRow, "type_request", CType(DBCommon.RequestTypeEnum.submission, Int32).ToString(), DBTypeEnum.SmallInt)
        End If

        ' FillDebtorRequest runs after the regex. For its four template ids, its name,
        ' type_request, report and debtor recipient replace everything set above.
        FillDebtorRequest(nmRow, templateId)
        nmTable.AddMailOutRow(nmRow)


        ' The placeholder number stays in the result whenever no dialog is shown, that is when
        ' count is above 1 or Create returned Guid.Empty.
        Dim result As New MailOutResult(nmRow.mail_id, "________________")
        Dim newId As Guid = MailOutBO.Create(nmDS)


        ' The condition reduces to not ASomeContactInPackage or bByConfig. When it holds, a single
        ' saved record gets the properties dialog: OK takes the number typed there, while cancel
        ' deletes the saved record and returns Guid.Empty with the placeholder. Otherwise the
        ' generated number is returned without a dialog.
        If Not Settings.Instance.ASomeContactInPackage OrElse (Settings.Instance.ASomeContactInPackage AndAlso bByConfig) Then

            If count = 1 AndAlso newId <> Guid.Empty Then
                Using form As New MailOutProps.MailOutPropsForm(_procedureId, newId, Guid.Empty, Guid.Empty, False, True, Nothing, 0)
                If form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    result = New MailOutResult(nmRow.mail_id, form.txtMailNumber.Text)
                Else
                    MailOutBO.Delete(newId)
                    result = New MailOutResult(Guid.Empty, "________________")
                End If
                End Using
            End If

        Else
            result = New MailOutResult(nmRow.mail_id, _next_mail_number)
            ' Only this branch writes a log entry; records made through the dialog path are not
            ' logged here.
            LogMailOutCreation(nmRow)
        End If


        Return result
    End Function

    ' Запись в реестр приказов
    Private Function CreateMailOrderRecord(ByVal originalDocumentId As Guid, ByVal documentName As String, ByVal sendDate As Date, ByVal count As Integer) As MailOutResult
        ' Follows CreateMailOutRecord without recipient, template or report fields. It offers to
        ' replace a record with the same original document, numbers and saves the new one, and
        ' lets the properties dialog confirm or cancel it when count is 1.
        Dim result As MailOutResult = Nothing

        Dim bCreate As Boolean = True

        Dim lastId As Guid = MailOrderBO.FindDocument(originalDocumentId)


        If lastId <> Guid.Empty Then
            If Alert.YesNo(Me, "Документ «" & documentName & "» (дата создания: " & sendDate.ToString & ") уже перенесён в реестр " & GetRegistryKindName(4) & "." & vbCrLf & vbCrLf & "Заменить его?") Then
                MailOrderBO.Delete(lastId)
            Else
                bCreate = False
            End If
        End If

        If Not bCreate Then Return result


        Dim _next_mail_number = MailOrderBO.GetNextMailNumber(_procedureId)


        Dim nmDS As New MailOrderDS
        Dim nmRow As MailOrderDS.MailOrderRow = MailOrderBO.NewMailOrderRow(nmDS)
        Dim nmTable As MailOrderDS.MailOrderDataTable = nmDS.MailOrder


        SetDbValue(nmRow, "manproc_id", FormatGuid(_procedureId), DBTypeEnum.Guid)
        SetDbValue(nmRow, "document_name", documentName, DBTypeEnum.String)
        SetDbValue(nmRow, "send_date", GetDate((sendDate).Date), DBTypeEnum.Date)
        SetDbValue(nmRow, "mail_number", _next_mail_number.ToString(), DBTypeEnum.String)
        SetDbValue(nmRow, "original_document_id", FormatGuid(originalDocumentId), DBTypeEnum.Guid)
        ' The same mail_order value is stored in document_type and passed to MailPropertiesForm.
        SetDbValue(nmRow, "document_type", CType(TypeDocument.mail_order, Int32).ToString(), DBTypeEnum.Integer)


        nmTable.AddMailOrderRow(nmRow)
        result = New MailOutResult(nmRow.mail_id, "________________")
        Dim newId As Guid = MailOrderBO.Create(nmDS)

        If count = 1 AndAlso newId <> Guid.Empty Then
            Dim form As New MailRegistryForms.MailPropertiesForm(_procedureId, newId, CType(TypeDocument.mail_order, Int32), Guid.Empty, False)
            If form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                result = New MailOutResult(nmRow.mail_id, form.txtMailNumber.Text)
            Else
                ' The just-saved record is deleted on cancel. If the user chose to replace an
                ' older record, neither record remains.
                MailOrderBO.Delete(newId)
                result = New MailOutResult(Guid.Empty, "________________")
            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' Turns an outgoing record into a request to the debtor, but only when documentId is one of
    ''' four fixed template ids; any other id leaves the row unchanged. The recipient becomes the
    ''' debtor of AMAState.DebtorID, with full name and first address set. The report text comes
    ''' from RequestDescriptionBuilder for the reguest_from_arbitr type.
    ''' </summary>
    Public Sub FillDebtorRequest(ByVal mailOut As MailOutDS.MailOutRow, ByVal documentId As Guid)
        If New List(Of Guid) From {New Guid("0000288B-0000-0000-0000-000000000000"),
                                   New Guid("000028B1-0000-0000-0000-000000000000"),
                                   New Guid("00002970-0000-0000-0000-000000000000"),
                                   New Guid("00002971-0000-0000-0000-000000000000")}.Contains(documentId) Then
            Dim _deptor As DeptorDS.DeptorRow = DeptorBO.GetById(AMAState.DebtorID).Deptor.Item(0)
            Dim _bus As New App.Tuples.RequestDescriptionBuilder(AMAState.ProcedureID, AMAState.ProcedureID)

            mailOut.document_name = "Запрос должнику"
            mailOut.type_request = CStr(DBCommon.RequestTypeEnum.reguest_from_arbitr)
            mailOut.include_report = True
            mailOut.report_string = _bus.BuildRequestText(DBCommon.RequestTypeEnum.reguest_from_arbitr, String.Empty,
                                                              String.Empty, App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, False, False)
            mailOut.sender = StringUtils.FullName(_deptor.first_name, _deptor.middle_name, _deptor.last_name)
            mailOut.sender_address = StringUtils.GetFullAddress(_deptor.post_index, _deptor.region1, _deptor.city, _deptor.a_address)
        End If
    End Sub

    ''' <summary>
    ''' Describe
    ''' </summary>
    Public Function DescribeMailOut(mailOut As MailOutDS.MailOutRow) As String
        ' Builds the one-line text for the creation log. For example, number "12" and name "Запрос
        ' должнику" give "Номер исх. 12, Запрос должнику, получатель …, дата отправки …". The
        ' report flag and the quoted report text are added only when include_report is True.
        Dim _str As String = String.Empty
        _str &= "Номер исх. " & mailOut.mail_number
        _str &= ", " & mailOut.document_name
        _str &= ", получатель " & mailOut.sender
        _str &= ", дата отправки " & mailOut.send_date.ToShortDateString

        If mailOut.include_report Then
            _str &= ", установлен признак отображения в отчёте"
            _str &= ", формулировка для отчёта: """ & mailOut.report_string & """"
        End If

        Return _str
    End Function

    ''' <summary>
    ''' Adds one log row for the new outgoing record with the current user and _procedureId, then
    ''' saves it at once. It is called only when CreateMailOutRecord skips the dialog.
    ''' </summary>
    Private Sub LogMailOutCreation(ByVal mailOut As MailOutDS.MailOutRow)
        Dim lgc As New LogsController
        lgc.AddLogsToRow(mailOut, "Создана запись ",
                         DescribeMailOut(mailOut),
                         Global.CreditorClaims.WorkspaceState.CurrentUser.Id, _procedureId)

        lgc.SaveLogsToDB()
    End Sub

    ' Запись в реестр прочей корреспонденции
    Private Function CreateMailOtherRecord(ByVal originalDocumentId As Guid, ByVal documentName As String,
                              ByVal sendDate As Date, ByVal count As Integer) As MailOutResult
        ' Same steps as CreateMailOrderRecord for the other-correspondence register. Here the
        ' dialog sits in a Using block, so it is disposed after it closes.
        Dim result As MailOutResult = Nothing

        Dim bCreate As Boolean = True

        Dim lastId As Guid = MailOtherBO.FindDocument(originalDocumentId)
        If lastId <> Guid.Empty Then
            If Alert.YesNo(Me, "Документ «" & documentName & "» (дата создания: " & sendDate.ToString & ") уже перенесён в реестр " & GetRegistryKindName(5) & "." & vbCrLf & vbCrLf & "Заменить его?") Then
                MailOtherBO.Delete(lastId)
            Else
                bCreate = False
            End If
        End If

        If Not bCreate Then Return result


        Dim _next_mail_number = MailOtherBO.GetNextMailNumber(_procedureId)

        Dim nmDS As New MailOtherDS
        Dim nmRow As MailOtherDS.MailOtherRow = MailOtherBO.NewMailOtherRow(nmDS)
        Dim nmTable As MailOtherDS.MailOtherDataTable = nmDS.MailOther


        SetDbValue(nmRow, "manproc_id", FormatGuid(_procedureId), DBTypeEnum.Guid)
        SetDbValue(nmRow, "document_name", documentName, DBTypeEnum.String)
        SetDbValue(nmRow, "send_date", GetDate((sendDate).Date), DBTypeEnum.Date)
        SetDbValue(nmRow, "mail_number", _next_mail_number.ToString(), DBTypeEnum.String)
        SetDbValue(nmRow, "original_document_id", FormatGuid(originalDocumentId), DBTypeEnum.Guid)
        SetDbValue(nmRow, "document_type", CType(TypeDocument.mail_other, Int32).ToString(), DBTypeEnum.Integer)


        nmTable.AddMailOtherRow(nmRow)
        result = New MailOutResult(nmRow.mail_id, "________________")

        Dim newId As Guid = MailOtherBO.Create(nmDS)


        If count = 1 AndAlso newId <> Guid.Empty Then
            Using form As New MailRegistryForms.MailPropertiesForm(_procedureId, newId, CType(TypeDocument.mail_other, Int32), Guid.Empty, False)
            If form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                result = New MailOutResult(nmRow.mail_id, form.txtMailNumber.Text)
            Else
                MailOtherBO.Delete(newId)
                result = New MailOutResult(Guid.Empty, "________________")
            End If
            End Using
        End If

        Return result
    End Function

    ''' <summary>
    ''' Maps a TypeDocument value to the register name used in the replace prompts. Any other value
    ''' returns Nothing, which VB string concatenation treats as an empty string.
    ''' </summary>
    Private Function GetRegistryKindName(ByVal registryKind As Integer) As String
        Select Case registryKind
            Case CInt(DBCommon.TypeDocument.mail_contract)
                Return "соглашений"
            Case CInt(DBCommon.TypeDocument.mail_in)
                Return "входящей корреспонденции"
            Case CInt(DBCommon.TypeDocument.mail_out)
                Return "исходящей корреспонденции"
            Case CInt(DBCommon.TypeDocument.mail_order)
                Return "приказов"
            Case CInt(DBCommon.TypeDocument.mail_other)
                Return "прочей корреспонденции"
            Case Else
                Return Nothing
        End Select
    End Function


#End Region

    ''' <summary>
    ''' The register of an archive document is its document's mail_type; an untyped document goes
    ''' to the outgoing register when untypedAsOutgoing, as for a document registered from the list.
    ''' The recipient starts empty for each document.
    ''' </summary>
    Private Sub ResolveArchiveRowParams(entry As MailRegistryEntry, ByRef mailType As Integer, ByRef fullName As String, ByRef address As String, untypedAsOutgoing As Boolean)
        ' entry.OwnerId is the document key, and the document's first row has to exist.
        Dim document As DocumentDS.DocumentRow = DocumentBO.GetById(entry.OwnerId).Document(0)
        mailType = If(document.Ismail_typeNull, If(untypedAsOutgoing, CInt(DBCommon.TypeDocument.mail_out), 0), CInt(document.mail_type))
        fullName = String.Empty
        address = String.Empty
    End Sub

    ''' <summary>
    ''' Collects each row of the grid's DataTable source that is highlighted or is the current row,
    ''' so the current row is included even when nothing is highlighted. The grid index is used
    ''' directly as the table row index. Each row has to be a DocumentArchiveRow, and its fields are
    ''' passed into a MailRegistryEntry together with that index.
    ''' </summary>
    Private Function GetSelectedArchiveRows(ByVal dg As DataGrid) As List(Of MailRegistryEntry)

        Dim selectedrows As New List(Of MailRegistryEntry)
        Dim dt = DirectCast(dg.DataSource, DataTable)

        For ind = 0 To dt.Rows.Count - 1
            If (dg.IsSelected(ind) OrElse dg.CurrentRowIndex = ind) Then
                Dim _row As DocumentArchiveDS.DocumentArchiveRow = DirectCast(dt.Rows(ind), DocumentArchiveDS.DocumentArchiveRow)
                selectedrows.Add(New MailRegistryEntry(ind, _row.row_id, _row.document_name, _row.d_name, _row.type, _row.last_updated, _row.manproc_id, _row.action_id, _row.document_id, _row.date_created))
            End If
        Next
        Return selectedrows

    End Function

#Region "Property"

    ''' <summary>
    ''' True only when ItemId, converted by Util.ConvertGuidToLong, is one of the listed values or
    ''' lies in 10596 to 10600. RegisterArchiveDocuments then takes the court title and the manager
    ''' contact's address as the recipient.
    ''' </summary>
    Protected ReadOnly Property IsRecepientCourt As Boolean
        Get
            ' Если получатель суд который представлен в таблице реестра
            Select Case Util.ConvertGuidToLong(ItemId)
                Case 10257, 10446, 10050, 10163, 10422, 10550, 10551, 10596 To 10600
                    Return True
            End Select
            Return False
        End Get
    End Property


#End Region

End Class

End Namespace
