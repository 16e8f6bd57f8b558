' Moves one item's data between its ItemListRow and the edit form's controls, checks the input,
' and keeps dependent controls consistent while the user edits. LoadItemData copies the row into
' the controls. SaveItemData writes them back, creates or updates the record through ItemListBO,
' and then handles attached files. OnGroupChanged switches the form between money groups (group
' type 5 and above) and object groups (below 5) by showing or hiding panels and tabs.
' FormatPriceFields runs after most control changes to work out enabled, visible and layout state
' again. Both handlers end by calling ValidateItem, whose result decides whether OK is enabled,
' and they share _groupType, _accountData, _flag7, _lastGroupId and IsLocked.
Imports OBVEVO
Imports OBVEVO.Data
Imports GARTARO.Domain
Imports System.Collections.Generic

Namespace CreditorClaims
Partial Public Class ItemEditForm

    Inherits Form

    ''' <summary>
    ''' Заполняет поля значениями из переданной строки данных.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadItemData() 'DoFillFromRow
        'группу выбираем
        comboGroups.SelectedIndex = GroupIds.IndexOf(ItemListRow.group_id)

        'номер определяем
        txtItemNumber.Text = DBCommon.StringDBValue(ItemListRow, "item_number", DBCommon.DBTypeEnum.String)

        txtInventoryNumber.Text = DBCommon.StringDBValue(ItemListRow, "inventory_number", DBCommon.DBTypeEnum.String)

        ' made_year is formatted as an Integer, while the neighbouring fields are read as plain
        ' strings.
        txtMadeYear.Text = DBCommon.StringDBValue(ItemListRow, "made_year", DBCommon.DBTypeEnum.Integer)
        ' Quantity is read as a string here, but SaveItemData writes it back as a Double.
        txtQuantity.Text = DBCommon.StringDBValue(ItemListRow, "quantity", DBCommon.DBTypeEnum.String)
        ' For object groups the quantity unit lives in the "valuta" column, the same column money
        ' groups use for their currency (see SaveItemData).
        cbQuantityUnit.Text = DBCommon.StringDBValue(ItemListRow, "valuta", DBCommon.DBTypeEnum.String)

        txtPriceBalance.Text = DBCommon.StringDBValue(ItemListRow, "price_balance", DBCommon.DBTypeEnum.Currency)
        txtPricePermanent.Text = DBCommon.StringDBValue(ItemListRow, "price_permanent", DBCommon.DBTypeEnum.Currency)
        txtPriceEstimation.Text = DBCommon.StringDBValue(ItemListRow, "price_estimation", DBCommon.DBTypeEnum.Currency)

        ' Account transactions are looked up only for sold items. The result goes to ItemSold1 and
        ' is checked again by FormatPriceFields if the sold box is later cleared.
        cbItemSold.Checked = DBCommon.BoolDBValue(ItemListRow, "item_sold")
        If cbItemSold.Checked Then
            _accountData = BO.AccountTransactionBO.GetRecordForItemId(ItemListRow.item_id, Nothing)
        End If
        ItemSold1.LoadSoldItem(ItemListRow, _accountData, GetManProcRow.procedure_id)

        ' ItemOwnedbyMortgagee loads from the row itself; its price and reason fields are filled
        ' again below, but only for pledged items.
        ItemOwnedbyMortgagee.LoadFromRow(ItemListRow)
        cbExclude.Checked = DBCommon.BoolDBValue(ItemListRow, "item_exclude")
        cbItemDeposit.Checked = DBCommon.BoolDBValue(ItemListRow, "item_deposit")
        txtComment.Text = DBCommon.StringDBValue(ItemListRow, "comment", DBCommon.DBTypeEnum.String)

        cbIsWriteOff.Checked = DBCommon.BoolDBValue(ItemListRow, "is_write_off")
        txtWriteOffReason.Text = DBCommon.StringDBValue(ItemListRow, "write_off_reason", DBCommon.DBTypeEnum.String)
        cbIsAvailable.Checked = DBCommon.BoolDBValue(ItemListRow, "is_available")
        cbAtBalance.Checked = DBCommon.BoolDBValue(ItemListRow, "at_balance")

        ' The mortgagee checkbox and its detail fields are shown and loaded only when the item is
        ' marked as a deposit (pledge).
        If (cbItemDeposit.Checked) Then
            cbOwnedByMortgagee.Visible = True
            ItemOwnedbyMortgagee.Visible = cbOwnedByMortgagee.Checked
            cbOwnedByMortgagee.Checked = DBCommon.BoolDBValue(ItemListRow, "owned_by_mortgagee")
            ItemOwnedbyMortgagee.OwnedByMortgagee = cbOwnedByMortgagee.Checked
            ItemOwnedbyMortgagee.txtPriceOwned.Text = DBCommon.StringDBValue(ItemListRow, "owned_by_price", DBCommon.DBTypeEnum.Currency)
            ItemOwnedbyMortgagee.txtReasonOwned.Text = DBCommon.StringDBValue(ItemListRow, "owned_by_reason", DBCommon.DBTypeEnum.String)
        End If

        ' The json column is deserialized with Newtonsoft into RealEstateInfo and copied field by
        ' field into the real-estate tab. A date mask is filled only when its date is present, so
        ' missing dates leave the mask empty.
        If Not ItemListRow.IsjsonNull Then
            _realEstateInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Domain.ItemInfo.RealEstateInfo)(ItemListRow.json)
            txtAddressObject.Text = _realEstateInfo.Address
            txtFoundationReg.Text = _realEstateInfo.FoundationGosReg
            txtKadastNumber.Text = _realEstateInfo.KadastrNumber
            txtNumberReg.Text = _realEstateInfo.NumberGosReg
            If Not _realEstateInfo.DateGosReg Is Nothing Then mtbDateReg.Text = _realEstateInfo.DateGosReg
            If Not _realEstateInfo.DateTerminationRight Is Nothing Then mtbDateRegTerminationRight.Text = _realEstateInfo.DateTerminationRight
            comboAppointmentObject.SelectedItem = _realEstateInfo.Appointment
            comboRestrictionRight.SelectedItem = _realEstateInfo.RestrictionRight
            txtSquareObject.Text = _realEstateInfo.SquareObject.ToString()
            comboVidRight.SelectedItem = _realEstateInfo.VidRight
        End If

        ' Tags come from LoadAssetTags for the current group. The loop does not exit early, so if
        ' several items carry the stored value, the last one stays selected.
        If Not ItemListRow.IstagNull Then
            For Each item As AssetsTagItem In cmbAssestTag.Items
                If item.Value = ItemListRow.tag Then
                    cmbAssestTag.SelectedItem = item
                End If
            Next
        End If

        ' The write-off date is shown as a short date string only when the column is not null.
        If Not ItemListRow.Iswrite_off_dateNull Then
            mtbWriteOffDate.Text = DBCommon.DateDBValue(ItemListRow, "write_off_date").ToShortDateString
        End If
        ' A cancelled item is locked. This flag disables the claim, deposit and sold controls
        ' below and again in every FormatPriceFields run.
        IsLocked = DBCommon.BoolDBValue(ItemListRow, "is_canceled")

        ' The claim combo is cleared first, so an empty claim_id (Guid.Empty) leaves nothing
        ' selected; otherwise the first combo item with the same ClaimID is chosen.
        cmbClaim.SelectedIndex = -1
        If DBCommon.GuidDBValue(ItemListRow, "claim_id") <> Guid.Empty Then
            For Each i As DataUtils.CreditorClaimComboItem In cmbClaim.Items
                If i.ClaimID = ItemListRow.claim_id Then
                    cmbClaim.SelectedItem = i
                    Exit For
                End If
            Next
        End If

        ' Claim selection is editable only for deposit items; FormatPriceFields enforces the same
        ' rule later.
        If (cbItemDeposit.Checked) Then
            cmbClaim.Enabled = True
            pvClaims.Enabled = True
        End If

        If (Not ItemListRow.Isreason_for_exclusionNull()) Then
            If (Not String.IsNullOrEmpty(ItemListRow.reason_for_exclusion)) Then
                linkReasonForExclusion.Text = ItemListRow.reason_for_exclusion
            End If
        End If

        If IsLocked Then
            cbItemDeposit.Enabled = False
            cmbClaim.Enabled = False
            pvClaims.Enabled = False
            cbItemSold.Enabled = False
            ItemSold1.ItemSold = False
        End If

        ' Write-off reason and date are editable only when the write-off box is ticked.
        If (cbIsWriteOff.Checked) Then
            txtWriteOffReason.Enabled = True
            mtbWriteOffDate.Enabled = True
            dtpWriteOffDate.Enabled = True
        End If

        ' Money groups store their amount in item_sum. Group type 6 also has a subtype index
        ' (type6), and index 1 additionally carries a currency and a bank account.
        If _groupType >= 5 Then
            txtSum.Text = DBCommon.StringDBValue(ItemListRow, "item_sum", DBCommon.DBTypeEnum.Currency)
            If _groupType = 6 Then
                comboType6Types.SelectedIndex = DBCommon.IntDBValue(ItemListRow, "type6", 0)
                If (comboType6Types.SelectedIndex = 1) Then
                    ' Only entries 0 to 2 are matched against the stored valuta. On reaching i = 3
                    ' the stored text is typed into the combo instead. Example: if valuta equals
                    ' entry 1, index 1 is selected; if it matches none of entries 0–2, it ends up
                    ' as free text.
                    For i As Integer = 0 To comboValuta.Items.Count
                        If i = 3 Then
                            comboValuta.Text = DBCommon.StringDBValue(ItemListRow, "valuta", DBCommon.DBTypeEnum.String)
                            Exit For
                        End If
                        If CStr(comboValuta.Items(i)) = (DBCommon.StringDBValue(ItemListRow, "valuta", DBCommon.DBTypeEnum.String)) Then
                            comboValuta.SelectedIndex = i
                            Exit For
                        End If
                    Next
                    If Not ItemListRow.IsbankNull Then
                        ' MatchesItemBank picks the ClaimRecord for the stored bank. If none
                        ' matches, FirstOrDefault returns Nothing and the list is left without a
                        ' selection.
                        lstAccount.SelectedItem = lstAccount.Items.OfType(Of ClaimRecord).FirstOrDefault(AddressOf MatchesItemBank)
                    End If
                End If
            End If
            ' Money groups have no bidding-preparation tab; OnGroupChanged uses the same rule for
            ' types 5 and 6.
            TabControl1.TabPages.Remove(TabBiddingPreparation)
            TabBiddingPreparation.Visible = False
        End If

        '========================================
        'вызов всех событий чтоб сформировать форму
        LoadItemData(ItemListRow)

        ' The name is set last because selecting group 6 in OnGroupChanged clears txtName; setting
        ' it earlier would lose it. The window title is built from the loaded name.
        txtName.Text = DBCommon.StringDBValue(ItemListRow, "name", DBCommon.DBTypeEnum.String)
        Me.Text = "Параметры объекта — " & txtName.Text
        ' Continue-creation only applies to new items, so it is hidden when an existing row is
        ' loaded.
        cbContinueCreation.Visible = False
    End Sub

    ''' <summary>
    ''' Переносит значения полей в строку и сохраняет объект (обратное LoadItemData): новый и
    ''' клонированный объект создаётся, существующий обновляется, затем сохраняются изменения
    ''' во вложенных файлах (файлы нового объекта переносятся в его папку).
    ''' </summary>
    Private Sub SaveItemData()
        ' row is the form's own ItemListRow, so every assignment below changes that row in place
        ' before it is saved.
        Dim row As ItemListDS.ItemListRow = ItemListRow
        ' A group must be selected; ValidateItem requires comboGroups, so OK stays disabled while
        ' SelectedIndex is -1.
        row.group_id = GroupIds(comboGroups.SelectedIndex)
        ' item_number is stored as an Integer; ValidateItem limits it to the range 1 to 99999999.
        DBCommon.SetDbValue(row, "item_number", txtItemNumber.Text, DBCommon.DBTypeEnum.Integer)
        DBCommon.SetDbValue(row, "name", txtName.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "comment", txtComment.Text, DBCommon.DBTypeEnum.String)
        ' Money groups write only sum, currency and type-6 data; the object columns in the Else
        ' branch are left as they were.
        If _groupType >= 5 Then
            DBCommon.SetDbValue(row, "item_sum", txtSum.Text, DBCommon.DBTypeEnum.Currency)
            DBCommon.SetDbValue(row, "valuta", comboValuta.Text, DBCommon.DBTypeEnum.String)
            If _groupType = 6 Then
                row.type6 = comboType6Types.SelectedIndex
                ' Bank money keeps the debtor account it lies on (MatchesItemBank finds it again).
                Dim account As ClaimRecord = TryCast(lstAccount.SelectedItem, ClaimRecord)
                ' A bank is kept only for subtype 1 with a selected account that has a debtor
                ' account; every other case clears the bank column.
                If comboType6Types.SelectedIndex = 1 AndAlso account IsNot Nothing AndAlso account.DebtorAccount IsNot Nothing Then
                    row.bank = account.DebtorAccount.deptor_account_id
                Else
                    row.SetbankNull()
                End If
                ' For type 6 the json column holds the serialized result of BuildAccountItem
                ' instead of real-estate data.
                row.json = Newtonsoft.Json.JsonConvert.SerializeObject(BuildAccountItem())
            End If
        Else
            ' Object groups write every object field. Quantity goes in as a Double and all prices
            ' as Currency.
            DBCommon.SetDbValue(row, "inventory_number", txtInventoryNumber.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "made_year", txtMadeYear.Text, DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(row, "quantity", txtQuantity.Text, DBCommon.DBTypeEnum.Double)
            DBCommon.SetDbValue(row, "valuta", cbQuantityUnit.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "price_balance", txtPriceBalance.Text, DBCommon.DBTypeEnum.Currency)
            DBCommon.SetDbValue(row, "price_permanent", txtPricePermanent.Text, DBCommon.DBTypeEnum.Currency)
            DBCommon.SetDbValue(row, "price_estimation", txtPriceEstimation.Text, DBCommon.DBTypeEnum.Currency)
            row.item_sold = cbItemSold.Checked
            DBCommon.SetDbValue(row, "price_sold", ItemSold1.PriceSold, DBCommon.DBTypeEnum.Currency)
            ' Dates that IsDate rejects, including empty text, are stored as Nothing rather than
            ' raising a conversion error.
            DBCommon.SetDbValue(row, "date_sold", If(IsDate(ItemSold1.SoldDate), ItemSold1.SoldDate, Nothing), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(row, "sold_contract_number", ItemSold1.SoldContractNumber, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "method_implementation", ItemSold1.GetSelectedMethodImplementation, DBCommon.DBTypeEnum.String)
            row.owned_by_mortgagee = cbOwnedByMortgagee.Checked
            DBCommon.SetDbValue(row, "owned_by_price", ItemOwnedbyMortgagee.PriceOwned, DBCommon.DBTypeEnum.Currency)
            DBCommon.SetDbValue(row, "owned_by_reason", ItemOwnedbyMortgagee.ReasonOwned, DBCommon.DBTypeEnum.String)
            row.item_exclude = cbExclude.Checked
            row.item_deposit = cbItemDeposit.Checked
            row.is_write_off = cbIsWriteOff.Checked
            DBCommon.SetDbValue(row, "write_off_reason", txtWriteOffReason.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "write_off_date", If(IsDate(mtbWriteOffDate.Text), mtbWriteOffDate.Text, Nothing), DBCommon.DBTypeEnum.Date)
            row.is_available = cbIsAvailable.Checked
            row.at_balance = cbAtBalance.Checked
            ' A claim is stored only for deposit items that have a selected claim; otherwise
            ' claim_id is set to null.
            If cbItemDeposit.Checked AndAlso cmbClaim.SelectedItem IsNot Nothing Then
                row.claim_id = DirectCast(cmbClaim.SelectedItem, DataUtils.CreditorClaimComboItem).ClaimID
            Else
                row.Setclaim_idNull()
            End If
            ' There is no Else branch, so when no tag is selected the row keeps whatever tag it
            ' already had.
            If cmbAssestTag.SelectedItem IsNot Nothing Then row.tag = CShort(DirectCast(cmbAssestTag.SelectedItem, AssetsTagItem).Value)
            ' The real-estate panel is enabled only for the four real-estate groups in
            ' OnGroupChanged. The edits go into the existing _realEstateInfo object, which is then
            ' serialized into json.
            If panelRealEstate.Enabled Then
                _realEstateInfo.Address = txtAddressObject.Text
                _realEstateInfo.FoundationGosReg = txtFoundationReg.Text
                _realEstateInfo.KadastrNumber = txtKadastNumber.Text
                _realEstateInfo.NumberGosReg = txtNumberReg.Text
                _realEstateInfo.DateGosReg = If(IsDate(mtbDateReg.Text), mtbDateReg.Text, Nothing)
                _realEstateInfo.DateTerminationRight = If(IsDate(mtbDateRegTerminationRight.Text), mtbDateRegTerminationRight.Text, Nothing)
                _realEstateInfo.Appointment = CStr(comboAppointmentObject.SelectedItem)
                _realEstateInfo.RestrictionRight = CStr(comboRestrictionRight.SelectedItem)
                ' An empty area becomes 0. Any other text goes through CDbl, which ValidateItem
                ' has already checked as a double.
                _realEstateInfo.SquareObject = If(String.IsNullOrEmpty(txtSquareObject.Text), 0, CDbl(txtSquareObject.Text))
                _realEstateInfo.VidRight = CStr(comboVidRight.SelectedItem)
                row.json = Newtonsoft.Json.JsonConvert.SerializeObject(_realEstateInfo)
            End If

            ' The bidding page fills an exposure object. Category and stage names are mapped to
            ' ids, and the classification and recipient lists are stored as JSON through
            ' JavaScriptSerializer.
            Dim exposure As New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ
            biddingPreparationPage.DataSave(exposure)
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
            row.category_id = BiddingItemCategoriesExtensions.GetByName(exposure.Категория)
            row.bidding_stage_id = BiddingItemStagesExtensions.GetByName(exposure.Стадия)
            row.fedresurs_class_json = serializer.Serialize(exposure.КлассификацияЕФРСБ)
            row.recepient_all = exposure.Круг_лиц_с_доступом.ToAll
            row.recepient_pro = exposure.Круг_лиц_с_доступом.ToSelectedPro
            row.recepient_pro_json = serializer.Serialize(exposure.Круг_лиц_с_доступом.SelectedPro)
            ' GetRegionCode returns a negative value when no region applies; in that case the
            ' column is set to null instead of storing the number.
            Dim regionCode As Short = GetRegionCode(Convert.ToString(cmbRegion.SelectedItem))
            If regionCode >= 0 Then
                row.region_code = regionCode.ToString()
            Else
                row.Setregion_codeNull()
            End If
        End If
        ' The flag records whether the attached-file list has any entries at save time.
        row.has_pinned_file = lstAttachedFiles.Items.Count > 0

        ' Both a new item and a clone are inserted; only an existing item is updated.
        If IsNewItem OrElse IsCloneMode Then
            BO.ItemListBO.Create(ItemListData)
        Else
            BO.ItemListBO.Update(ItemListData)
        End If
        ResetPreviewHost()
        ' The preview host is reset before files are handled. When CollateralId is empty, attached
        ' files are copied to the folder of the row's item_id.
        If CollateralId = Guid.Empty Then _attachedFiles.CopyFilesToNewItem(row.item_id)
    End Sub

    Private Sub OnOkClick(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            ' Any exception from saving is caught below, shown to the user, and the form stays
            ' open.
            SaveItemData()
            ' "Продолжить создание": the form stays open for the next new item; the caller still
            ' gets OK when it closes (OnFormClosing).
            If IsNewItem AndAlso cbContinueCreation.Checked Then
                IsRetained = True
                DialogResult = DialogResult.None
                ' After a continued save, the form is prepared for the next new item instead of
                ' closing.
                PrepareNewItem()
            End If
        Catch ex As Exception
            Common.Alert.ShowErrorBox(ex)
            ' btnOk carries DialogResult OK; None keeps the form open after a failed save.
            DialogResult = DialogResult.None
        End Try
    End Sub
    ''' <summary>
    ''' Валидация данных о лоте
    ''' </summary>
    ''' <returns></returns>
    Private Function ValidateItem() As Boolean 'validation
        ' The context reports results through tipValidation. In every branch each control is
        ' either checked or explicitly marked valid, so errors left over from a previous group
        ' type are cleared.
        Dim validate As New Common.Validation.ValidationContext(tipValidation)
        validate.ValidateRequired(txtItemNumber, -1, False)
        ' Item numbers must be integers between 1 and 99999999.
        validate.ValidateInteger(txtItemNumber, 1, 99999999)
        pvGroup.ControlValidate(validate.ValidateRequired(comboGroups, -1, False))
        validate.ValidateRequired(txtName, -1, False)
        Dim validGroup As Boolean = True
        If _groupType < 5 Then
            ' The year must be exactly four digits. Quantity must be at least 0.0001, and prices
            ' must be zero or more.
            validate.ValidateRegEx(txtMadeYear, "^\d{4}$", "Введенное значение не является годом")
            validate.ValidateDouble(txtQuantity, 0.0001, 999999999999.99)
            validate.ValidateCurrency(txtPriceBalance, 0, Double.MaxValue)
            validate.ValidateCurrency(txtPricePermanent, 0, Double.MaxValue)
            validate.ValidateCurrency(txtPriceEstimation, 0, Double.MaxValue)
            ' A deposit item needs a claim. A combo entry whose ClaimID is Guid.Empty counts the
            ' same as no selection, and validGroup carries this result to pvClaims.
            If (cbItemDeposit.Checked) Then
                Dim selectedItem As Object
                selectedItem = cmbClaim.SelectedItem
                If (selectedItem Is Nothing) Then
                    validate.MarkError(cmbClaim, "Выберите кредитора")
                    validGroup = False
                Else
                    If (DirectCast(selectedItem, DataUtils.CreditorClaimComboItem).ClaimID = Guid.Empty) Then
                        validate.MarkError(cmbClaim, "Выберите кредитора")
                        validGroup = False
                    Else
                        validate.MarkValid(cmbClaim)
                    End If
                End If
            Else
                validate.MarkValid(cmbClaim)
            End If

            ' When an item is written off, both the date and the reason are required.
            If cbIsWriteOff.Checked = True Then
                validate.ValidateDate(mtbWriteOffDate, False)
                validate.ValidateRequired(mtbWriteOffDate)
                validate.ValidateRequired(txtWriteOffReason, -1, False)
            Else
                validate.MarkValid(mtbWriteOffDate)
                validate.MarkValid(txtWriteOffReason)
            End If
        Else
            validate.MarkValid(txtMadeYear)
            validate.MarkValid(txtQuantity)
            validate.MarkValid(txtPriceBalance)
            validate.MarkValid(txtPricePermanent)
            validate.MarkValid(txtPriceEstimation)
            validate.MarkValid(cmbClaim)
        End If
        ' pvClaims shows the claim result only while it is visible and enabled, which
        ' OnGroupChanged and FormatPriceFields decide.
        If (pvClaims.Visible And pvClaims.Enabled) Then
            pvClaims.ControlValidate(validGroup)
        End If
        ' Money groups require a sum of zero or more. Subtype 1 also needs a currency and a
        ' selected account.
        If _groupType >= 5 Then
            validate.ValidateRequired(txtSum, -1, False)
            validate.ValidateCurrency(txtSum, 0, Double.MaxValue)
            If comboType6Types.SelectedIndex = 1 Then
                validate.ValidateRequired(comboValuta, -1, False)
                validate.ValidateListControlSelection(lstAccount)
            Else
                validate.MarkValid(comboValuta)
                validate.MarkValid(lstAccount)
            End If
        Else
            validate.MarkValid(txtSum)
            validate.MarkValid(comboValuta)
            validate.MarkValid(lstAccount)
        End If
        ' Area accepts any double value; an empty field is turned into 0 when saving.
        If panelRealEstate.Enabled Then
            validate.ValidateDouble(txtSquareObject, Double.MinValue, Double.MaxValue)
        End If

        ' The sold and mortgagee sub-controls add their own checks to the same context, but only
        ' while they are visible.
        If (ItemSold1.Visible) Then
            ItemSold1.ValidateSoldFields(validate)
        End If
        If (ItemOwnedbyMortgagee.Visible) Then
            ItemOwnedbyMortgagee.ValidatePrice(validate)
        End If

        ' Registration dates are optional and are checked only when text has been entered.
        If (panelRealEstate.Visible) Then
            If (Not String.IsNullOrEmpty(mtbDateReg.Text)) Then
                validate.ValidateDate(mtbDateReg, False)
            Else
                validate.MarkValid(mtbDateReg)
            End If
            If (Not String.IsNullOrEmpty(mtbDateRegTerminationRight.Text)) Then
                validate.ValidateDate(mtbDateRegTerminationRight, False)
            Else
                validate.MarkValid(mtbDateRegTerminationRight)
            End If
        Else
            validate.MarkValid(mtbDateReg)
            validate.MarkValid(mtbDateRegTerminationRight)
        End If

        Return validate.Validated
    End Function

    ''' <summary>
    ''' Если группа не выбрана — блокируем кнопку
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnGroupChanged(sender As Object, e As EventArgs) Handles comboGroups.SelectedIndexChanged
        ' With no group selected, validation fails on the required group, and forgetting the last
        ' group makes the next choice count as a change.
        If comboGroups.SelectedIndex = -1 Then
            btnOk.Enabled = ValidateItem()
            _lastGroupId = Nothing
            Return
        End If

        ' If the group row cannot be read, the user is warned and the form closes.
        Dim gTypeData As ItemGroupDS = BO.ItemGroupBO.GetById(GroupIds(comboGroups.SelectedIndex))

        If gTypeData.ItemGroup.Count = 0 Then
            Common.Alert.Warning(Me, "Ошибка при получении данных группы.")
            Close()
            Return
        End If

        ' _groupType drives every visibility and enabled rule below: 5 or more means money, less
        ' than 5 means object.
        _groupType = gTypeData.ItemGroup(0).group_type
        LoadAssetTags(gTypeData.ItemGroup(0))
        pnlMoney.Visible = _groupType >= 5
        pnlMoney.Enabled = _groupType >= 5
        pnlObject.Visible = _groupType < 5
        pnlObject.Enabled = _groupType < 5

        ' The real-estate tab is inserted at position 3 only for these four group names, compared
        ' after LTrim so leading spaces in the list text do not matter. It is removed for all
        ' other groups.
        If (LTrim(comboGroups.SelectedItem.ToString()).Equals("Земельный участок") _
            OrElse LTrim(comboGroups.SelectedItem.ToString()).Equals("Изолированное помещение") _
            OrElse LTrim(comboGroups.SelectedItem.ToString()).Equals("Здания") _
            OrElse LTrim(comboGroups.SelectedItem.ToString()).Equals("Сооружения")) Then
            If (Not TabControl1.TabPages.Contains(TabPageForRealEstate)) Then
                TabControl1.TabPages.Insert(3, TabPageForRealEstate)
            End If
            panelRealEstate.Enabled = True
            panelRealEstate.Visible = True
            UpdateAppointmentObjects()
        Else
            TabControl1.TabPages.Remove(TabPageForRealEstate)
            panelRealEstate.Enabled = False
            panelRealEstate.Visible = False
        End If

        comboValuta.Enabled = _groupType >= 5
        comboType6Types.Enabled = _groupType >= 5
        lstAccount.Enabled = _groupType >= 5

        txtInventoryNumber.Enabled = _groupType < 5
        txtMadeYear.Enabled = _groupType < 5
        txtQuantity.Enabled = _groupType < 5
        cbQuantityUnit.Enabled = _groupType < 5

        txtPriceBalance.Enabled = _groupType < 5
        txtPricePermanent.Enabled = _groupType < 5
        txtPriceEstimation.Enabled = _groupType < 5
        cbExclude.Enabled = _groupType < 5
        linkReasonForExclusion.Enabled = _groupType < 5

        cbItemDeposit.Enabled = _groupType < 5
        cmbClaim.Enabled = _groupType < 5
        pvClaims.Visible = _groupType < 5
        cbItemSold.Enabled = _groupType < 5
        ItemSold1.ItemSold = _groupType < 5

        cbOwnedByMortgagee.Enabled = _groupType < 5
        ItemOwnedbyMortgagee.Enabled = _groupType < 5
        ItemOwnedbyMortgagee.OwnedByMortgagee = _groupType < 5

        cbIsWriteOff.Enabled = _groupType < 5
        txtWriteOffReason.Enabled = _groupType < 5
        mtbWriteOffDate.Enabled = _groupType < 5
        dtpWriteOffDate.Enabled = _groupType < 5
        cbIsAvailable.Enabled = _groupType < 5
        cbAtBalance.Enabled = _groupType < 5

        ' The subtype selector and account list, with their labels, exist only for group type 6.
        Label15.Visible = _groupType = 6
        Label21.Visible = _groupType = 6
        comboType6Types.Visible = _groupType = 6
        lstAccount.Visible = _groupType = 6

        ' _flag7 is set when group 6 clears the name. Example: choosing group 6 clears txtName and
        ' sets the flag; switching next to group 3 clears the name again and resets the flag.
        If _flag7 AndAlso _groupType <> 6 Then
            _flag7 = False
            txtName.Text = String.Empty
        End If
        ' Types 1, 2 and 4 disable inventory, year, quantity and unit. Type 5 disables currency
        ' and subtype. Type 6 preselects subtype 1, reloads accounts and moves focus to the sum.
        Select Case _groupType
            Case 1
                txtInventoryNumber.Enabled = False
                txtMadeYear.Enabled = False
                txtQuantity.Enabled = False
                cbQuantityUnit.Enabled = False
            Case 2
                txtInventoryNumber.Enabled = False
                txtMadeYear.Enabled = False
                txtQuantity.Enabled = False
                cbQuantityUnit.Enabled = False
            Case 4
                txtInventoryNumber.Enabled = False
                txtMadeYear.Enabled = False
                txtQuantity.Enabled = False
                cbQuantityUnit.Enabled = False
            Case 5
                comboValuta.Enabled = False
                comboType6Types.Enabled = False
                comboType6Types.SelectedIndex = -1
            Case 6
                txtName.Text = String.Empty
                comboType6Types.SelectedIndex = 1
                comboValuta.Enabled = True
                comboValuta.SelectedValue = 0
                lstAccount.Enabled = True
                ReloadAccounts("")   'drop lst & select 1st
                txtSum.Select()
                _flag7 = True
        End Select

        ' The bidding-preparation tab is shown for every type except 5 and 6, and it is added only
        ' if it is missing, to avoid duplicates.
        If _groupType <> 5 AndAlso _groupType <> 6 Then
            If Not TabControl1.TabPages.Contains(TabBiddingPreparation) Then
                TabControl1.TabPages.Add(TabBiddingPreparation)
                TabBiddingPreparation.Visible = True
            End If
        Else
            If TabControl1.TabPages.Contains(TabBiddingPreparation) Then
                TabControl1.TabPages.Remove(TabBiddingPreparation)
                TabBiddingPreparation.Visible = False
            End If
        End If
        ' Pending bidding data gets the new group's category and EFRSB classes only when the group
        ' really changed. The page is saved first, so its other fields survive the reload.
        Dim sameGroup As Boolean = (Not _lastGroupId Is Nothing) AndAlso (_lastGroupId = GroupIds(comboGroups.SelectedIndex))
        If (_biddingDataPending And Not sameGroup) Then
            Dim exposureData As New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ()
            biddingPreparationPage.DataSave(exposureData)
            exposureData.Категория = GetBiddingCategory(gTypeData.ItemGroup(0))
            exposureData.КлассификацияЕФРСБ = GetEfrsbProperties(gTypeData.ItemGroup(0))
            biddingPreparationPage.DataLoad(exposureData)
        End If
        ' FormatPriceFields runs after validation so the dependent controls match the new group,
        ' and the group is then remembered for the next change.
        btnOk.Enabled = ValidateItem()
        FormatPriceFields(Me, Nothing)
        _lastGroupId = GroupIds(comboGroups.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Заполняет метки групп объектов для выбранной группы
    ''' </summary>
    ''' <param name="groupRow"></param>
    Private Sub LoadAssetTags(ByVal groupRow As ItemGroupDS.ItemGroupRow)
        ' BeginUpdate and EndUpdate suppress redrawing while the list is rebuilt. Clearing it
        ' first drops the previous group's tags.
        Me.cmbAssestTag.BeginUpdate()
        Me.cmbAssestTag.Items.Clear()
        Me.cmbAssestTag.Enabled = True

        Dim oTags = AssetsTagItem.CreateForItemGroup(groupRow)
        ' A group without tags leaves the combo empty and disabled.
        If oTags.Length > 0 Then
            Me.cmbAssestTag.Items.AddRange(oTags)
        Else
            Me.cmbAssestTag.Enabled = False
        End If
        Me.cmbAssestTag.EndUpdate()

    End Sub

    Private Function GetBiddingCategory(groupRow As ItemGroupDS.ItemGroupRow) As String
        ' The BO's value is cast to BiddingItemCategories and turned into the category name the
        ' bidding page expects.
        Return CType(BO.ItemListBO.GetBiddingCategoryByGroup(groupRow), BiddingItemCategories).GetNameByValue()
    End Function

    Private Function GetEfrsbProperties(groupRow As ItemGroupDS.ItemGroupRow) As List(Of gartaro.datamart.Efrsb_property_class)
        ' The BO returns a JSON string that is deserialized into the EFRSB class list.
        Dim getClasses = BO.ItemListBO.GetFedresursClassJsonByGroup(groupRow)
        Dim serialize = New System.Web.Script.Serialization.JavaScriptSerializer
        Return serialize.Deserialize(Of List(Of gartaro.datamart.Efrsb_property_class))(getClasses)
    End Function

    Private Sub FormatPriceFields(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemNumber.TextChanged, txtName.TextChanged, txtSum.TextChanged, comboValuta.SelectedIndexChanged, comboValuta.TextChanged, lstAccount.SelectedIndexChanged, mtbDateReg.TextChanged, mtbDateRegTerminationRight.TextChanged, txtSquareObject.TextChanged, mtbWriteOffDate.TextChanged, txtWriteOffReason.TextChanged, cbOwnedByMortgagee.CheckedChanged, cbIsWriteOff.CheckedChanged, cmbClaim.SelectedIndexChanged, cbItemDeposit.CheckedChanged, txtPriceEstimation.TextChanged, txtPricePermanent.TextChanged, txtPriceBalance.TextChanged, txtQuantity.TextChanged, txtMadeYear.TextChanged, cbItemSold.CheckedChanged, ItemSold1.ContentChanged, ItemOwnedbyMortgagee.ContentChanged 'event
        ' Empty price fields show a formatted zero, but not while they have focus, so text the
        ' user is typing is not overwritten.
        If Not txtPriceBalance.Focused AndAlso txtPriceBalance.Text.Trim = "" Then txtPriceBalance.Text = Common.Util.FormatCurrency(0)
        If Not txtPricePermanent.Focused AndAlso txtPricePermanent.Text.Trim = "" Then txtPricePermanent.Text = Common.Util.FormatCurrency(0)
        If Not txtPriceEstimation.Focused AndAlso txtPriceEstimation.Text.Trim = "" Then txtPriceEstimation.Text = Common.Util.FormatCurrency(0)
        If Not txtSum.Focused AndAlso txtSum.Text.Trim = "" Then txtSum.Text = Common.Util.FormatCurrency(0)

        ' The deposit box controls claim selection and whether the mortgagee option is shown.
        cmbClaim.Enabled = cbItemDeposit.Checked
        pvClaims.Enabled = cbItemDeposit.Checked
        cbOwnedByMortgagee.Visible = cbItemDeposit.Checked

        pnlIsWriteOff.Visible = cbIsWriteOff.Checked
        txtWriteOffReason.Enabled = cbIsWriteOff.Checked
        mtbWriteOffDate.Enabled = cbIsWriteOff.Checked
        dtpWriteOffDate.Enabled = cbIsWriteOff.Checked

        ' The sold details are shown only if ItemSold1 is visible, the box is ticked and the item
        ' is not locked. The property is set only when its value differs.
        Dim showItemSoldControl As Boolean = ItemSold1.Visible AndAlso cbItemSold.Checked AndAlso Not IsLocked
        If ItemSold1.ItemSold <> showItemSoldControl Then
            ItemSold1.ItemSold = showItemSoldControl
        End If

        ItemOwnedbyMortgagee.Visible = cbOwnedByMortgagee.Visible AndAlso cbOwnedByMortgagee.Checked

        ' Sold and owned-by-mortgagee exclude each other: ticking sold clears mortgagee ownership,
        ' and the Enabled rules below disable each box while the other is set.
        If cbItemSold.Checked Then
            cbOwnedByMortgagee.Checked = False
        End If

        ' Clearing sold on an item that was saved as sold and has transactions asks whether to
        ' delete them; one transaction is the sale income, more than one gets a general message.
        If (Not cbItemSold.Checked) AndAlso Me.ItemListRow IsNot Nothing AndAlso Me.ItemListRow.item_sold AndAlso _accountData.AccountTransaction.Count > 0 Then
            Dim message As String = String.Empty
            If (_accountData.AccountTransaction.Count = 1) Then     'запись доход
                message = "У данного объекта есть связанный доход" & vbCrLf & "Удалить доход от продажи объекта?"
            Else
                message = "У данного объекта есть связанные записи" & vbCrLf & "Удалить записи о продаже объекта?"
            End If

            ' Yes deletes the transactions and reloads them into ItemSold1. No ticks sold again,
            ' which raises CheckedChanged and runs this handler once more. Both paths stop the
            ' dialog from closing and skip the layout and validation below.
            If (Common.Alert.YesNo(Me, message)) Then
                Dim transactionIds As New List(Of Guid)
                For Each transaction As AccountDS.AccountTransactionRow In _accountData.AccountTransaction
                    transactionIds.Add(transaction.transaction_id)
                Next
                BO.AccountTransactionBO.Delete(transactionIds, Nothing)
                _accountData = BO.AccountTransactionBO.GetRecordForItemId(Me.ItemListRow.item_id, Nothing)
                ItemSold1.LoadSoldItem(Me.ItemListRow, _accountData, GetManProcRow.procedure_id)
                Me.DialogResult = DialogResult.None

                Return
            Else
                cbItemSold.Checked = True
                Me.DialogResult = DialogResult.None

                Return
            End If

        End If

        Dim showOwnedByMortgageControl As Boolean = cbOwnedByMortgagee.Visible AndAlso cbOwnedByMortgagee.Checked AndAlso Not IsLocked

        If ItemOwnedbyMortgagee.OwnedByMortgagee <> showOwnedByMortgageControl Then
            ItemOwnedbyMortgagee.OwnedByMortgagee = showOwnedByMortgageControl
        End If

        cbItemSold.Enabled = (Not cbOwnedByMortgagee.Visible OrElse Not cbOwnedByMortgagee.Checked)

        cbOwnedByMortgagee.Enabled = Not cbItemSold.Checked

        ' cbItemSold and the expenses link are placed below the mortgagee details when they are
        ' shown, otherwise directly below the mortgagee checkbox.
        If (cbOwnedByMortgagee.Visible AndAlso cbOwnedByMortgagee.Checked) Then
            cbItemSold.Location = New Point(cbItemSold.Location.X, ItemOwnedbyMortgagee.Location.Y + ItemOwnedbyMortgagee.Height)
            linkExpensesProperty.Location = New Point(linkExpensesProperty.Location.X, ItemOwnedbyMortgagee.Location.Y + ItemOwnedbyMortgagee.Height)
        Else
            cbItemSold.Location = New Point(cbItemSold.Location.X, cbOwnedByMortgagee.Location.Y + cbOwnedByMortgagee.Height)
            linkExpensesProperty.Location = New Point(linkExpensesProperty.Location.X, cbOwnedByMortgagee.Location.Y + cbOwnedByMortgagee.Height)
        End If

        ' The write-off checkbox follows the sold details when sold is ticked, otherwise
        ' cbItemSold, and its panel always sits just below it.
        If (cbItemSold.Checked) Then
            cbIsWriteOff.Location = New Point(cbIsWriteOff.Location.X, ItemSold1.Location.Y + ItemSold1.Height)
            pnlIsWriteOff.Location = New Point(pnlIsWriteOff.Location.X, cbIsWriteOff.Location.Y + cbIsWriteOff.Height)
        Else
            cbIsWriteOff.Location = New Point(cbIsWriteOff.Location.X, cbItemSold.Location.Y + cbItemSold.Height)
            pnlIsWriteOff.Location = New Point(pnlIsWriteOff.Location.X, cbIsWriteOff.Location.Y + cbIsWriteOff.Height)
        End If

        ' Locking is applied last so none of the Enabled rules above can re-enable these controls
        ' on a cancelled item.
        If IsLocked Then
            cbItemDeposit.Enabled = False
            cmbClaim.Enabled = False
            pvClaims.Enabled = False
            cbItemSold.Enabled = False
        End If

        If pnlMoney.Visible Then
            ' For money groups, currency index 3 clears the combo's selected text. A type-6
            ' subtype other than 1 drops the account selection.
            If comboValuta.SelectedIndex = 3 Then
                comboValuta.SelectedText = ""
            End If
            If _groupType = 6 Then
                If comboType6Types.SelectedIndex <> 1 Then
                    lstAccount.SelectedIndex = -1
                End If
            End If
        End If

        ' Every change ends with validation, so OK is enabled only while the form would pass
        ' ValidateItem.
        RefreshExpenseLink()
        btnOk.Enabled = ValidateItem()

    End Sub
    ''' <summary>
    ''' Если дата не введена, выделяем содержимое поля
    ''' </summary>
    Private Sub ResetEmptyDateMask(ByVal maskedBox As MaskedTextBox, ByVal e As EventArgs)
        ' "  .  ." is the mask's text when no digits are entered. SelectAll is deferred with
        ' BeginInvoke so it runs after the current event has finished.
        If maskedBox.Text = "  .  ." Then Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf maskedBox.SelectAll))
    End Sub

    ''' <summary>
    ''' Routes the five checkboxes to OnCheckboxChanged in addition to any Handles clauses.
    ''' cbItemSold and cbIsWriteOff also reach FormatPriceFields.
    ''' </summary>
    Private Sub AttachCheckHandlers()
        AddHandler cbExclude.CheckedChanged, AddressOf OnCheckboxChanged
        AddHandler cbItemSold.CheckedChanged, AddressOf OnCheckboxChanged
        AddHandler cbIsAvailable.CheckedChanged, AddressOf OnCheckboxChanged
        AddHandler cbAtBalance.CheckedChanged, AddressOf OnCheckboxChanged
        AddHandler cbIsWriteOff.CheckedChanged, AddressOf OnCheckboxChanged
    End Sub
    Private Sub DetachCheckHandlers()
        ' Each checkbox is checked for Nothing and any exception is swallowed, so detaching can
        ' run while the form is being torn down. Removing a handler that was never added has no
        ' effect in VB.
        Try
            If cbExclude IsNot Nothing Then
                RemoveHandler cbExclude.CheckedChanged, AddressOf OnCheckboxChanged
            End If
            If cbItemSold IsNot Nothing Then
                RemoveHandler cbItemSold.CheckedChanged, AddressOf OnCheckboxChanged
            End If
            If cbIsAvailable IsNot Nothing Then
                RemoveHandler cbIsAvailable.CheckedChanged, AddressOf OnCheckboxChanged
            End If
            If cbAtBalance IsNot Nothing Then
                RemoveHandler cbAtBalance.CheckedChanged, AddressOf OnCheckboxChanged
            End If
            If cbIsWriteOff IsNot Nothing Then
                RemoveHandler cbIsWriteOff.CheckedChanged, AddressOf OnCheckboxChanged
            End If
        Catch
        End Try
    End Sub

End Class

End Namespace
