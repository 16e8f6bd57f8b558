' Builds the claim-history grid and the list of reasons for including the claim, and handles how a
' creditor (counterparty) is chosen for the claim. It also implements the IExternalCreditor
' callbacks that the UcCreditor1 control, which holds a browser and exchanges JSON, calls to load,
' search for and pick a creditor. A picked counterparty goes to SetContactId, which searches for
' duplicates. ConfirmDuplicateContact can then link an existing contact, fill in its missing
' fields and save it. Shared state includes _registryData, _contactId, _contactDetails,
' linkCreditor and the court-name text and match. FillReasonOptions must set that court-name text
' before OnIncludeReasonChanged reuses it.
Option Explicit On 

Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.SharpUtils
Imports OBVEVO.Analytics.Serialization
Imports GARTARO.UserPermission
Imports OBVEVO.Domain.Address
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.AddressForm
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports OBVEVO.Common.CS

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2 : Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

    Private dot As Byte

    ''' <summary>
    ''' Rebuilds the history grid's columns from scratch. Each visible column hooks SetCellFormat to
    ''' ShadeRevisedRows, so revised entries show in grey in every column. The hist_id column has
    ''' width 0, so it is present but hidden.
    ''' </summary>
    Private Sub PopulateClaimHistoryGrid()
        ctlHistoryGrid.TableStyles.Clear()
        ctlHistoryGrid.SingleClickEdit = False

        Dim tableStyle As DataGridTableStyle = GridHelper2.CreateTableStyle(ctlHistoryGrid, _registryData.CreditorClaimHistory.TableName)
        tableStyle.GridColumnStyles.Clear()
        With _registryData.CreditorClaimHistory
            GridHelper2.AddTextColumn(tableStyle, "hist_id", "hist_id", 0, OBVEVO.Data.DBCommon.DBTypeEnum.Guid)
            AddHandler GridHelper2.AddTextColumn(tableStyle, "№", "number_line", 40, OBVEVO.Data.DBCommon.DBTypeEnum.Integer).SetCellFormat, AddressOf Me.ShadeRevisedRows
            Dim dateWidth As Integer = 90
            AddHandler GridHelper2.AddTextColumn(tableStyle, "Дата внесения", "date_in", dateWidth, OBVEVO.Data.DBCommon.DBTypeEnum.Date).SetCellFormat, AddressOf Me.ShadeRevisedRows
            AddHandler GridHelper2.AddTextColumn(tableStyle, "Дата погашения", "date_paid", dateWidth, OBVEVO.Data.DBCommon.DBTypeEnum.Date).SetCellFormat, AddressOf Me.ShadeRevisedRows
            AddHandler GridHelper2.AddTextColumn(tableStyle, "Информация о погашении", "comment", 220, OBVEVO.Data.DBCommon.DBTypeEnum.String).SetCellFormat, AddressOf Me.ShadeRevisedRows
            AddHandler GridHelper2.AddTextColumn(tableStyle, "Основание изменения", "note", 180, OBVEVO.Data.DBCommon.DBTypeEnum.String).SetCellFormat, AddressOf Me.ShadeRevisedRows
        End With
    End Sub

    ''' <summary>
    ''' Runs Hashing each time the current cell changes. Any exception is logged and not rethrown,
    ''' so a failure does not break grid navigation.
    ''' </summary>
    Private Sub HandleRefreshSafely(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlHistoryGrid.CurrentCellChanged
        Try
            Hashing()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same refresh as HandleRefreshSafely on mouse-up, because a click can leave the
    ''' current cell unchanged and so would not raise CurrentCellChanged.
    ''' </summary>
    Private Sub HandleGridMouseRefresh(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ctlHistoryGrid.MouseUp
        Try
            Hashing()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A double-click on the history grid opens the selected entry through the same "ChangeRecord"
    ''' command that the Enter key uses.
    ''' </summary>
    Private Sub OnHistoryGridChangeRecord(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlHistoryGrid.DoubleClick
        If sender Is ctlHistoryGrid Then
            ExecuteCommand("ChangeRecord")
        End If
    End Sub

    ''' <summary>
    ''' Maps keyboard shortcuts to named form commands: Insert adds, Enter edits and Delete removes
    ''' a history entry. Other keys are ignored, and events from any other sender return early.
    ''' </summary>
    Private Sub OnHistoryGridKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ctlHistoryGrid.KeyDown
        Select Case e.KeyCode
            Case Keys.Insert
                If sender IsNot ctlHistoryGrid Then Return
                ExecuteCommand("AddRecord")
                Exit Select
            Case Keys.Enter
                If sender IsNot ctlHistoryGrid Then Return

                ExecuteCommand("ChangeRecord")

                Exit Select
            Case Keys.Delete

                If sender IsNot ctlHistoryGrid Then Return
                ExecuteCommand("DelRecord")

                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' Colours a cell grey when its row's hist_id differs from root_id, that is, when the row is
    ''' not its own root entry. Rows with equal ids keep the default brush. The row is reached
    ''' through the DataView that backs the grid's list, using the row index passed in the event
    ''' args.
    ''' </summary>
    Private Sub ShadeRevisedRows(ByVal sender As Object, ByVal e As CellFormatEventArgs)
        Dim historyRow = CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorRegistryDS.CreditorClaimHistoryRow)
        If historyRow.hist_id <> historyRow.root_id Then
            e.ForeBrush = Brushes.Gray
        End If
    End Sub

    ''' <summary>
    ''' Copies the text supplied by the date control's InsertDate event into the include-reason date
    ''' box. The handled flag is left unchanged.
    ''' </summary>
    Private Sub SetIncludeReasonText(ByVal text As String, ByRef handled As Boolean) Handles dateIncludeReason.InsertDate
        txtDateIncludeReason.Text = text
    End Sub

    ''' <summary>
    ''' Fills cbReason with the reasons for including the claim. It loads the procedure by
    ''' _managerProcedureId and then the procedure's contact, whose name is used as the court text.
    ''' </summary>
    Private Sub FillReasonOptions()
        Dim procedure As ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_managerProcedureId)
        Dim cont As ContactDS = OBVEVO.Data.BO.ContactBO.GetById(procedure.ManagerProcedure(0).contact_id, Nothing)
        ' Records whether the claim has no reason stored yet. Only then, and only while dot is 0,
        ' is the second court-based option offered.
        Dim flag As Boolean = String.IsNullOrEmpty(_registryData.CreditorClaim(0).reason)

        Dim date_assigned_manager As DateTime
        If procedure.ManagerProcedure(0).Isassigned_manager_dateNull OrElse StringUtil.FormatDate(procedure.ManagerProcedure(0).assigned_manager_date) = "01.01.1900" Then
            date_assigned_manager = DateTime.Now
        Else
            date_assigned_manager = procedure.ManagerProcedure(0).assigned_manager_date
        End If

        ' Puts the contact's last name into the genitive case. If that gives an empty string, the
        ' contact's full name is used instead. The result is kept in _creditorAddressText so
        ' OnIncludeReasonChanged can match against it again later.
        Dim crName As String = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(cont.Contact(0).lastname, OBVEVO.Domain.Declension.Padezh.Genitive)
        If crName = String.Empty Then crName = cont.Contact(0).ContactFullName

        _creditorAddressText = crName

        ' Shortens the court name before it is placed into the option text, for example
        ' "Арбитражного суда города" becomes "АС города".
        Dim text3 As String = NormalizeCourtName(crName)

        ' This is always item 0. When the optional item below is added it becomes item 1;
        ' otherwise item 1 is the first of the two fixed entries.
        cbReason.Items.Add("Определение " + text3 + " по делу № " + procedure.ManagerProcedure(0).verdict_id)

        If dot = 0 Then
            If flag Then
                cbReason.Items.Add("Решение " + text3 + " по делу № " + procedure.ManagerProcedure(0).verdict_id)
            End If
        End If

        cbReason.Items.Add("Представление арбитражного управляющего")
        cbReason.Items.Add("Решение арбитражного управляющего")
    End Sub

    ''' <summary>
    ''' Replaces every match of "арбитражн…" + whitespace + "суд" + at most one letter + whitespace
    ''' with "АС ", ignoring case. For "Арбитражного суда края", "ого" fills the letter run and "а"
    ''' the optional letter, so the result is "АС края". The first match is also stored in
    ''' _arbitrationCourtMatch; Match.Value gives an empty string when nothing matches.
    ''' </summary>
    Private Function NormalizeCourtName(ByVal courtText As String) As String
        Dim pattern As String = "арбитражн[А-ЯЁа-яё]+\s+суд[А-ЯЁа-яё]?\s"
        _arbitrationCourtMatch = Regex.Match(courtText, pattern, RegexOptions.IgnoreCase).Value.ToString
        Return Regex.Replace(courtText, pattern, "АС ", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Shows the contact in the picker by short name when it has one, otherwise by full name. In
    ''' both cases contact_id is the value.
    ''' </summary>
    Private Sub SetCreditorPickerValue(ByVal picker As OBVEVO.UIBase.UCObjectPicker, ByVal contact As ContactDS.ContactRow)
        If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
            picker.SetValue(contact.ContactFullName, contact.contact_id)
        Else
            picker.SetValue(contact.shortname, contact.contact_id)
        End If
    End Sub

#Region "IExternalCreditor Members"

    ''' <summary>
    ''' Returns the creditor as JSON for the browser control. A new claim with no preset contact, or
    ''' a contact id that finds no row, yields an empty КредиторФЛ model. Any exception is logged
    ''' and Nothing is returned.
    ''' </summary>
    Public Function LoadCreditor() As String Implements IExternalCreditor.LoadCreditor

        Try
            If IsNew Then
                If _contactId = Guid.Empty Then
                    Return JsonConvert.SerializeObject(New OBVEVO.CreditorRegistry.Models.КредиторФЛ)
                Else
                    ' For a new claim with a preset contact, the creditor is built from the
                    ' contact alone, with no registry row.
                    Dim contactRow As ContactDS.ContactRow = OBVEVO.Data.BO.ContactBO.GetById(_contactId, Nothing).Contact.FirstOrDefault
                    If contactRow IsNot Nothing Then
                        Dim emptyRegistryRow As CreditorRegistryDS.CreditorRegistryRow = Nothing
                        Return JsonConvert.SerializeObject(ContactMapper.CreateCreditor(contactRow, emptyRegistryRow))
                    Else
                        Return JsonConvert.SerializeObject(New OBVEVO.CreditorRegistry.Models.КредиторФЛ)
                    End If
                End If
            Else
                ' For an existing claim, the registry row is loaded by the claim's registry_id. If
                ' no contact was set, _contactId is taken from that row, so later calls reuse it.
                ' The registry row is passed to the mapper together with the contact.
                Dim reestr As New CreditorRegistryDS()
                OBVEVO.Data.BO.CreditorRegistryBO.GetById(_registryData.CreditorClaim(0).registry_id, reestr, Nothing)
                Dim registryRow = reestr.CreditorRegistry.FirstOrDefault
                If _contactId = Guid.Empty AndAlso registryRow IsNot Nothing Then
                    Me._contactId = registryRow.contact_id
                End If

                Dim existingContact As ContactDS.ContactRow = OBVEVO.Data.BO.ContactBO.GetById(_contactId, Nothing).Contact.FirstOrDefault

                If existingContact IsNot Nothing Then
                    Return JsonConvert.SerializeObject(ContactMapper.CreateCreditor(existingContact, registryRow))
                Else
                    Return JsonConvert.SerializeObject(New OBVEVO.CreditorRegistry.Models.КредиторФЛ)
                End If
            End If
        Catch ex As Exception
            _logger.Error("Error", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates a CreditorAjaxHelper bound to the UcCreditor1 browser and the controller passed in
    ''' by the caller.
    ''' </summary>
    Public Sub CreateAjaxHelper(ByVal controller As Object) Implements IExternalCreditor.ajax
        Dim ajaxHelper = New CreditorAjaxHelper(Me.UcCreditor1._browser, controller)
    End Sub

    ''' <summary>
    ''' Bank search and branch search use the same mapper call: a Nothing bank gives a search across
    ''' banks, while FindBranch passes the chosen bank to limit the search.
    ''' </summary>
    Public Function FindBank(query As String) As String Implements IExternalCreditor.FindBank
        Return ContactMapper.FindBankJson(query, Nothing)
    End Function

    Public Function FindBranch(query As String, bank As String) As String Implements IExternalCreditor.FindBranch
        Return ContactMapper.FindBankJson(query, bank)
    End Function

    ''' <summary>
    ''' The Boolean selects the kind of contact search: False here, True in FindPerson.
    ''' </summary>
    Public Function FindContact(query As String) As String Implements IExternalCreditor.FindContact
        Return ContactMapper.FindContactJson(query, False)
    End Function

    Public Function FindPerson(query As String) As String Implements IExternalCreditor.FindPerson
        Return ContactMapper.FindContactJson(query, True)
    End Function

    ''' <summary>
    ''' Handles a counterparty picked in the browser, given as a JSON object with id, shortname,
    ''' stitle, inn and ogrn keys. If the short name is empty, stitle is used. A non-empty id links
    ''' that contact directly. An empty id means a new counterparty, which is first checked for
    ''' duplicates.
    ''' </summary>
    Public Function SetContactId(json As String) As String Implements IExternalCreditor.SetContactId
        Dim deserializer As New JavaScriptSerializer()
        Dim l As Dictionary(Of String, Object) = CType(deserializer.DeserializeObject(json), Dictionary(Of String, Object))
        Dim id As String = l("id").ToString
        Dim shortName As String = l("shortname").ToString
        If String.IsNullOrEmpty(shortName) Then
            shortName = l("stitle").ToString
        End If

        ' claimHasUniqueCreditor takes the dialog answer (True when the user chose the existing
        ' contact). найденоДублирующийКонтрагент records that any search found a match.
        Dim claimHasUniqueCreditor As Boolean = True
        Dim найденоДублирующийКонтрагент As Boolean = False

        If String.IsNullOrEmpty(id) Then

            ' Duplicates are searched only for a new claim, or when the picked name differs from
            ' the one already shown in linkCreditor.
            If IsNew OrElse Not linkCreditor.txtText.Text = shortName Then

                Dim inn As String = l("inn").ToString()

                ' Duplicates are searched in order: by INN, then OGRN, then full name, then short
                ' name. The first search that finds a contact raises the dialog and the later
                ' searches are skipped.
                Dim существующийКонтрагент As ContactDS = OBVEVO.Data.BO.ContactBO.GetContactByInn(inn)

                If существующийКонтрагент.Contact.Count > 0 Then

                    ' An INN hit passes the INN so the dialog message names the matched INN.
                    claimHasUniqueCreditor = ConfirmDuplicateContact(существующийКонтрагент, l, inn, "", Nothing)

                    найденоДублирующийКонтрагент = True

                Else

                    Dim ogrn As String = l("ogrn").ToString()
                    Dim checkExistsByogrn As ContactDS = OBVEVO.Data.BO.ContactBO.ExistsByOgrn(ogrn, Nothing)

                    If checkExistsByogrn.Contact.Count > 0 Then
                        claimHasUniqueCreditor = ConfirmDuplicateContact(checkExistsByogrn, l, "", ogrn, Nothing)
                        найденоДублирующийКонтрагент = True
                    Else

                        Dim existsByName As ContactDS = OBVEVO.Data.BO.ContactBO.ExistsByName(shortName, Nothing, Nothing)

                        If existsByName.Contact.Count > 0 Then

                            claimHasUniqueCreditor = ConfirmDuplicateContact(existsByName, l, "", "", Nothing)

                            найденоДублирующийКонтрагент = True

                        Else
                            Dim существуетПоКраткомуНаименованию As ContactDS = OBVEVO.Data.BO.ContactBO.ExistsByShortName(shortName, Nothing)

                            If существуетПоКраткомуНаименованию.Contact.Count > 0 Then

                                claimHasUniqueCreditor = ConfirmDuplicateContact(существуетПоКраткомуНаименованию, l, "", "", Nothing)

                                найденоДублирующийКонтрагент = True

                            End If

                        End If

                    End If

                End If

            End If
        Else
            Me.linkCreditor.SetValue(shortName, id)
        End If


        If найденоДублирующийКонтрагент Then
            If claimHasUniqueCreditor Then

                ' The user kept the existing contact. The id comes from GetCreditorId, the contact
                ' is reloaded and shown in linkCreditor, and its creditor JSON is returned so the
                ' browser shows the stored data.
                _contactId = GetCreditorId()
                Dim contact As ContactDS.ContactRow = OBVEVO.Data.BO.ContactBO.GetById(_contactId, Nothing).Contact(0)
                If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
                    Me.linkCreditor.SetValue(OBVEVO.Common.StringUtils.FullName(contact.firstname, contact.middlename, contact.lastname), contact.contact_id)
                Else
                    Me.linkCreditor.SetValue(contact.shortname, contact.contact_id)
                End If

                Dim serializer As New JavaScriptSerializer()
                Return serializer.Serialize(ContactMapper.CreateCreditor(contact, Nothing))
            Else
                ' The user chose to create a duplicate. The typed data is kept in _contactDetails
                ' for a later save, the link is set with an empty id to mark a contact not yet
                ' stored, and OK is enabled based on form validation.
                _contactDetails = ContactMapper.CreateContactFullFromDictionary(l)
                Me.linkCreditor.SetValue(shortName, Guid.Empty)
                btnOK.Enabled = ValidateClaimForm()
                Return ""
            End If
        End If

        ' Reached when no duplicate was found, and also when an id was supplied. _contactDetails
        ' is cleared so no pending new-contact data remains.
        RefreshCreditorState()
        _contactDetails = Nothing
        Return ""
    End Function


    ''' <summary>
    ''' Shows the duplicate-found dialog for the first contact in contacts. If the user keeps it,
    ''' the claim is linked to that contact and its empty fields may be filled in, and it returns
    ''' True. Otherwise it returns False and changes nothing.
    ''' </summary>
    Private Function ConfirmDuplicateContact(contacts As ContactDS,
                                             ByVal contactData As Dictionary(Of String, Object),
                                             Optional inn As String = "",
                                             Optional ogrn As String = "",
                                             Optional sourceContact As ContactDS.ContactRow = Nothing) As Boolean

        Dim msg As New StringBuilder
        Dim flag As Boolean = False
        Dim flag1 As Boolean = False

        Dim foundContact As ContactDS.ContactRow = contacts.Contact(0)
        Dim foundName As String = String.Empty
        If foundContact.IsshortnameNull OrElse String.IsNullOrEmpty(foundContact.shortname) Then
            foundName = OBVEVO.Common.StringUtils.FullName(foundContact.firstname, foundContact.middlename, foundContact.lastname)
        Else
            foundName = foundContact.shortname
        End If

        ' The message names the field that matched. flag or flag1 marks INN or OGRN as already
        ' shown, so that field is not repeated in the details part below.
        If Not String.IsNullOrEmpty(inn) Then
            msg.AppendFormat("Контрагент '{0}' с ИНН '{1}' уже есть в вашем списке контрагентов", foundName, inn)
            flag = True
        ElseIf Not String.IsNullOrEmpty(ogrn) Then
            msg.AppendFormat("Контрагент '{0}' с ОГРН '{1}' уже есть в вашем списке контрагентов", foundName, ogrn)
            flag1 = True
        Else
            msg.AppendFormat("Контрагент с наименованием '{0}' уже есть в вашем списке контрагентов", foundName)
        End If

        ' Builds the details suffix from the contact's own INN and OGRN. For example, a name match
        ' on a contact with both gives "(ИНН: x, ОГРН: y)", while an INN match shows only "(ОГРН:
        ' y)".
        Dim str2 As String = String.Empty
        If Not flag AndAlso Not foundContact.IsinnNull AndAlso Not String.IsNullOrEmpty(foundContact.inn) Then
            str2 = "(ИНН: " & foundContact.inn
        End If

        If Not flag1 AndAlso Not foundContact.IsogrnNull AndAlso Not String.IsNullOrEmpty(foundContact.ogrn) Then
            If String.IsNullOrEmpty(str2) Then
                str2 &= "("
            Else
                str2 &= ", "
            End If
            str2 &= "ОГРН: " & foundContact.ogrn
        End If

        If Not String.IsNullOrEmpty(str2) Then
            str2 &= ")"
        End If
        msg.Append(str2)

        msg.Append(". Для предотвращения дублирования записей рекомендуем использовать найденного контрагента.").Append(vbCrLf)
        msg.Append("Использовать найденного контрагента?")


        Dim dialog = New OBVEVO.Common.FormCustomDialog("Найден дубликат контрагента",
                                                 msg.ToString, "Да",
                                                 "Нет, создать дубликат",
                                                 System.Drawing.SystemIcons.Question,
                                                 500, 0, False, True)

        dialog.ShowDialog(Me)

        Dim flag2 As Boolean

        ' crOne is the first button, "Да". Choosing it links the claim to the found contact at
        ' once, before any field merge.
        If dialog.CustomDialogResult = OBVEVO.Common.FormCustomDialog.CustomDialogResults.crOne Then
            linkCreditor.SetValue(foundName, foundContact.contact_id)
            Me._registryData.CreditorClaim(0)._contact_id = foundContact.contact_id
            Dim flag5 As Boolean = False
            ' Data that came from the browser is used only when the found contact lacks an INN,
            ' OGRN or short name. Each missing field is filled only after its own yes/no prompt,
            ' and a field that is already present is never overwritten.
            If Not IsNothing(contactData) AndAlso
               (foundContact.IsinnNull OrElse String.IsNullOrEmpty(foundContact.inn) OrElse
                foundContact.IsogrnNull OrElse String.IsNullOrEmpty(foundContact.ogrn) OrElse
                foundContact.IsshortnameNull OrElse String.IsNullOrEmpty(foundContact.shortname)) Then

                Dim loadedContact As ContactFull = ContactMapper.CreateContactFullFromDictionary(contactData)
                If Not String.IsNullOrEmpty(loadedContact.inn) Then
                    If foundContact.IsinnNull OrElse String.IsNullOrEmpty(foundContact.inn) Then
                        If OBVEVO.Common.Alert.YesNo(Me, String.Format("Установить для контрагента ИНН '{0}', загруженный из Пробили?", loadedContact.inn)) Then
                            foundContact.inn = loadedContact.inn
                            flag5 = True
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(loadedContact.ogrn) Then
                    If foundContact.IsogrnNull OrElse String.IsNullOrEmpty(foundContact.ogrn) Then
                        If OBVEVO.Common.Alert.YesNo(Me, String.Format("Установить для контрагента ОГРН '{0}', загруженный из Пробили?", loadedContact.ogrn)) Then
                            foundContact.ogrn = loadedContact.ogrn
                            flag5 = True
                        End If
                    End If
                End If

                If Not String.IsNullOrEmpty(loadedContact.stitle) Then
                    If foundContact.IsshortnameNull OrElse String.IsNullOrEmpty(foundContact.shortname) Then
                        If OBVEVO.Common.Alert.YesNo(Me, String.Format("Установить для контрагента сокращённое наименование '{0}', загруженное из Пробили?", loadedContact.stitle)) Then
                            foundContact.shortname = loadedContact.stitle
                            flag5 = True
                        End If
                    End If
                End If
            ElseIf Not sourceContact Is Nothing Then
                If sourceContact.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Person) Then
                    If HasPassport(sourceContact) AndAlso Not HasPassport(foundContact) Then
                        If Not sourceContact.Ispassport_idNull Then
                            foundContact.passport_id = sourceContact.passport_id
                        End If
                        If Not sourceContact.Ispassport_seriesNull Then
                            foundContact.passport_series = sourceContact.passport_series
                        End If
                        If Not sourceContact.Ispassport_numberNull Then
                            foundContact.passport_number = sourceContact.passport_number
                        End If
                        If Not sourceContact.Ispassport_givenNull Then
                            foundContact.passport_given = sourceContact.passport_given
                        End If
                        flag5 = True
                    End If
                Else
                    If Not sourceContact.IsdirectorNull AndAlso Not String.IsNullOrEmpty(sourceContact.director) Then
                        If foundContact.IsdirectorNull OrElse String.IsNullOrEmpty(foundContact.director) Then
                            foundContact.director = sourceContact.director
                            flag5 = True
                        End If
                    End If
                End If

                If HasPrimaryAddress(sourceContact) AndAlso Not HasPrimaryAddress(foundContact) Then
                    If Not sourceContact.Ispost_indexNull Then foundContact.post_index = sourceContact.post_index
                    If Not sourceContact.Isregion1Null Then foundContact.region1 = sourceContact.region1
                    If Not sourceContact.IscityNull Then foundContact.city = sourceContact.city
                    If Not sourceContact.Isa_addressNull Then foundContact.a_address = sourceContact.a_address

                    flag5 = True
                End If

                If HasSecondaryAddress(sourceContact) AndAlso Not HasSecondaryAddress(foundContact) Then
                    If Not sourceContact.Ispost_index2Null Then foundContact.post_index2 = sourceContact.post_index2
                    If Not sourceContact.Isregion2Null Then foundContact.region2 = sourceContact.region2
                    If Not sourceContact.Iscity2Null Then foundContact.city2 = sourceContact.city2
                    If Not sourceContact.Isa_address2Null Then foundContact.a_address2 = sourceContact.a_address2

                    flag5 = True
                End If

                If Not sourceContact.IsphoneNull AndAlso Not String.IsNullOrEmpty(sourceContact.phone) Then
                    If foundContact.IsphoneNull OrElse String.IsNullOrEmpty(foundContact.phone) Then
                        foundContact.phone = sourceContact.phone
                        flag5 = True
                    End If
                End If

                ' Structured bank details copy their separate fields. Otherwise only the free-text
                ' requisites are copied, and bank_is_structured is set to match the source.
                If HasBankDetails(sourceContact) AndAlso Not HasBankDetails(foundContact) Then
                    If sourceContact.bank_is_structured Then
                        foundContact.bank_is_structured = True
                        If Not sourceContact.Isbank_nameNull Then foundContact.bank_name = sourceContact.bank_name
                        If Not sourceContact.Isbank_branch_nameNull Then foundContact.bank_branch_name = sourceContact.bank_branch_name
                        If Not sourceContact.Isbank_bikNull Then foundContact.bank_bik = sourceContact.bank_bik
                        If Not sourceContact.Isbank_korrschetNull Then foundContact.bank_korrschet = sourceContact.bank_korrschet
                        If Not sourceContact.Isbank_licschetNull Then foundContact.bank_licschet = sourceContact.bank_licschet
                        If Not sourceContact.Isbank_schetNull Then foundContact.bank_schet = sourceContact.bank_schet

                        flag5 = True
                    Else
                        foundContact.bank_is_structured = False
                        foundContact.bank_requisites = sourceContact.bank_requisites

                        flag5 = True
                    End If
                End If
            End If
            ' Saves the contact and writes a change log for the procedure only when some field was
            ' actually merged.
            If flag5 Then
                OBVEVO.Data.BO.ContactBO.Update(contacts, foundContact, Nothing, Nothing)
                ContactController.AddLogsForDataSet(contacts, "Изменена запись ", _managerProcedureId, Nothing)
            End If
            flag2 = True
        Else
            flag2 = False
        End If
        Return flag2
    End Function

    ''' <summary>
    ''' True when any one of postal index, region, city or street address is non-empty.
    ''' </summary>
    Private Function HasPrimaryAddress(contact As ContactDS.ContactRow) As Boolean
        If contact.Ispost_indexNull OrElse String.IsNullOrEmpty(contact.post_index) Then
            If contact.Isregion1Null OrElse String.IsNullOrEmpty(contact.region1) Then
                If contact.IscityNull OrElse String.IsNullOrEmpty(contact.city) Then
                    If contact.Isa_addressNull OrElse String.IsNullOrEmpty(contact.a_address) Then
                        Return False
                    End If
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies the same any-field rule as HasPrimaryAddress to the second address columns.
    ''' </summary>
    Private Function HasSecondaryAddress(contact As ContactDS.ContactRow) As Boolean
        If contact.Ispost_index2Null OrElse String.IsNullOrEmpty(contact.post_index2) Then
            If contact.Isregion2Null OrElse String.IsNullOrEmpty(contact.region2) Then
                If contact.Iscity2Null OrElse String.IsNullOrEmpty(contact.city2) Then
                    If contact.Isa_address2Null OrElse String.IsNullOrEmpty(contact.a_address2) Then
                        Return False
                    End If
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' A contact that is not structured and has non-empty requisites counts as having details.
    ''' Otherwise it counts when any of branch, BIK, correspondent, personal or settlement account
    ''' is non-empty. The bank name counts only for structured contacts.
    ''' </summary>
    Private Function HasBankDetails(contact As ContactDS.ContactRow) As Boolean
        If contact.bank_is_structured OrElse contact.Isbank_requisitesNull OrElse String.IsNullOrEmpty(contact.bank_requisites) Then
            If Not contact.bank_is_structured OrElse contact.Isbank_nameNull OrElse String.IsNullOrEmpty(contact.bank_name) Then
                If contact.Isbank_branch_nameNull OrElse String.IsNullOrEmpty(contact.bank_branch_name) Then
                    If contact.Isbank_bikNull OrElse String.IsNullOrEmpty(contact.bank_bik) Then
                        If contact.Isbank_korrschetNull OrElse String.IsNullOrEmpty(contact.bank_korrschet) Then
                            If contact.Isbank_licschetNull OrElse String.IsNullOrEmpty(contact.bank_licschet) Then
                                If contact.Isbank_schetNull OrElse String.IsNullOrEmpty(contact.bank_schet) Then
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return True
        End If

        Return True
    End Function

    ''' <summary>
    ''' A non-null passport_id alone is enough. Without it, any non-empty series, number or issuer
    ''' counts.
    ''' </summary>
    Private Function HasPassport(contact As ContactDS.ContactRow) As Boolean
        If contact.Ispassport_idNull Then
            If contact.Ispassport_seriesNull OrElse String.IsNullOrEmpty(contact.passport_series) Then
                If contact.Ispassport_numberNull OrElse String.IsNullOrEmpty(contact.passport_number) Then
                    If contact.Ispassport_givenNull OrElse String.IsNullOrEmpty(contact.passport_given) Then
                        Return False
                    End If
                End If
            End If
        End If

        Return True
    End Function

    Public Function IsNewClaim() As Boolean Implements IExternalCreditor.IsNewClaim
        Return IsNew
    End Function

    ''' <summary>
    ''' Read-only only in enterprise mode for a user who lacks the Create permission in
    ''' _projectGroup. Every other path, including an exception during the check, which is logged,
    ''' returns False.
    ''' </summary>
    Public Function IsReadOnly() As Boolean Implements IExternalCreditor.IsReadOnly

        Try
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not (PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                               _projectGroup,
                                                               GARTARO.Common.CS.AppCommands.CommonEmployer.Create)) Then

                    Return True
                End If

            Else
                If _registryData.CreditorClaim.Count = 0 Then
                    Return False
                End If
            End If

        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Always switches the form to the general tab.
    ''' </summary>
    Public Sub SelectNextTab() Implements IExternalCreditor.SelectNextTab
        Me.tabMain.SelectedTab = tbpGeneral
    End Sub

#End Region

    ''' <summary>
    ''' In enterprise mode, a user without the Create permission gets a warning and nothing is
    ''' posted. An exception during the permission check is only logged, and execution continues.
    ''' The message is posted only when the form has a procedure id.
    ''' </summary>
    Private Sub PostDemandMessageClick(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles EfrsbMsgLink.LinkClicked
        Try

            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not (PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                _projectGroup,
                                                                GARTARO.Common.CS.AppCommands.CommonEmployer.Create)) Then

                    OBVEVO.Common.Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            End If


        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        If _managerProcedureId <> Guid.Empty Then
            OBVEVO.Interop.Elrolor.PostDemandMessage(_managerProcedureId, _registryData, Me)
        End If

    End Sub

    ''' <summary>
    ''' Opens the contact editor, which in enterprise mode needs the Update permission.
    ''' </summary>
    Private Sub OnEditContactLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkEditContact.LinkClicked
        Try

            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not (PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                        _projectGroup,
                                                        GARTARO.Common.CS.AppCommands.CommonEmployer.Update)) Then

                    OBVEVO.Common.Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            End If

        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' The contact id is taken from linkCreditor.Tag when it is set, otherwise from the claim's
        ' stored contact id. If neither gives a non-empty id, nothing opens.
        Dim guid1 As Guid = Nothing

        If linkCreditor.Tag Is Nothing Then
            If Not _registryData.CreditorClaim(0).Is_contact_idNull Then
                guid1 = _registryData.CreditorClaim(0)._contact_id
            End If
        Else
            guid1 = New Guid(linkCreditor.Tag.ToString)
        End If

        If guid1 <> Nothing AndAlso guid1 <> Guid.Empty Then
            Dim form As ContactEditForm = New ContactEditForm(guid1)
            ' After a successful edit, the creditor data is reloaded and the browser control is
            ' sent back to its index page. linkCreditor's text is refreshed from the saved
            ' contact, using the short name or else the full name.
            If form.ShowDialog() = DialogResult.OK Then
                _contactId = guid1
                LoadCreditor()
                UcCreditor1.NavigateToIndex()
                Dim contact As ContactDS.ContactRow = OBVEVO.Data.BO.ContactBO.GetById(_contactId, Nothing).Contact(0)
                If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
                    Me.linkCreditor.txtText.Text = contact.ContactFullName
                Else
                    Me.linkCreditor.txtText.Text = contact.shortname
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' On returning to the general tab, the creditor is pulled back from the browser content and
    ''' the form is validated again.
    ''' </summary>
    Private Sub OnTabSelectedRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        If tabMain.SelectedTab Is tbpGeneral Then
            ParseCreditorContent()
            ValidateClaimForm()
        End If
    End Sub

    ''' <summary>
    ''' Reads the browser JSON and picks the model type from its "Тип" key: "natural" gives
    ''' КредиторФЛ, any other value gives КредиторЮЛ. The link shows ViewName with ContactId, or
    ''' Guid.Empty when there is none. Without the key, _creditorModel is cleared.
    ''' </summary>
    Private Sub ParseCreditorContent()
        Dim json As String = UcCreditor1.Content

        Dim haveDict As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(json)
        If haveDict.ContainsKey("Тип") Then
            If haveDict("Тип").ToString() = "natural" Then
                _creditorModel = JsonConvert.DeserializeObject(Of OBVEVO.CreditorRegistry.Models.КредиторФЛ)(json)
            Else
                _creditorModel = JsonConvert.DeserializeObject(Of OBVEVO.CreditorRegistry.Models.КредиторЮЛ)(json)
            End If
            linkCreditor.SetValue(_creditorModel.ViewName, If(_creditorModel.ContactId.HasValue, _creditorModel.ContactId, Guid.Empty))
        Else
            _creditorModel = Nothing
        End If
    End Sub

    Private Sub OnIncludeReasonChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbReason.SelectedIndexChanged
        ' A date box with no valid date gets today's date when a reason is picked.
        If txtDateIncludeReason.ValidateText Is Nothing Then txtDateIncludeReason.Text = System.DateTime.Now.ToShortDateString

        ' The first two reason entries are the ones built from the court text. Only the call's
        ' side effect is used: it refreshes _arbitrationCourtMatch from _creditorAddressText.
        If cbReason.SelectedIndex = 0 OrElse cbReason.SelectedIndex = 1 Then
            NormalizeCourtName(_creditorAddressText)
        End If
    End Sub

    ''' <summary>
    ''' Delete is enabled only when an item is selected and the claim is not archived.
    ''' </summary>
    Private Sub UpdateDeleteCoOwnerState(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCoOwners.SelectedIndexChanged
        Dim flag As Boolean = _registryData.CreditorClaim(0).is_archive
        btnDelCoOwner.Enabled = lstCoOwners.Items.Count > 0 AndAlso lstCoOwners.SelectedIndex > -1 AndAlso Not flag
    End Sub

    Public Function SearchPersonMimelio(query As String) As String Implements IExternalCreditor.SearchPersonMimelio
        Return Nothing
    End Function

    Public Function GetMimelioEgripOptions() As String Implements IExternalCreditor.GetMimelioEgripOptions
        Return ContactMapper.GetSuggestSettingsJson()
    End Function

    Public Function GetMimelioCounterpartyOptions() As String Implements IExternalCreditor.GetMimelioCounterpartyOptions
        Return ContactMapper.GetSearchSettingsJson()
    End Function

    Public Function GetRbnkBankOptions() As String Implements IExternalCreditor.GetRbnkBankOptions
        Return ContactMapper.GetBankSearchSettingsJson()
    End Function

    Public Function GetRbnkBranchOptions() As String Implements IExternalCreditor.GetRbnkBranchOptions
        Return ContactMapper.GetFilialSearchSettingsJson()
    End Function

    ''' <summary>
    ''' Opens the address editor with the country section shown and address validation turned off,
    ''' titled as a postal or a location address. It returns the edited address as JSON, or Nothing
    ''' on cancel.
    ''' </summary>
    Private Function ShowAddressDialog(ByVal address As Address, Optional ByVal isPostal As Boolean = False) As String
        Dim pr As New AddressOptions() With {.ShowCountrySection = True, .ValidateAddress = False}
        Dim afr As New FormAddress(address, pr)
        If isPostal Then
            afr.Text = "Адрес для почтовых уведомлений"
        Else
            afr.Text = "Адрес местонахождения"
        End If
        If afr.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Return JsonConvert.SerializeObject(afr.Address)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Deserializes the address sent by the browser and edits it as the location address.
    ''' OpenPostAddressForm does the same for the postal address.
    ''' </summary>
    Public Function OpenFactAddressForm(json As String) As String Implements IExternalCreditor.OpenFactAddressForm
        Dim address As Address = JsonConvert.DeserializeObject(Of Address)(json)
        Return ShowAddressDialog(address, False)
    End Function

    Public Function OpenPostAddressForm(json As String) As String Implements IExternalCreditor.OpenPostAddressForm
        Dim address As Address = JsonConvert.DeserializeObject(Of Address)(json)
        Return ShowAddressDialog(address, True)
    End Function


End Class
End Namespace
