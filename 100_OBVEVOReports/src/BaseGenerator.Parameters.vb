' Builds the table of named report parameters (Props rows) that a generated document is filled
' from. PrepareParameters loads parameter definitions in one of two ways: for a predefined
' template by document id, optionally merged with the case header's parameters and a logo entry,
' or from a user document's identity query. It then sends each definition, by its datasource, to a
' handler that appends a Props row holding a resolved or placeholder value. IncludeHeaderParams,
' UserDocument and ManagerID must be set before PrepareParameters runs, and Params collects rows
' across calls. Custom values come from the debtor account caches, contacts and the manager
' procedure's deposit JSON, with CHOOSE_STR written when no source data exists.
Imports Newtonsoft.Json
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common.MonetaryValue
Imports OBVEVO.Common
Imports OBVEVO.Common.Calendar
Imports OBVEVO.Domain.ValueTypes

Partial Public MustInherit Class BaseGenerator

    ''' <summary>
    ''' Read only on the template path, when UserDocument is Nothing: True also pulls in the
    ''' parameters of the case header's document, found through ManagerID.
    ''' </summary>
    Public IncludeHeaderParams As Boolean
    ''' <summary>
    ''' Output of PrepareParameters. If it is Nothing it is created there; otherwise rows are
    ''' appended to the existing table, so calling PrepareParameters again on the same instance adds
    ''' to the earlier rows.
    ''' </summary>
    Public Params As InternalDS.PropsDataTable
    ''' <summary>
    ''' Chooses the loading path: Nothing means a predefined template read by document id; otherwise
    ''' the definitions come from this document's identity query.
    ''' </summary>
    Public UserDocument As AMADocument

    ''' <summary>
    ''' Key for the case header whose parameters are merged in, and passed to HeaderCourtDocument
    ''' when building the standard header.
    ''' </summary>
    Public ManagerID As Guid
    ''' <summary>
    ''' Placeholder ("Choose…") written when a parameter's source data is missing, so the user picks
    ''' the value later.
    ''' </summary>
    Protected Const CHOOSE_STR As String = "Выбрать…"

    ''' <summary>
    ''' Definitions are first gathered into ReportParams, then each is turned into a Props row, and
    ''' finally a reportdate row is added if none exists. For example, with IncludeHeaderParams
    ''' True, a header parameter whose param_id the template already has is skipped, while an
    ''' unknown one is copied under DocumentID before the dispatch runs.
    ''' </summary>
    Public Sub PrepareParameters(ByVal DocumentID As Guid)

        'получаем список параметров документа
        Dim ReportParams As ParamsDS = Nothing

        'параметры для предопределенных шаблонов
        If UserDocument Is Nothing Then


            ' Template path: the definitions stored for this document id.
            ReportParams = ParamBO.GetById(DocumentID)

            'добавляем параметры, которые брать из шапки дела
            If IncludeHeaderParams = True Then
                ' Only the first header row is used; when the lookup returns no rows, nothing is
                ' merged and the template's own definitions stand alone.
                Dim headerDS = HeaderBO.GetByID(ManagerID)
                If headerDS.Header.Count > 0 Then
                    Dim HeaderParams = ParamBO.GetById(headerDS.Header(0).document_id)
                    For Each HeaderRow As ParamsDS.ParamsRow In HeaderParams.Tables(0).Rows
                        ' Duplicate check on param_id through a DataTable.Select filter, so a
                        ' template definition wins over a header definition with the same id.
                        If ReportParams.Tables(0).Select(String.Format("param_id='{0}'", HeaderRow.param_id)).Length = 0 Then
                            Dim newRow As ParamsDS.ParamsRow = ReportParams.Params.NewParamsRow
                            SetDbValue(newRow, "param_id", Util.FormatGuid(HeaderRow.param_id), DBTypeEnum.Guid)
                            ' The copy is re-owned by the report document, so later steps treat it
                            ' like the template's own rows.
                            SetDbValue(newRow, "document_id", Util.FormatGuid(DocumentID), DBTypeEnum.Guid)
                            SetDbValue(newRow, "name", HeaderRow.name, DBTypeEnum.String)
                            SetDbValue(newRow, "type", HeaderRow.type, DBTypeEnum.String)
                            SetDbValue(newRow, "datasource", HeaderRow.datasource, DBTypeEnum.String)
                            SetDbValue(newRow, "dataname", HeaderRow.dataname, DBTypeEnum.String)
                            SetDbValue(newRow, "visible", HeaderRow.visible, DBTypeEnum.Boolean)

                            ' The parent links are copied only when the header row has them;
                            ' otherwise the new row keeps its column defaults.
                            If Not HeaderRow.Isparent_idNull Then
                                SetDbValue(newRow, "parent_id", Util.FormatGuid(HeaderRow.parent_id), DBTypeEnum.Guid)
                            End If
                            If Not HeaderRow.Isparent_action_idNull Then
                                SetDbValue(newRow, "parent_action_id", Util.FormatGuid(HeaderRow.parent_action_id), DBTypeEnum.Guid)
                            End If

                            ReportParams.Params.AddParamsRow(newRow)
                            ' Progress is reported once for each header parameter actually added;
                            ' skipped duplicates raise nothing.
                            RaiseStepEvent()
                        End If
                    Next
                End If
            End If

            'добавляем логотип в шаблоны
            If ReportParams.Params.Select("dataname='newlogo'").Length = 0 Then
                ' The logo definition is added only when the template has none with dataname
                ' newlogo. Its datasource is preconstructed, so the loop below routes it to
                ' PreconstructedParameters, and its param id is derived from ValueTypeID.Picture.
                ReportParams.Params.AddParamsRow(DocumentID, "Логотип", ParamType.Picture, "preconstructed", "newlogo", Util.ConvertLongToGuid(ValueTypeID.Picture), Guid.Empty, Guid.Empty, False)
            End If
        Else
            ' User-document path: the query text belongs to the document, and when it is empty no
            ' definitions are loaded here.
            Dim paramQuery As String = UserDocument.ParamIdentitiesQuery
            If paramQuery <> String.Empty Then

                ReportParams = ParamBO.GetBySetQuery(DocumentID, paramQuery)
                ' Owner names are refreshed on the loaded definitions before they are dispatched.
                AMADocument.UpdateOwnerNamesForParams(ReportParams)
            End If
        End If

        'Инициализация коллекции параметров
        If Params Is Nothing Then
            ' Created on first use, so a caller may hand in its own table to collect the rows.
            Params = (New InternalDS).Props
        End If

        For Each currentRow In ReportParams.Params

            ' Dispatch ignores case on datasource. Any value other than the three named sources,
            ' including an empty one, goes to OtherParameters.
            Select Case currentRow.datasource.ToUpper
                Case "PRECONSTRUCTED"
                    PreconstructedParameters(DocumentID, Params, currentRow)

                Case "SYSTEM"
                    SystemParameters(DocumentID, Params, currentRow)

                Case "CUSTOM"
                    CustomParameters(DocumentID, Params, currentRow)

                Case Else
                    OtherParameters(DocumentID, Params, currentRow)
            End Select
        Next

        ' Fallback report date: today's date with the time dropped, in long format, added only
        ' when no dispatched definition produced a reportdate row. Its param id is derived from
        ' ValueTypeID.DateTime, and it is flagged visible.
        If Params.Select("dataname='reportdate'").Length = 0 Then
            Params.AddPropsRow(DocumentID, "preconstructed", "reportdate", "Дата создания документа", ParamType.DateTime, Util.GetDate(TimeProvider.Now.Date, Util.DateFormat.LongDate), Util.ConvertLongToGuid(ValueTypeID.DateTime), True, True)
        End If

    End Sub

    ''' <summary>
    ''' Handles only the two current-date names directly and hands every other system name to
    ''' PrepareSystemParameterEx. Exactly one progress step is raised per call, whichever branch
    ''' runs.
    ''' </summary>
    Private Sub SystemParameters(ByVal currenDocumentId As Guid, ByVal props As InternalDS.PropsDataTable, ByVal changedRow As ParamsDS.ParamsRow)
        Select Case changedRow.dataname.ToUpper
            Case "DATETIME.NOW" 'текущая дата
                ' Uses TimeProvider rather than the system clock, so tests or callers controlling
                ' TimeProvider get a fixed date; the time part is dropped by the long-date format.
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, Util.GetDate(TimeProvider.Now, Util.DateFormat.LongDate), changedRow.param_id, True, changedRow.visible)
            Case "DATETIME.NOW.YEAR" 'текущий год
                ' Four-digit year string of TimeProvider's current time.
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, TimeProvider.Now.ToString("yyyy"), changedRow.param_id, True, changedRow.visible)
            Case Else 'значения, зависящие от типа фин мен процедуры
                Me.PrepareSystemParameterEx(currenDocumentId, props, changedRow)
        End Select
        RaiseStepEvent()
    End Sub

    ''' <summary>
    ''' Maps the definition's dataname, ignoring case, to a value and appends one Props row, copying
    ''' datasource, dataname, name, type, param id and visibility from the definition. Exceptions:
    ''' STANDARD_HEADER may add nothing, AGENDA.TABLE_VARIANTS forces visibility True, and
    ''' FEEFORMULA passes False where the other branches pass True. Unrecognised names get
    ''' CHOOSE_STR.
    ''' </summary>
    Private Sub CustomParameters(ByVal currenDocumentId As Guid, ByVal props As InternalDS.PropsDataTable, ByVal changedRow As ParamsDS.ParamsRow)
        Select Case changedRow.dataname.ToUpper
            Case "ASSEMBLY.ADDRESS"
                ' Free-text fields start with an "enter…" prompt for the user to overwrite.
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, "ввести…", changedRow.param_id, True, changedRow.visible)
            Case "SECRETARY.NAME"
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, "ввести…", changedRow.param_id, True, changedRow.visible)
            Case "STANDARD_HEADER_FOR_DOCUMENTS"
                ' The standard header is built only when the document record's extend value ends
                ' with "system"; otherwise no row is added for this parameter.
                If DocumentBO.GetRowById(DocumentID).extend.EndsWith("system") Then
                    Dim standHeader As New HeaderCourtDocument(ManProcID, ManagerID, DeptorID, ProcedureID, DocumentID)
                    Dim value = standHeader.GetStandardHeaderForDocumentInBold
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
                End If
            Case "CONTACT.PRESS.ADDRESS"
                ' A newspaper contact of Guid.Empty means none is set, so the placeholder is
                ' written instead of a contact lookup.
                Dim ContactID As Guid = GetNewsPaper()
                If ContactID = Guid.Empty Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, ContactBO.GetContactAddress(ContactID), changedRow.param_id, True, changedRow.visible)
                End If
            Case "CONTACT.PRESS.NAME"
                Dim ContactID As Guid = GetNewsPaper()
                If ContactID = Guid.Empty Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, ContactBO.GetContactName(ContactID, True, True), changedRow.param_id, True, changedRow.visible)
                End If
            ' Produces the same value as CONTACT.PRESS.NAME under a separate data name.
            Case "CONTACT.PRESS.NAME.5.5"
                Dim ContactID As Guid = GetNewsPaper()
                If ContactID = Guid.Empty Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, ContactBO.GetContactName(ContactID, True, True), changedRow.param_id, True, changedRow.visible)
                End If
            Case "CONTACT.TAX.NAME"
                ' Tax-office fields are read from the contact through GetContactParam with keys
                ' NAME, FULLADDRESS and BIK, falling back to CHOOSE_STR when GetIfns returns
                ' Guid.Empty.
                Dim ContactID As Guid = GetIfns()
                If ContactID = Guid.Empty Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, GetContactParam(ContactID, "NAME", False), changedRow.param_id, True, changedRow.visible)
                End If
            Case "CONTACT.TAX.ADDRESS"
                Dim ContactID As Guid = GetIfns()
                If ContactID = Guid.Empty Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, GetContactParam(ContactID, "FULLADDRESS", False), changedRow.param_id, True, changedRow.visible)
                End If
            Case "CONTACT.TAX.CODE" 'Код ИФНС
                Dim ContactID As Guid = GetIfns()
                If ContactID = Guid.Empty Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                Else
                    ' The tax-office code is read with the "BIK" key.
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, GetContactParam(ContactID, "BIK", False), changedRow.param_id, True, changedRow.visible)
                End If
            Case "FEEFORMULA"
                ' The value comes from CalcManagerFee, and the eighth argument is False here while
                ' every other branch passes True.
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CalcManagerFee, changedRow.param_id, False, changedRow.visible)

            Case "AGENDA.TABLE_VARIANTS"
                ' Always starts as the placeholder and is made visible whatever the definition
                ' says.
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, True)
            Case "MAKINGSACCOUNT.ACCOUNT"
                ' All makings-account fields read only the first row of DeptorMakingsAccountCache;
                ' with no rows, each falls back to CHOOSE_STR.
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, DeptorMakingsAccountCache.DeptorAccount(0).account, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                End If
            Case "MAKINGSACCOUNT.BANK"
                Dim value As String = CHOOSE_STR
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    ' The bank is the account's contact, named through GetContactName.
                    value = ContactBO.GetContactName(DeptorMakingsAccountCache.DeptorAccount(0).account_contact_id, True, True)
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "MAKINGSACCOUNT.ADDRESS"
                Dim value As String = CHOOSE_STR
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    value = ContactBO.GetContactAddress(DeptorMakingsAccountCache.DeptorAccount(0).account_contact_id)
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "MAKINGSACCOUNT.BIK"
                Dim value As String = CHOOSE_STR
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    ' The BIK value is taken from the bank contact's firstname column, and KS
                    ' below from middlename; a null column leaves CHOOSE_STR.
                    Dim ContactDS = ContactBO.GetById(DeptorMakingsAccountCache.DeptorAccount(0).account_contact_id)
                    If Not ContactDS.Contact(0).IsfirstnameNull Then
                        value = ContactDS.Contact(0).firstname
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "MAKINGSACCOUNT.KS"
                Dim value As String = CHOOSE_STR
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DeptorMakingsAccountCache.DeptorAccount(0).account_contact_id)
                    If Not ContactDS.Contact(0).IsmiddlenameNull Then
                        value = ContactDS.Contact(0).middlename
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "MAKINGSACCOUNT.BANKINN"
                Dim value As String = CHOOSE_STR
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DeptorMakingsAccountCache.DeptorAccount(0).account_contact_id)
                    ' INN and KPP come from the bank contact's inn and kpp columns, again leaving
                    ' CHOOSE_STR on null.
                    If Not ContactDS.Contact(0).IsinnNull Then
                        value = ContactDS.Contact(0).inn
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "MAKINGSACCOUNT.BANKKPP"
                Dim value As String = CHOOSE_STR
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DeptorMakingsAccountCache.DeptorAccount(0).account_contact_id)
                    If Not ContactDS.Contact(0).IskppNull Then
                        value = ContactDS.Contact(0).kpp
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)

            Case "MAKINGSACCOUNT.CLOSEDATE"
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    ' A real date is written only when the account is marked closed and has a
                    ' close date. Otherwise, and when there is no account, a blank date line for
                    ' handwriting is written.
                    If DeptorMakingsAccountCache.DeptorAccount(0).is_close AndAlso Not DeptorMakingsAccountCache.DeptorAccount(0).Isclose_dateNull Then
                        props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, Util.GetDate(DeptorMakingsAccountCache.DeptorAccount(0).close_date, Util.DateFormat.LongDate), changedRow.param_id, True, changedRow.visible)
                    Else
                        props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, "__ _________ ____ г.", changedRow.param_id, True, changedRow.visible)
                    End If
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, "__ _________ ____ г.", changedRow.param_id, True, changedRow.visible)
                End If

            Case "MORTAGEACCOUNT.ACCOUNT"
                ' Mortgage account fields follow the makings-account pattern on
                ' DebtorMortageAccountCache, covering only ACCOUNT, BANK, KS and BIK.
                If DebtorMortageAccountCache.DeptorAccount.Count > 0 Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, DebtorMortageAccountCache.DeptorAccount(0).account, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                End If
            Case "MORTAGEACCOUNT.BANK"
                Dim value As String = CHOOSE_STR
                If DebtorMortageAccountCache.DeptorAccount.Count > 0 Then
                    value = ContactBO.GetContactName(DebtorMortageAccountCache.DeptorAccount(0).account_contact_id, True, True)
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "MORTAGEACCOUNT.KS"
                Dim value As String = CHOOSE_STR
                If DebtorMortageAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DebtorMortageAccountCache.DeptorAccount(0).account_contact_id)
                    If Not ContactDS.Contact(0).IsmiddlenameNull Then
                        value = ContactDS.Contact(0).middlename
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "MORTAGEACCOUNT.BIK"
                Dim value As String = CHOOSE_STR
                If DebtorMortageAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DebtorMortageAccountCache.DeptorAccount(0).account_contact_id)
                    If Not ContactDS.Contact(0).IsfirstnameNull Then
                        value = ContactDS.Contact(0).firstname
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)

            Case "CONFISCATEDBUILDING.ACCOUNT"
                ' Confiscated-building account fields follow the same pattern on
                ' DebtorConfiscatedBuildingAccountCache, covering ACCOUNT, BANK, KS and BIK.
                If DebtorConfiscatedBuildingAccountCache.DeptorAccount.Count > 0 Then
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, DebtorConfiscatedBuildingAccountCache.DeptorAccount(0).account, changedRow.param_id, True, changedRow.visible)
                Else
                    props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
                End If
            Case "CONFISCATEDBUILDING.BANK"
                Dim value As String = CHOOSE_STR
                If DebtorConfiscatedBuildingAccountCache.DeptorAccount.Count > 0 Then
                    value = ContactBO.GetContactName(DebtorConfiscatedBuildingAccountCache.DeptorAccount(0).account_contact_id, True, True)
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "CONFISCATEDBUILDING.KS"
                Dim value As String = CHOOSE_STR
                If DebtorConfiscatedBuildingAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DebtorConfiscatedBuildingAccountCache.DeptorAccount(0).account_contact_id)
                    If Not ContactDS.Contact(0).IsmiddlenameNull Then
                        value = ContactDS.Contact(0).middlename
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)
            Case "CONFISCATEDBUILDING.BIK"
                Dim value As String = CHOOSE_STR
                If DebtorConfiscatedBuildingAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DebtorConfiscatedBuildingAccountCache.DeptorAccount(0).account_contact_id)
                    If Not ContactDS.Contact(0).IsfirstnameNull Then
                        value = ContactDS.Contact(0).firstname
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)

            Case "SUM_ON_DEPOSIT"
                ' Stays "0,00" when there is no procedure row, the deposit info text is null or
                ' empty, or the transfer flag is off.
                Dim value As String = "0,00"

                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
                    If Not String.IsNullOrEmpty(manProc.info_about_deposit) Then
                        ' The deposit info is stored as JSON text on the first manager procedure
                        ' row and deserialised with Newtonsoft.Json.
                        Dim infoAboutDeposit = JsonConvert.DeserializeObject(Of OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit)(manProc.info_about_deposit)

                        If infoAboutDeposit.TransferInFavorOfAU Then
                            ' N2 gives two decimals with culture-dependent separators; for
                            ' example, 1234.5 becomes "1,234.50" under en-US.
                            value = String.Format("{0:N2}", infoAboutDeposit.TransferredToDeposit)
                        End If
                    End If
                End If


                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)

            Case "MAKINGSACCOUNT.OGRN"
                Dim value As String = CHOOSE_STR
                If DeptorMakingsAccountCache.DeptorAccount.Count > 0 Then
                    Dim ContactDS = ContactBO.GetById(DeptorMakingsAccountCache.DeptorAccount(0).account_contact_id)
                    ' OGRN comes from the bank contact's ogrn column, with CHOOSE_STR kept when it
                    ' is null.
                    If Not ContactDS.Contact(0).IsogrnNull Then
                        value = ContactDS.Contact(0).ogrn
                    End If
                End If
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, value, changedRow.param_id, True, changedRow.visible)

            Case Else
                ' Unrecognised custom names still get a row, so the user can fill them in.
                props.AddPropsRow(currenDocumentId, changedRow.datasource, changedRow.dataname, changedRow.name, changedRow.type, CHOOSE_STR, changedRow.param_id, True, changedRow.visible)
        End Select
        ' One progress step per call, including when the standard-header branch added nothing.
        RaiseStepEvent()
    End Sub

End Class
