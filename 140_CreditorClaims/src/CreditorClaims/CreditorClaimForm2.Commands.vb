' Turns the creditor-claim form's controls into data rows and drives the form's two toolbars and
' co-owner list. FillClaimRow copies control values into a CreditorClaim row. Before overwriting
' the row it may call BuildChangeDescription, which compares the old values with the form to build
' a log text. ApplyBuildingTotals computes new per-building totals, and SaveBuildingTotals writes
' them to the building rows. SaveContact and EnsureCreditorRegistry create or update the creditor
' contact and its registry entry. Toolbar clicks pass through ExecuteCommand, which checks
' IsCommandEnabled, runs the command and then calls Hashing to re-enable buttons from the history
' grid selection.
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.UIBase.Grid
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal
Imports OBVEVO.WebForms.BrowsersExternal
Imports OBVEVO.Support


Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits Form

#Region "Изменения в запись о требовании"
    ''' <summary>
    ''' Формирует строку с описанием изменений
    ''' </summary>
    ''' <param name="dr_BeforeChanging">Данные до последнего изменений</param>
    ''' <param name="reason">Новое основание включения</param>
    ''' <returns>Строка с описанием изменений</returns>
    Private Function BuildChangeDescription(ByVal dr_BeforeChanging As CreditorRegistryDS.CreditorClaimRow, ByVal reason As String) As String

        ' Builds the text by appending one fragment for each field whose stored value differs from
        ' the form, and sets _isReadOnly to True for every difference it finds. It must run before
        ' the row is overwritten, otherwise every comparison would see the new values. The first
        ' fragment is always present, so the result is never empty. Example: creditor X unchanged
        ' and building sum changed from 100 to 150 gives "Требование кредитора X, изменили сумму,
        ' уплаченную застройщику: " followed by both sums formatted by Util.FormatCurrency.
        Dim ErrorString As String = String.Empty

        ' A matching creditor name opens with the plain claim title. A different name opens with
        ' the from/to creditor change and already counts as a change.
        If dr_BeforeChanging._name.Equals(linkCreditor.txtText.Text) = True Then
            ErrorString = ErrorString & "Требование кредитора " & dr_BeforeChanging._name
        Else
            ErrorString = ErrorString & "Изменили кредитора: " & dr_BeforeChanging._name & " на " & linkCreditor.txtText.Text
            _isReadOnly = True
        End If
        ' The building is compared by the displayed combo text against _dateInText2, not by its
        ' id.
        If Not _dateInText2.Equals(Me.linkBuilding.ComboBox.Text) Then
            ErrorString = ErrorString & ", изменили объект строительства с """ & _dateInText2 & """ на """ & Me.linkBuilding.ComboBox.Text & """"
            _isReadOnly = True
        End If
        ' The sum is read from the text box text and compared as a Double with the stored value.
        Dim dBuildSum As Double = DirectCast(Me.txtBuildingSum, TextBox).Text
        If Convert.ToDouble(dr_BeforeChanging.building_sum) <> dBuildSum Then
            ErrorString = ErrorString & ", изменили сумму, уплаченную застройщику: " & Util.FormatCurrency(dr_BeforeChanging.building_sum) & " на " & Util.FormatCurrency(dBuildSum)
            _isReadOnly = True
        End If
        Dim dBuildRest As Double = DirectCast(Me.txtBuildingRest, TextBox).Text
        If Convert.ToDouble(dr_BeforeChanging.building_rest) <> dBuildRest Then
            ErrorString = ErrorString & ", изменили размер неисполненных обязательств: " & Util.FormatCurrency(dr_BeforeChanging.building_rest) & " на " & Util.FormatCurrency(dBuildRest)
            _isReadOnly = True
        End If
        If Not dr_BeforeChanging.building_info.Equals(Me.lnkPremiseProps.PremiseFormInfo.Formulation) Then
            ErrorString = ErrorString & ", изменили сведения о помещении: " & dr_BeforeChanging.building_info & " на " & Me.lnkPremiseProps.PremiseFormInfo.Formulation
            _isReadOnly = True
        End If
        If Not dr_BeforeChanging.reason.Equals(reason) Then
            ErrorString = ErrorString & ", изменили основание включения: " & dr_BeforeChanging.reason & " на " & reason
            _isReadOnly = True
        End If
        ' There are three cases. A null stored date with a field for which ValidateText returns a
        ' value reports only the new date. A stored date is compared as a short date string with
        ' the field text. A null stored date with ValidateText returning Nothing adds nothing.
        If dr_BeforeChanging.Isdate_inNull AndAlso txtDateIn.ValidateText IsNot Nothing Then
            ErrorString = ErrorString & ", изменили дату включения на " & txtDateIn.Text
            _isReadOnly = True
        ElseIf Not dr_BeforeChanging.Isdate_inNull Then
            If Not dr_BeforeChanging.date_in.ToShortDateString.Equals(Me.txtDateIn.Text) Then
                ErrorString = ErrorString & ", изменили дату включения: " & dr_BeforeChanging.date_in.ToShortDateString & " на " & Me.txtDateIn.Text
                _isReadOnly = True
            End If
        End If
        ' A null exclusion reason is treated as an empty string, so an empty field next to a null
        ' value is not reported as a change.
        If Not If(dr_BeforeChanging.Isexclude_reasonNull, String.Empty, dr_BeforeChanging.exclude_reason).Equals(Me.txtExcludeReason.Text) Then
            ErrorString = ErrorString & ", изменили основание исключения: " & If(dr_BeforeChanging.Isexclude_reasonNull, String.Empty, dr_BeforeChanging.exclude_reason) & " на " & Me.txtExcludeReason.Text
            _isReadOnly = True
        End If
        ' Same three-case rule as the inclusion date above, applied to the exclusion date.
        If dr_BeforeChanging.Isexclude_dateNull AndAlso txtExcludeDate.ValidateText IsNot Nothing Then
            ErrorString = ErrorString & ", изменили дату исключения на " & txtExcludeDate.Text
            _isReadOnly = True
        ElseIf Not dr_BeforeChanging.Isexclude_dateNull Then
            If Not dr_BeforeChanging.exclude_date.ToShortDateString.Equals(Me.txtExcludeDate.Text) Then
                ErrorString = ErrorString & ", изменили дату исключения: " & dr_BeforeChanging.exclude_date.ToShortDateString & " на " & Me.txtExcludeDate.Text
                _isReadOnly = True
            End If
        End If

        Return ErrorString
    End Function
#End Region
#Region "Вычисление публичных полей"
    ''' <summary>
    ''' Вычисляет общие суммы по объекту строительства
    ''' </summary>
    Private Sub ApplyBuildingTotals()

        ' Only row 0 of _originalDataSet is consulted. No data set, or an empty one, behaves like
        ' a claim that had no earlier amounts.
        Dim hasData As Boolean = (Not _originalDataSet Is Nothing) AndAlso _originalDataSet.CreditorClaim.Count > 0 ' Подготовка данных
        Dim bRoot As Boolean = False
        Dim mD, mR As Decimal ' Сумма до изменения
        mD = 0
        mR = 0

        If hasData Then
            Dim dr As CreditorRegistryDS.CreditorClaimRow = _originalDataSet.CreditorClaim(0)
            ' A row is a root when its claim_id equals its root_id and it is not archived. The
            ' same test is used in CanEditClaim.
            bRoot = (dr.claim_id = dr.root_id) AndAlso Not dr.is_archive
            ' mD and mR hold this claim's earlier contribution. It counts only for an existing
            ' claim that was included and had no exclusion date, and null amounts count as 0.
            If Not IsNew AndAlso dr.include AndAlso dr.Isexclude_dateNull Then ' Данные из последнего изменения
                If Not dr.Isbuilding_sumNull Then
                    mD = dr.building_sum
                End If
                If Not dr.Isbuilding_restNull Then
                    mR = dr.building_rest
                End If
            End If
        End If

        ' Only new claims or root rows recompute. For other rows the totals fields keep whatever
        ' they held before.
        If IsNew OrElse bRoot Then ' Пересчитаем суммы по этому объекту строительства

            Dim uAllSum As Decimal = 0 ' Новая общая сумма, уплаченая застройщику в рамках данного объекта строительства по всему реестру
            Dim uAllRest As Decimal = 0 ' Новый размер обязательств перед кредиторами по текущему объекту
            Dim tBuilder As Guid = GetBuildingId()
            Dim dsBuild As BuildingDS = BuildingBO.GetById(tBuilder)
            ' If the selected building is not found, both new totals start from 0.
            If dsBuild.Building.Count > 0 Then
                Dim drBuild As BuildingDS.BuildingRow = dsBuild.Building(0)
                '' Начальные значения сумм общих сумм по объекту
                uAllSum = drBuild.building_sum
                uAllRest = drBuild.building_rest
                ' Same building: the old contribution is removed before the new one is added.
                ' Example: building total 1000, old claim sum 200, new sum 250 gives 1000 - 200 +
                ' 250 = 1050.
                If Not IsNew AndAlso tBuilder.Equals(_buildingKeyId) Then ' Строительный объект не изменился, вычтем из общих сумм по предыдущей записи суммы по предыдущей записи, чтобы проактуализировать
                    uAllSum -= mD
                    uAllRest -= mR
                End If
            End If
            ' Changed building: the previous building's totals minus the old contribution go into
            ' _includeSumValue/_excludeSumValue. Example: previous total 1000 and old sum 200 give
            ' 800, while the new building's total simply gains the new sum.
            If Not IsNew AndAlso Not tBuilder.Equals(_buildingKeyId) Then ' изменился объект строительства, вычтем общие суммы по предыдущему объекту строительства
                Dim dsBuild2 As BuildingDS = BuildingBO.GetById(_buildingKeyId)
                If dsBuild2.Building.Count > 0 Then
                    Dim drBuild2 As BuildingDS.BuildingRow = dsBuild2.Building(0)
                    '' Начальные значения сумм общих сумм по объекту
                    _includeSumValue = drBuild2.building_sum
                    _excludeSumValue = drBuild2.building_rest
                    _includeSumValue -= mD
                    _excludeSumValue -= mR
                End If
            End If
            ' The claim adds to the totals only when it is included and not excluded. Empty amount
            ' fields add nothing.
            If Me.cbInclude.Checked AndAlso Not cbExclude.Checked Then ' Новая информация о кредиторе (включен)
                If Not String.IsNullOrEmpty(DirectCast(Me.txtBuildingSum, TextBox).Text) Then
                    uAllSum += DirectCast(Me.txtBuildingSum, TextBox).Text
                End If
                If Not String.IsNullOrEmpty(DirectCast(Me.txtBuildingRest, TextBox).Text) Then
                    uAllRest += DirectCast(Me.txtBuildingRest, TextBox).Text
                End If
            End If

            ' These values are what SaveBuildingTotals later writes to the selected building.
            _buildingSumValue = uAllSum
            _buildingRestValue = uAllRest

        End If

    End Sub
    ''' <summary>
    ''' Returns True for a new claim, or when row 0 of _originalDataSet is a non-archived root.
    ''' Without data and not new it returns False.
    ''' </summary>
    Private Function CanEditClaim() As Boolean
        Dim bRoot As Boolean
        If _originalDataSet IsNot Nothing AndAlso _originalDataSet.CreditorClaim.Count > 0 Then
            Dim dr As CreditorRegistryDS.CreditorClaimRow = _originalDataSet.CreditorClaim(0)
            bRoot = (dr.claim_id = dr.root_id) AndAlso Not dr.is_archive
        End If
        Return bRoot OrElse IsNew
    End Function
    ''' <summary>
    ''' Сохраняет в строке объекта строительства общие суммы
    ''' </summary>
    ''' <param name="blnChanged">Была ли смена объекта строительства, чтобы сохранить в нем предыдущие суммы включений</param>
    Private Sub SaveBuildingTotals(ByVal blnChanged As Boolean)
        ' Writes the totals computed by ApplyBuildingTotals. The selected building gets
        ' _buildingSumValue/_buildingRestValue, and the building in _buildingKeyId gets
        ' _includeSumValue/_excludeSumValue.
        Dim BuildingDS As BuildingDS
        Try ' Обновление суммы в строке объекта строительства
            BuildingDS = BuildingBO.GetById(GetBuildingId())
            ' Building(0) throws when the building is not found, and that error is wrapped by the
            ' outer handler.
            Dim dr As BuildingDS.BuildingRow = BuildingDS.Building(0)
            dr.building_sum = _buildingSumValue
            dr.building_rest = _buildingRestValue
            BuildingBO.Update(BuildingDS)
            Try
                ' blnChanged must agree with what ApplyBuildingTotals saw. Otherwise the previous
                ' building receives whatever values the two fields last held.
                If blnChanged Then ' Изменился объект строительства, обновляем предыдущий
                    Dim BuildingDS2 As BuildingDS = BuildingBO.GetById(_buildingKeyId)
                    Dim dr2 As BuildingDS.BuildingRow = BuildingDS2.Building(0)
                    dr2.building_sum = _includeSumValue
                    dr2.building_rest = _excludeSumValue
                    BuildingBO.Update(BuildingDS2)
                End If
            Catch ex As Exception
                ' This exception is raised inside the outer Try, so it is wrapped a second time
                ' with the outer message.
                Throw New Exception("Ошибка при обновлении общих сумм по предыдущему объекту строительства", ex)
            End Try
        Catch ex As Exception
            Throw New Exception("Ошибка при обновлении общих сумм по объекту строительства", ex)
        End Try
    End Sub
#End Region
#Region "Обновление строки таблицы CreditorClaim"
    ''' <summary>
    ''' Обновляет строку таблицы CreditorClaim на основе значений контролов 
    ''' </summary>
    ''' <param name="claimRow">обновляемая строка</param>
    ''' <param name="blnEfrsb">Сохраняются ли настройки по ЕФРСБ</param>
    ''' <param name="reason">Название основания включения (вместо кода объекта</param>
    Private Sub FillClaimRow(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow, ByVal blnEfrsb As Boolean, ByVal reason As String, ByVal blnNewRevision As Boolean)

        ' The change text is built only for an existing claim whose co-owners did not change and
        ' only when logging is turned on, and it is built while claimRow still holds the old
        ' values.
        If Not IsNew _
            AndAlso Not _isCoOwnersChanged _
            AndAlso Settings.Instance.ASaveLog Then
            _logDescription = BuildChangeDescription(claimRow, reason)
        End If
        DBCommon.SetDbValue(claimRow, "claim_no", Me.txtClaimNo.Text, DBCommon.DBTypeEnum.String)
        claimRow.include = Me.cbInclude.Checked

        DBCommon.SetDbValue(claimRow, "date_in", Me.txtDateIn.Text, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(claimRow, "reason", reason, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(claimRow, "building_sum", DirectCast(Me.txtBuildingSum, TextBox).Text, DBCommon.DBTypeEnum.Currency)
        DBCommon.SetDbValue(claimRow, "building_rest", DirectCast(Me.txtBuildingRest, TextBox).Text, DBCommon.DBTypeEnum.Currency)
        DBCommon.SetDbValue(claimRow, "building_info", lnkPremiseProps.PremiseFormInfo.Formulation, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(claimRow, "building_premise_info", Newtonsoft.Json.JsonConvert.SerializeObject(OBVEVO.Data.CS.BuildingDeveloper.Premise.PremiseFormInfoHelper.GetOnlyPremiseInfo(lnkPremiseProps.PremiseFormInfo)), DBCommon.DBTypeEnum.String)

        ' An included claim takes its line number from the next-number field when an archive copy
        ' is being created, otherwise from the current one. A claim that is not included gets a
        ' null line number.
        If claimRow.include Then
            If chkCreateArch.Checked Then
                DBCommon.SetDbValue(claimRow, "number_line", Me.txtNumberLineNext.Text, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(claimRow, "number_line", Me.txtNumberLine.Text, DBCommon.DBTypeEnum.String)
            End If
        Else
            claimRow.Setnumber_lineNull()
        End If

        ' The interest rate and period are always cleared for this kind of claim.
        claimRow.Setperc_rateNull()
        claimRow.Setperc_periodNull()

        DBCommon.SetDbValue(claimRow, "claim", Me.txtClaim.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(claimRow, "note", Me.txtNote.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(claimRow, "comment", Me.txtComment.Text, DBCommon.DBTypeEnum.String)

        ' The added timestamp is set only for a new claim or a new revision, so ordinary edits
        ' keep the first timestamp.
        If IsNew OrElse blnNewRevision Then
            claimRow.datetime_added = (DateTime.Now.ToString())
        End If

        ' Exclusion data is stored only when the exclude box is checked and the row is a root, or
        ' has no root yet. In every other case both exclusion fields are cleared.
        If Me.cbExclude.Checked AndAlso (claimRow.Isroot_idNull OrElse claimRow.root_id = claimRow.claim_id) Then
            DBCommon.SetDbValue(claimRow, "exclude_date", Me.txtExcludeDate.Text, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(claimRow, "exclude_reason", Me.txtExcludeReason.Text, DBCommon.DBTypeEnum.String)
        Else
            claimRow.Setexclude_dateNull()
            claimRow.Setexclude_reasonNull()
        End If
    End Sub
#End Region
#Region "Сохранение данных из контролов в объекты сохранения"
    ''' <summary>
    ''' Сохранение данных о кредиторе на основе заполненной формы
    ''' </summary>
    Private Sub SaveContact()

        ' Nothing is saved when _creditorModel is still Nothing after parsing.
        Me.ParseCreditorContent()

        If Not IsNothing(_creditorModel) Then
            ' контрагент
            Dim ContactDS As ContactDS = ContactBO.GetById(New Guid(DirectCast(Me.linkCreditor, Control).Tag.ToString), Nothing)
            Dim dr As ContactDS.ContactRow
            Dim NoContact As New ContactDS
            Dim IsNewContact As Boolean = True
            Dim IsDoubleCreditor As Boolean = False

            ' When the contact is found, its row is updated in place. Otherwise a new row is built
            ' in the separate NoContact data set that is used for creating it.
            If ContactDS.Contact.Count > 0 Then
                dr = ContactDS.Contact(0)
                IsNewContact = False
            Else
                dr = ContactBO.NewContactRow(NoContact)
            End If

            '
            ' Сохраняем основные поля
            '
            ContactMapper.UpdateContactFromCreditor(dr, _contactDetails, _creditorModel, IsNewContact)

            ' Обработка дубликатов
            If IsNewContact Then
                ' Duplicates are checked only for new contacts, first by full name and then, if
                ' none are found, by short name using the same full-name text.
                Dim sName As String = String.Empty
                If Not dr.IsContactFullNameNull Then sName = dr.ContactFullName
                Dim DoubleCreditorDS As ContactDS = ContactBO.ExistsByName(sName, Guid.Empty, Nothing)

                If DoubleCreditorDS.Contact.Count > 0 Then
                    ' Такой контрагент есть!
                    IsDoubleCreditor = ConfirmDuplicateContact(DoubleCreditorDS, Nothing, "", "", dr)
                Else
                    Dim DoubleCreditorDSShortName As ContactDS = ContactBO.ExistsByShortName(sName, Guid.Empty)
                    If DoubleCreditorDSShortName.Contact.Count > 0 Then
                        ' Такой контрагент есть!
                        IsDoubleCreditor = ConfirmDuplicateContact(DoubleCreditorDSShortName, Nothing, "", "", dr)
                    End If
                End If
            End If

            ' A confirmed duplicate skips both the database write and the update of the link
            ' control and claim contact id.
            If Not IsDoubleCreditor Then
                If IsNewContact Then
                    NoContact.Contact.AddContactRow(dr)
                    ContactBO.Create(NoContact, Nothing)
                    ContactController.AddLogsForRow(dr, "Создана запись ", _managerProcedureId, Nothing)
                Else
                    ContactBO.Update(ContactDS, dr, Nothing, Nothing)
                    ContactController.AddLogsForRow(dr, "Изменена запись ", _managerProcedureId, Nothing)
                End If
            End If

            ' заполняем данные о контрагенте
            If Not IsDoubleCreditor Then
                ' The link shows the short name when it is present and non-empty, otherwise the
                ' full name.
                If dr.IsshortnameNull OrElse String.IsNullOrEmpty(dr.shortname) Then
                    Me.linkCreditor.SetValue(dr.ContactFullName, dr.contact_id)
                Else
                    Me.linkCreditor.SetValue(dr.shortname, dr.contact_id)
                End If
                ' Only row 0 of _registryData receives the contact id.
                _registryData.CreditorClaim(0)._contact_id = dr.contact_id
            End If

            ' Группы - Здесь создаем объекты BuildingDeveloper
            Me.RefreshCreditorState()

        End If
    End Sub
    ''' <summary>
    ''' Сохранение данных в CreditorRegistry на основе контролов (в Dataset)
    ''' </summary>
    ''' <remarks>Не производит сохранения в БД</remarks>
    Private Sub EnsureCreditorRegistry(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow, ByVal contactId As Guid, ByVal buildingId As Guid, ByRef registryDS As CreditorRegistryDS)

        ' Fills registryDS with registry rows for this procedure, contact and building. Row 0 of
        ' the result is then linked to the claim. Nothing is written to the database here.
        CreditorRegistryBO.GetByCreditorForBuildings(_managerProcedureId, contactId, buildingId, registryDS, False, Nothing)

        ' With no existing entry, a new one is added. It gets a fresh creditor number, gets a line
        ' number only if the claim is included, and takes its queue, part, procedure and building
        ' from the form state.
        If registryDS.CreditorRegistry.Count = 0 Then
            Dim dr_CreditorRegistry As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryDS)
            dr_CreditorRegistry.creditor_no = CreditorRegistryBO.GetNextCreditorNumberForBuilding(_managerProcedureId, contactId, buildingId, Nothing)
            If Me.cbInclude.Checked Then
                dr_CreditorRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(_managerProcedureId, _creditorType, _excludeStatus, buildingId, Nothing)
            End If
            DBCommon.SetDbValue(dr_CreditorRegistry, "date_in", Me.txtDateIn.Text, DBCommon.DBTypeEnum.Date)
            dr_CreditorRegistry.contact_id = contactId
            dr_CreditorRegistry.queue = _creditorType
            dr_CreditorRegistry.part = _excludeStatus
            dr_CreditorRegistry.manproc_id = _managerProcedureId
            dr_CreditorRegistry.building_id = buildingId
            registryDS.CreditorRegistry.AddCreditorRegistryRow(dr_CreditorRegistry)

            claimRow.registry_id = dr_CreditorRegistry.registry_id
        Else
            Dim dr_CreditorRegistry As CreditorRegistryDS.CreditorRegistryRow = registryDS.CreditorRegistry(0)
            ' The existing entry is also copied into _originalDataSet before the claim is linked
            ' to it.
            _originalDataSet.CreditorRegistry.ImportRow(dr_CreditorRegistry)
            '' Связываем с этой записью
            claimRow.registry_id = dr_CreditorRegistry.registry_id

            If Me.cbInclude.Checked Then
                ' When included, the registry keeps the earliest inclusion date. Example: stored
                ' 10.05 and form 01.05 gives 01.05, while form 20.05 leaves 10.05.
                If dr_CreditorRegistry.Isdate_inNull Then ' возможно, исключили кредитора, который не включен
                    DBCommon.SetDbValue(dr_CreditorRegistry, "date_in", Me.txtDateIn.Text, DBCommon.DBTypeEnum.Date)
                Else
                    If Util.ParseDate(Me.txtDateIn.Text, Util.DateFormat.Default) < dr_CreditorRegistry.date_in Then
                        DBCommon.SetDbValue(dr_CreditorRegistry, "date_in", Me.txtDateIn.Text, DBCommon.DBTypeEnum.Date)
                    End If
                End If

                ' A missing or empty creditor number or line number is assigned only when the
                ' claim is included.
                If dr_CreditorRegistry.Iscreditor_noNull OrElse String.IsNullOrEmpty(dr_CreditorRegistry.creditor_no) Then
                    dr_CreditorRegistry.creditor_no = CreditorRegistryBO.GetNextCreditorNumberForBuilding(_managerProcedureId, contactId, buildingId, Nothing)
                End If
                If dr_CreditorRegistry.Isnumber_lineNull OrElse String.IsNullOrEmpty(dr_CreditorRegistry.number_line) Then
                    dr_CreditorRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(_managerProcedureId, _creditorType, _excludeStatus, Guid.Empty, Nothing)
                End If
            End If
        End If
        ' The claim copies its queue from the registry entry and always loses its claim_ref_id
        ' link.
        claimRow._queue = registryDS.CreditorRegistry(0).queue
        claimRow.Setclaim_ref_idNull()
    End Sub
#End Region
#Region "IMenuForQueueSubject (требования кредиторов)"
    ''' <summary>
    ''' Обработка команд на форме редактирования табличной части
    ''' </summary>
    ''' <param name="sender">Информация об объекте, инициировавшем событие</param>
    ''' <param name="e">Информация о событии</param>
    Private Sub OnCoOwnersToolbarClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick, ctlCoOwnersToolbar.ButtonClick
        ' Both toolbars share this handler, and each button's Tag is the command code passed to
        ' ExecuteCommand.
        ExecuteCommand(CStr(e.Button.Tag))
    End Sub
    ''' <summary>
    ''' Проверка доступности элемента интерфейса для таблицы требований
    ''' </summary>
    ''' <param name="element">Элемента интерфейса</param>
    ''' <returns>true - если операция доступна при текущем выделении строк, false - в обратном случае</returns>
    Private Function IsCommandEnabled(ByVal element As String) As Boolean
        ' _numberLineValue is the selected-row count from Hashing. ChangeRecord needs exactly one
        ' selected row and DelRecord needs at least one, while any other code is allowed. Example:
        ' two selected rows disable ChangeRecord but keep DelRecord enabled.
        Dim mayCreate As Boolean = (_numberLineValue > 0)
        Dim mayChange As Boolean = (_numberLineValue = 1)
        Dim mayDelete As Boolean = True
        Select Case element
            Case "ChangeRecord" : mayDelete = mayChange
            Case "DelRecord" : mayDelete = mayCreate
        End Select
        Return mayDelete
    End Function
    ''' <summary>
    ''' Изменяет доступность кнопок тулбара и меню
    ''' </summary>
    Private Sub Hashing()

        '' Текущее количество выделенных строк в грид
        _numberLineValue = GetSelectedRowCount(ctlHistoryGrid)

        ' Recounts the grid selection first, because IsCommandEnabled reads _numberLineValue.
        Dim b As ToolBarButton, checkMayBeOwner As Boolean

        For Each b In ctlToolBar.Buttons
            b.Enabled = IsCommandEnabled(CStr(b.Tag))
        Next

        For Each b In ctlCoOwnersToolbar.Buttons
            b.Enabled = IsCommandEnabled(CStr(b.Tag))
        Next

        ' The co-owner buttons are disabled for an archived claim, and removal also needs a
        ' selected list item.
        checkMayBeOwner = _registryData.CreditorClaim(0).is_archive
        btnDelCoOwner.Enabled = (lstCoOwners.Items.Count > 0) AndAlso (lstCoOwners.SelectedIndex > -1) AndAlso (Not checkMayBeOwner)
        btnAddCoOwner.Enabled = (Not checkMayBeOwner)
    End Sub
    ''' <summary>
    ''' Возвращает количество выделенных строк в гриде
    ''' </summary>
    ''' <param name="g">грид</param>
    Private Function GetSelectedRowCount(ByVal g As System.Windows.Forms.DataGrid) As Integer
        ' A grid without a data source counts as zero selected rows.
        If g.DataSource IsNot Nothing Then
            Dim it As Integer = Me.BindingContext(g.DataSource).Count
            Dim cnt As Integer = 0
            ' Each row is checked through IsSelected, and an exception on a row just leaves that
            ' row uncounted.
            For I As Integer = 0 To it - 1
                Try
                    If g.IsSelected(I) Then
                        cnt = cnt + 1
                    End If
                Catch
                End Try
            Next
            'Расчитывает текущее числоза - строчка находится на прокрутке и ниразу не выделенв
            If cnt = 0 AndAlso g.CurrentRowIndex >= 0 Then
                ' With no row explicitly selected, a current row still counts as one, so a single
                ' focused row can be edited or deleted.
                cnt = 1
            End If
            Return cnt
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Выполнение команд
    ''' </summary>
    ''' <param name="element">код команды</param>
    Private Sub ExecuteCommand(ByVal element As String)
        Try
            ' The enabled check is repeated here, and leaving at this point also skips the Hashing
            ' call at the end.
            If Not IsCommandEnabled(element) Then Exit Sub

            Select Case element
                'Обработка создания, изменения и удаления записи в таблице

                Case "AddRecord" : ShowHistoryDialog(True)
                Case "ChangeRecord" : ShowHistoryDialog(False)
                Case "DelRecord" : DeleteHistoryRecord()
                Case "Sort" : ApplySort(_registryData.CreditorClaimHistory, String.Format("{0},{1},{2}", "date_in", "number_line", "hist_id"), False)
                Case "Refresh" : LoadHistory()
                Case "AddCoOwner" : AddCoOwner()
                Case "DelCoOwner" : RemoveSelectedCoOwner()
                Case Else
                    ' Unknown command codes are raised and then shown to the user by the Catch
                    ' below.
                    Throw New NotSupportedException("Unknown command")
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        ' Button availability is refreshed after every command that ran, including failed ones,
        ' because a command can change the grid contents.
        Hashing()
    End Sub
    ''' <summary>
    ''' Вывод формы редактирования табличной части
    ''' </summary>
    Private Sub ShowHistoryDialog(Optional ByVal blnNew As Boolean = False)
        ' histId stays Guid.Empty for a new record, and that value is what the history form
        ' receives in that case.
        Dim histId As Guid = Guid.Empty
        Dim nObjSelected As Boolean = True
        Dim dsAccount As AccountDS
        Dim form As CreditorClaimBuildingHistoryForm
        If blnNew Then 'создаём новую запись
            Try
                ' In enterprise mode a new record needs Create permission. A failure during the
                ' permission check is logged and treated as a refusal.
                If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not (GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch AE As Exception
                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", AE)
                Exit Sub
            End Try
            ' The business layer limits each claim of this kind to a single repayment record, so a
            ' second one is refused.
            If Not CreditorClaimHistoryBO.IsValidCreateHistory(_claimId, Nothing) Then
                Alert.Warning(Me, "Нельзя создавать больше одного погашения по требованию о передаче жилого помещения.")
                Exit Sub
            End If
        Else
            'Если - выделен то как правило первый
            histId = GetSelectedClaimId(ctlHistoryGrid, nObjSelected)
        End If

        dsAccount = New AccountDS
        ' Both branches open the same history form for this claim and its stored building, and the
        ' history is reloaded only when the user confirms with OK.
        form = New CreditorClaimBuildingHistoryForm(histId, _claimId, _buildingKeyId, dsAccount, _projectGroup)
        If form.ShowDialog = DialogResult.OK Then LoadHistory()
    End Sub
    ''' <summary>
    ''' Удаление записи из таблицы
    ''' </summary>
    Private Sub DeleteHistoryRecord()

        'проверка прав пользователя
        Dim isCurrent As Boolean
        Try
            ' Deletion needs Delete permission in enterprise mode, and a failure during the check
            ' aborts the deletion.
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not (GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete)) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch AE As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", AE)
            Exit Sub
        End Try


        Dim msg As String
        'флаг -работаем ли с текущей записью или с выделенной
        isCurrent = True
        ' The id comes from the current or selected grid row and is deleted only after the user
        ' confirms, after which the history is reloaded.
        Dim histId As Guid = GetSelectedClaimId(ctlHistoryGrid, isCurrent)
        'Сообщение на удаление
        msg = "Вы действительно хотите удалить выделенную запись о погашении?"
        If Alert.YesNo(Me, msg) Then
            'удаляем выделенную запись
            CreditorClaimHistoryBO.Delete(histId)
            LoadHistory()
        End If
    End Sub
    ''' <summary>
    ''' Удаление совладельца сокредитора
    ''' </summary>
    Private Sub RemoveSelectedCoOwner()

        'проверка прав пользователя
        Try
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not (GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete)) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch AE As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", AE)
            Exit Sub
        End Try
        'Сообщение на удаление
        Dim msg As String = "Вы действительно хотите удалить совладельца требования?"
        ' _coOwnerIds and the list items are parallel by index, which is why the id at the
        ' selected index is removed together with that item. This changes only the in-memory list,
        ' not the database.
        If Alert.YesNo(Me, msg) Then
            'удаляем выделенную запись
            _coOwnerIds.Remove(_coOwnerIds.Item(lstCoOwners.SelectedIndex))
            lstCoOwners.Items.RemoveAt(lstCoOwners.SelectedIndex)
        End If
    End Sub
    ''' <summary>
    ''' Удаление совладельца
    ''' </summary>
    Private Sub DeleteCoOwnerRow(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow)
        Me.Cursor = Cursors.WaitCursor
        Try

            ' A Nothing row is ignored. The cursor is reset on both the success and the error
            ' path, and errors are rethrown as BOException.
            If Not claimRow Is Nothing Then
                Dim l As New List(Of CreditorRegistryDS.CreditorClaimRow)
                l.Add(claimRow)
                CreditorClaimBO.Delete(l, _isNewRecord)
                ' After deletion the last co-owner in the list is selected.
                lstCoOwners.SelectedIndex = lstCoOwners.Items.Count - 1
            End If

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Throw New BOException("Ошибка при удалении совладельца", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Добавление совладельца требования
    ''' </summary>
    Private Sub AddCoOwner()

        'проверка прав пользователя
        Try
            ' Adding a co-owner needs Update permission in enterprise mode.
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not (GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch AE As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", AE)
            Exit Sub
        End Try
        'Форма 
        Dim frm As New FormLookup(New LookupSettings("Выбор кредитора", LSuiteFilters.CC, TypeLookup.Lookup))

        If frm.ShowDialog = DialogResult.OK Then
            If Not frm.MyState.SelectItem Is Nothing Then
                ' The first value of the selected lookup item is parsed as the contact id, despite
                ' the variable's name.
                Dim tBuilder As Guid = New Guid(frm.MyState.SelectItem(0).ToString)
                ' The main creditor and existing co-owners are rejected, which keeps _coOwnerIds
                ' free of duplicates and aligned index by index with the list.
                If tBuilder = _registryData.CreditorClaim(0)._contact_id OrElse _coOwnerIds.Contains(tBuilder) Then
                    Alert.Info(Me, "Нельзя добавить контрагента, уже являющегося сокредитором требования!")
                    Exit Sub
                End If
                Dim dc As ContactDS.ContactRow = ContactBO.GetById(tBuilder, Nothing).Contact(0)
                Me.lstCoOwners.Items.Add(dc.ContactFullName)
                _coOwnerIds.Add(tBuilder)
                Dim drb As CreditorRegistryDS.CreditorClaimRow = _registryData.CreditorClaim(0)
                ' The first co-owner gives the claim a new claim_group_id, and later additions
                ' keep the existing one.
                If drb.Isclaim_group_idNull Then
                    drb.claim_group_id = Guid.NewGuid()
                End If
                ' The newly added co-owner is selected so that it can be removed straight away.
                lstCoOwners.SelectedIndex = lstCoOwners.Items.Count - 1
            End If
        End If
    End Sub
#End Region
End Class
End Namespace
