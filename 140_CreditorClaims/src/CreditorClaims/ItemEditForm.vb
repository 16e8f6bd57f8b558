' Drives the edit form for a single debtor property item: it loads the item row, or creates a
' blank or cloned one, fills the group, claim and region lists, and pushes bidding-exposure data
' into the bidding preparation page. The constructor stores the estate, debtor and item
' identifiers that the lazy properties later use to query the procedure row, the expense claims
' and the paid information. LoadForm picks one of three paths: clone, new, or existing. A
' background thread then fetches exposure recipients and marshals the result back to the UI
' thread, where it is merged into the recipients the user has already selected.
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models
Imports GARTARO.Data.CS.ItemListCreditorClaim.Controllers
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.ItemInfo
Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class ItemEditForm
    Inherits System.Windows.Forms.Form

#Region "Работа с dbEntity"

    Private ReadOnly Property GetManProcRow As ManagerProcedureDS.ManagerProcedureRow
        Get
            ' Lazily caches the first procedure row for EstateId; with an empty EstateId nothing
            ' is queried and Nothing is returned.
            If _managerProcedureRecord Is Nothing AndAlso EstateId <> Guid.Empty Then
                _managerProcedureRecord = ManagerProcedureBO.GetByManProcId(EstateId).ManagerProcedure(0)
            End If
            Return _managerProcedureRecord
        End Get
    End Property

    ''' <summary>
    ''' Строка реестра объектов собственности должника, с которой работаем на форме
    ''' </summary>
    Public ReadOnly Property ItemListRow() As ItemListDS.ItemListRow
        Get
            ' Only the first row of ItemListData counts as the edited item; an empty or missing
            ' table gives Nothing.
            If ItemListData IsNot Nothing AndAlso ItemListData.ItemList.Any() Then
                Return ItemListData.ItemList.First()
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Список моделей требований с информацией по вычтённым из них расходов, привязанных к объекту
    ''' </summary>
    Public ReadOnly Property GetExpensesClaimList As List(Of ClaimInfoModel)
        Get
            ' The list is cached once it is non-null, so a Nothing result from the controller
            ' causes a fresh query on the next access.
            If _claimInfos Is Nothing AndAlso ItemListRow IsNot Nothing AndAlso ItemListRow.item_id <> Guid.Empty Then
                _claimInfos = ExpensesForSecuringCollateralPropertyController.GetClaimListByItemId(ItemListRow.item_id)
            End If

            Return _claimInfos
        End Get
    End Property

    ''' <summary>
    ''' Информация о том, что было оплачено до составления текущей записи о выполнении ПДИ
    ''' </summary>
    Public ReadOnly Property GetInfoForClaimPaid As InfoForClaimPaidModel
        Get
            ' Unlike the cached properties, this one queries again on every access and overwrites
            ' _claimPaidInfo each time.
            _claimPaidInfo = ExpensesForSecuringCollateralPropertyController.GetInfoClaimPaidByClaimList(GetExpensesClaimList)

            Return _claimPaidInfo
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal itemId As Guid, ByVal itemGroupId As Guid, ByVal manprocId As Guid, Optional senderName As String = vbNullString, Optional Sum As Boolean = False, Optional isClone As Boolean = False)
        ' Runs the parameterless constructor first so the designer controls exist before any field
        ' is set.
        Me.New()
        CollateralId = itemId
        GroupId = itemGroupId
        EstateId = manprocId
        IsCloneMode = isClone
        ' EstateId must already be assigned here, because GetManProcRow reads it to find the
        ' debtor.
        DeptorId = GetManProcRow.deptor_id
        DeptorAccountData = DeptorAccountBO.GetByDeptorId(DeptorId)
        _accountItems = New List(Of ClaimRecord)
        _flag1 = Sum
        _realEstateInfo = New RealEstateInfo()

        ' The project group is loaded only in enterprise mode.
        If g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(EstateId)
        End If
    End Sub

#End Region


    Private ReadOnly Property AMAState As WorkspaceState
        Get
            ' The cast assumes the shared controller instance is a MainController; any other type
            ' throws InvalidCastException.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Private ReadOnly Property CurrentSection As String
        Get
            Return CStr(AMAState.CurrentSection)
        End Get
    End Property

    Private Sub LoadForm(ByVal sender As System.Object,
                         ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Clears any previous edit copy; it stays Nothing on the new-item path.
            _editedItemRow = Nothing
            PhotoImageList.Images.Add(3, IconList.GetImage("TOpenFolder.png"))

            If CollateralId = Guid.Empty Then
                IsNewItem = True
            Else
                ItemListData = ItemListBO.GetById(CollateralId)
                _editedItemRow = CType(ItemListData.ItemList.NewRow(), ItemListDS.ItemListRow)
                ' The row from NewRow is detached and receives a shallow copy of the loaded
                ' values, so edits to it do not touch the stored row.
                _editedItemRow.ItemArray = Me.ItemListRow.ItemArray.Clone()
            End If

            FillGroups()
            OBVEVO.DataUtils.FillCreditorClaimComboForMassaItem(cmbClaim, EstateId, DeptorBO.IsBuilder(DeptorId, Nothing), False)

            biddingPreparationPage.ucExposureRecipients.Settings.for_start = True

            cmbRegion.Items.AddRange(RegionAddressDictionary.AllAddressRegion.Select(Function(item) item).ToArray())

            ' The clone mode check comes first because a clone also carries a non-empty
            ' CollateralId.
            If IsCloneMode Then
                CloneItem()
                LoadItemData()
                Text = "Клонирование объекта"
            ElseIf IsNewItem Then
                PrepareNewItem()
            Else
                LoadItemData()
                txtItemNumber.Select()
            End If

            ' Check handlers are attached only after all fields are filled, so the initial loading
            ' does not trigger them; btnOk then reflects the loaded state.
            AttachCheckHandlers()
            AddHandler biddingPreparationPage.StateChanged, AddressOf SendPageStatistic
            btnOk.Enabled = ValidateItem()

            tbDelPhoto.Enabled = False
            tbShow.Enabled = False
            LoadAttachedFiles()

            _biddingDataPending = True

            ' Called last, because the link depends on cbItemDeposit having been set by the load
            ' or prepare step.
            RefreshExpenseLink()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Обновление сслыки на форму "Расходы на обеспечение сохранности предмета залога"
    ''' </summary>
    Private Sub RefreshExpenseLink()
        If GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
            ' The link is shown only when an item row exists, the deposit box is checked and at
            ' least one expense claim exists; If(..., False) treats a Nothing list as no claims.
            linkExpensesProperty.Visible = ItemListRow IsNot Nothing AndAlso cbItemDeposit.Checked AndAlso If(GetExpensesClaimList?.Any(), False)
            linkExpensesProperty.Enabled = linkExpensesProperty.Visible
        Else
            linkExpensesProperty.Visible = False
            linkExpensesProperty.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when authorization fails or any exception occurs, and logs the exception;
    ''' the caller turns Nothing into an empty list.
    ''' </summary>
    Private Function FetchExposureRecipients() As List(Of gartaro.datamart.ExposureRecipientPro)
        Dim result As List(Of gartaro.datamart.ExposureRecipientPro)
        Try
            Dim serviceClient = New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)

            Dim authHelper = New Interop.Datamart.DatamartAuthHelper(DB.g_Connection)
            Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
            Dim hostId As String = Launcher.Host.ContractNumber
            ' Authorizes the service client with the current manager, the license id and the host
            ' contract number before making any request.
            If Not authHelper.TryAuthBySettings(serviceClient, WorkspaceState.CurrentManagerId, licenseId, hostId, g_IsEnterprise) Then
                Return Nothing
            End If

            result = serviceClient.GetExposureRecipientProList()
        Catch ex As Exception
            _log.Error("Ошибка при получении списка организаторов торгов объектами выставленными на экспозицию", ex)
            Return Nothing
        End Try
        Return result
    End Function

    Private Sub MergeRecipients(recipients As List(Of gartaro.datamart.ExposureRecipientPro))
        If recipients Is Nothing Then
            Return
        End If
        'Добавляем в список выбранных
        Dim userSelected = biddingPreparationPage.ucExposureRecipients.Settings.recipients
        For Each item In recipients
            If Not ContainsRecipient(userSelected, item) Then
                userSelected.Add(item)
            End If
        Next

    End Sub

    Private Function ContainsRecipient(recipients As List(Of gartaro.datamart.ExposureRecipientPro), value As gartaro.datamart.ExposureRecipientPro) As Boolean
        ' Linear search comparing recipients by id only; names and descriptions are ignored.
        For Each existedItem In recipients
            If existedItem.id = value.id Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds the exposure tab data from the stored row, loads it into the bidding page, then
    ''' starts a background refresh of the recipient list.
    ''' </summary>
    Private Sub LoadItemData(itemRow As ItemListDS.ItemListRow)

        Dim serializer = New JavaScriptSerializer()

        Dim initData = New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ

        'Категория
        Dim category = CType(itemRow.category_id, BiddingItemCategories)
        ' Category and stage ids are cast to their enums and shown by name.
        initData.Категория = category.GetNameByValue()
        Dim stage = CType(itemRow.bidding_stage_id, BiddingItemStages)
        initData.Стадия = stage.GetNameByValue()

        'ФЕДРЕСУРС – классификация имущества
        If Not String.IsNullOrEmpty(itemRow.fedresurs_class_json) Then
            ' The stored classification is JSON; an empty value becomes an empty list instead of
            ' Nothing.
            Dim classes = serializer.Deserialize(Of List(Of gartaro.datamart.Efrsb_property_class))(itemRow.fedresurs_class_json)
            initData.КлассификацияЕФРСБ = classes
        Else
            initData.КлассификацияЕФРСБ = New List(Of gartaro.datamart.Efrsb_property_class)
        End If

        'Круг лиц с доступом к управлению лотом (объектами)
        With initData.Круг_лиц_с_доступом
            .ToAll = itemRow.recepient_all
            .ToSelectedPro = itemRow.recepient_pro
            ' A row with the pro flag set but no stored recipient JSON is treated as having no
            ' selected recipients, so ToSelectedPro is forced to False.
            If Not String.IsNullOrEmpty(itemRow.recepient_pro_json) Then
                Dim recipients = serializer.Deserialize(Of List(Of gartaro.datamart.ExposureRecipientPro))(itemRow.recepient_pro_json)
                .SelectedPro = recipients
                MergeRecipients(.SelectedPro)
            Else
                .ToSelectedPro = False
            End If

            If Not itemRow.Isregion_codeNull() Then
                ' Maps the stored region code to its display name and selects it in cmbRegion; an
                ' unknown code yields an empty name and leaves the selection as it was.
                Dim regionInfo = RegionAddressHelper.RegionByCode(itemRow.region_code)
                If Not String.IsNullOrEmpty(regionInfo) Then
                    SelectRegion(regionInfo)
                End If
            End If
        End With

        'Сохраняем данные
        biddingPreparationPage.DataLoad(initData)

        ' A background thread keeps the network call off the UI thread and does not keep the
        ' process alive if the form is closed.
        Dim jw = New System.Threading.Thread(AddressOf LoadRecipientsAsync)
        jw.IsBackground = True
        jw.Start()
    End Sub

    Private Sub LoadRecipientsAsync()
        Dim recipients = FetchExposureRecipients()
        If recipients Is Nothing Then
            recipients = New List(Of gartaro.datamart.ExposureRecipientPro)
        End If

        ' The thread normally needs Invoke; the swallowed exceptions cover a form that was closed
        ' or disposed while the fetch was running.
        If Me.InvokeRequired Then
            Dim s As New ExposureRecipientsCallback(AddressOf ApplyRecipients)
            Try
                Me.Invoke(s, New Object() {recipients})
            Catch ex As System.Reflection.TargetInvocationException
            Catch ex As ObjectDisposedException
            Catch ex As InvalidOperationException
            End Try
        ElseIf Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
            ApplyRecipients(recipients)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and merges the fresh recipient list into the page's selections.
    ''' </summary>
    Private Sub ApplyRecipients(recipients As List(Of gartaro.datamart.ExposureRecipientPro))
        Try
            Dim initData = New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ
            ' Saves the page's current state into initData first, so that the DataLoad below
            ' redraws the page without losing edits the user made during the fetch.
            biddingPreparationPage.DataSave(initData)

            Dim userSelected = biddingPreparationPage.ucExposureRecipients.Settings.recipients
            For Each item In recipients
                ' Known ids get their name and description refreshed from the service, and unknown
                ' ids are appended.
                Dim find = userSelected.FirstOrDefault(Function(e) e.id = item.id)
                If find IsNot Nothing Then
                    find.name = item.name
                    find.descr = item.descr
                Else
                    userSelected.Add(item)
                End If
            Next

            biddingPreparationPage.DataLoad(initData)
            ' Enables the bidding page once the recipients have been applied.
            biddingPreparationPage.Enabled = True
        Catch ex As System.Reflection.TargetInvocationException
        Catch ex As ObjectDisposedException
        End Try

    End Sub

    Private Sub SelectRegion(ByVal region As String)

        ' Exact string match against each item's text; the first match wins, and no match leaves
        ' the selection unchanged.
        For i As Integer = 0 To cmbRegion.Items.Count - 1 Step 1
            If cmbRegion.Items(i).ToString() = region Then
                cmbRegion.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reverse lookup from a region name to its dictionary key; an empty name, a name that is not
    ''' found or a non-numeric key all give -1.
    ''' </summary>
    Private Function GetRegionCode(ByVal region As String) As Short

        If String.IsNullOrEmpty(region) Then
            Return -1
        End If
        For Each item As KeyValuePair(Of String, String) In RegionAddressDictionary.AllAddressRegionDictionary

            If item.Value = region Then
                Dim key As Short = -1
                ' For example, a matching key of "5" returns 5, while a key that is not a valid
                ' Short stops the search and returns -1.
                If Short.TryParse(item.Key, key) Then
                    Return key
                End If
                Exit For
            End If

        Next
        Return -1
    End Function

    Private Sub PrepareNewItem()
        Text = "Параметры объекта — Новый объект"

        ' A fresh dataset is created with one new row for the current estate and no group, so that
        ' ItemListRow returns this row from now on.
        ItemListData = New ItemListDS()
        Dim newItem As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(ItemListData)
        newItem.manproc_id = EstateId
        newItem.group_id = Guid.Empty

        ItemListData.ItemList.AddItemListRow(newItem)

        txtName.Text = String.Empty
        comboGroups.SelectedIndex = -1
        txtInventoryNumber.Text = String.Empty
        txtMadeYear.Text = String.Empty
        txtQuantity.Text = String.Empty
        cbQuantityUnit.Text = String.Empty
        ' Price fields start as formatted zero amounts rather than empty text.
        txtPriceBalance.Text = Util.FormatCurrency(0D)
        txtPricePermanent.Text = Util.FormatCurrency(0D)
        txtPriceEstimation.Text = Util.FormatCurrency(0D)
        cbItemSold.Checked = False
        ItemSold1.PriceSold = String.Empty
        ItemSold1.SoldDate = String.Empty
        ItemSold1.SoldContractNumber = String.Empty
        ItemSold1.ItemSold = False

        cbOwnedByMortgagee.Visible = False
        cbOwnedByMortgagee.Checked = False
        ItemOwnedbyMortgagee.Visible = False
        ItemOwnedbyMortgagee.ReasonOwned = String.Empty
        ItemOwnedbyMortgagee.PriceOwned = String.Empty
        ItemOwnedbyMortgagee.OwnedByMortgagee = False

        cbExclude.Checked = False
        cbItemDeposit.Checked = False
        txtComment.Text = String.Empty
        cbIsWriteOff.Checked = False
        txtWriteOffReason.Text = String.Empty
        cbIsAvailable.Checked = False
        cbAtBalance.Checked = False

        mtbWriteOffDate.Text = String.Empty

        IsLocked = False
        cmbClaim.SelectedIndex = -1

        If cbItemDeposit.Checked Then
            cmbClaim.Enabled = True
            pvClaims.Enabled = True
            cbOwnedByMortgagee.Visible = True
        End If

        txtAddressObject.Text = String.Empty
        mtbDateReg.Text = String.Empty
        mtbDateRegTerminationRight.Text = String.Empty
        txtFoundationReg.Text = String.Empty
        txtKadastNumber.Text = String.Empty
        txtNumberReg.Text = String.Empty
        txtSquareObject.Text = String.Empty

        comboAppointmentObject.SelectedIndex = -1
        comboRestrictionRight.SelectedIndex = -1
        comboVidRight.SelectedIndex = -1

        If IsLocked Then
            cbItemDeposit.Enabled = False
            cmbClaim.Enabled = False
            cbItemSold.Enabled = False
        End If

        If cbIsWriteOff.Checked Then
            txtWriteOffReason.Enabled = True
            mtbWriteOffDate.Enabled = True
            dtpWriteOffDate.Enabled = True
        End If

        txtSum.Text = Util.FormatCurrency(0D)
        comboValuta.Text = "рубль"

        ' Account data is loaded only when the target group is the system cash assets group.
        If GroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets) Then
            ReloadAccounts("")
        End If

        ' Defaults are applied after the reset, so the item number, group and region set there are
        ' not cleared again.
        InitNewItemDefaults()
        LoadAttachedFiles()

    End Sub

    Private Sub FillGroups()
        ' Загружаем справочник с обьектами учета
        Dim groupDS As ItemGroupDS = ItemGroupBO.GetList(EstateId)

        ' Selects top-level groups, leaving out the fixed group id passed in the first argument
        ' and the system Income group.
        Const groupFilter As String = "parent_group_id Is Null And Not {0} And Not group_id='{1}'"

        Dim filterString As String = String.Format(groupFilter, "group_id = '00000001-0000-0000-0000-000000000000'", DBCommon.GetGuid(DBCommon.SystemItemGroups.Income))
        ' Выбираем из справочника объектов учета 
        ' корневые не системные объекты
        Dim groups As DataRow() = (groupDS.ItemGroup).Select(filterString, "kind, report_order_by, group_id ASC")
        Dim row As ItemGroupDS.ItemGroupRow
        For Each row In groups

            ' comboGroups.Items and GroupIds are filled in step, so a combo index is also the
            ' index of the group id; code that reads a selection relies on this.
            comboGroups.Items.Add(row.name)
            GroupIds.Add(row.group_id)
            Dim subGroups As DataRow() = (groupDS.ItemGroup).Select(String.Format("parent_group_id = '{0}'", row.group_id), "iscustom ASC, group_id, report_order_by")
            Dim subRow As ItemGroupDS.ItemGroupRow
            For Each subRow In subGroups
                ' Subgroups follow their parent in the combo, indented by five spaces.
                comboGroups.Items.Add((New String(" "c, 5)) + subRow.name) ' отступ
                GroupIds.Add(subRow.group_id)
            Next

        Next
    End Sub

    Private Sub InitNewItemDefaults()
        ' The next number is the estate's last item number plus one, for example 41 becomes 42.
        txtItemNumber.Text = (ItemListBO.GetLastNumber(EstateId, Nothing) + 1).ToString
        _biddingDataPending = True
        ' IndexOf returns -1 when GroupId is not in the list, which leaves the combo with no
        ' selection.
        comboGroups.SelectedIndex = GroupIds.IndexOf(GroupId)
        cmbClaim.SelectedIndex = -1
        txtPriceBalance.Text = Util.FormatCurrency(0.0)
        txtPricePermanent.Text = Util.FormatCurrency(0.0)
        txtPriceEstimation.Text = Util.FormatCurrency(0.0)
        ItemSold1.PriceSold = Util.FormatCurrency(0.0)
        ItemOwnedbyMortgagee.PriceOwned = Util.FormatCurrency(0.0)

        cbContinueCreation.Visible = True
        'Заполняем из объекта КУ Регион места нахождения 
        Dim dtd = DeptorBO.GetById(DeptorId)
        ' Preselects the region from the debtor record when one is stored.
        If dtd.Deptor.Count > 0 Then
            Dim row = dtd.Deptor(0)
            If Not row.Isregion1Null AndAlso Not String.IsNullOrEmpty(row.region1) Then
                SelectRegion(row.region1)
            End If
        End If
        ' Called once by hand so the controls that depend on checkboxes match the default values.
        OnCheckboxChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub CloneItem()

        ItemListData = New ItemListDS()
        Dim newItem As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(ItemListData)

        ' The source row is read from storage, not from the form, and CollateralId is reset so the
        ' form treats the copy as a new item.
        Dim old As ItemListDS.ItemListRow = ItemListBO.GetById(CollateralId).ItemList(0)
        CollateralId = Guid.Empty
        ' Copies all column values, then replaces the identity fields so the clone does not share
        ' the source's id, attachment flag or number.
        newItem.ItemArray = old.ItemArray

        newItem.item_id = CollateralId
        newItem.has_pinned_file = False
        ' The clone gets the next free number, computed as in InitNewItemDefaults; for example, a
        ' last number of 41 gives 42.
        newItem.item_number = CLng(CStr(ItemListBO.GetLastNumber(EstateId, Nothing) + 1))

        ItemListData.ItemList.AddItemListRow(newItem)

    End Sub

End Class
End Namespace
