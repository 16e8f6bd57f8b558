' Part of the debtor properties dialog that builds the form's state when it opens and maps stored
' debtor data to and from its controls. The constructors resolve the case, debtor, procedure and
' combined procedure ids, and the Load handler then either creates a one-row dataset for a new
' debtor or loads an existing one. It picks the physical or legal layout of tabs and labels from
' _flagSecond, and fills previous names and passport from JSON text on the debtor row. The Collect
' functions read those controls back into lists. FormClosing offers to save unsaved physical data
' on cancel.
Imports System.Runtime.InteropServices
Imports OBVEVO.Data
Imports OBVEVO.Domain.Debtor
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports OBVEVO.WebForms.Enums.BrowsersExternal.Debtors
Imports OBVEVO.Data.BO
Imports OBVEVO.WebForms.Helpers
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class DebtorForm
    Inherits Form
    Implements IExternalDebtor

#Region "Controls"

#End Region

#Region "Fields"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Exposes the combined procedure id kept in _debtorId2, whichever constructor set it.
    ''' </summary>
    Public ReadOnly Property ManProcId() As System.Guid
        Get
            Return _debtorId2
        End Get
    End Property

    Protected ReadOnly Property AMAState As WorkspaceState
        Get
            ' The direct cast throws if the shared controller instance is not a MainController;
            ' the statistic senders below rely on the same cast.
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public ReadOnly Property DebtorRow() As DeptorDS.DeptorRow
        Get
            ' Always the first row of the Deptor table, so the dataset must already hold a row;
            ' HandleFormLoad ensures this before any use in this file.
            Return _debtorDataSet.Deptor(0)
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal managerID As Guid, ByVal debtorId As Guid, ByVal procedureID As Guid)
        Me.New()

        ' Stores the three separate ids first because GetManProcID needs all of them to find or
        ' create the combined id.
        _caseId = managerID
        _debtorId = debtorId
        _managerProcedureId = procedureID

        'Вычисляем или получаем созданный _debtorId2
        _debtorId2 = ManagerProcedureBO.GetManProcID(_caseId, _managerProcedureId, _debtorId, Nothing)

        If Common.g_IsEnterprise Then
            ' Project group permissions are looked up only in enterprise mode; elsewhere
            ' _projectGroup keeps its default.
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_debtorId2)
        End If
    End Sub

    Public Sub New(ByVal managerProcId As Guid)
        Me.New()

        _debtorId2 = managerProcId

        ' Works the other way from the first constructor: starts from the combined id and reads
        ' the case, debtor and procedure ids from the first ManagerProcedure row, so that row must
        ' exist.
        Dim DS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_debtorId2)
        _caseId = DS.ManagerProcedure(0).manager_id
        _debtorId = DS.ManagerProcedure(0).deptor_id
        _managerProcedureId = DS.ManagerProcedure(0).procedure_id

        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(managerProcId)
        End If
    End Sub

    Public Sub New(ByVal managerProcId As Guid, initialTabName As String)
        Me.New(managerProcId)

        ' Null and empty both become String.Empty, so ConfigureTabsByType can test a single empty
        ' value to skip the initial tab selection.
        If Not String.IsNullOrEmpty(initialTabName) Then
            _initialTabName = initialTabName
        Else
            _initialTabName = String.Empty
        End If
    End Sub

#End Region

#Region "Private Methods"

    Private Sub SelectInitialTab(tabName As String)
        ' Disables every remaining page first, so only the page named below stays usable; an
        ' unknown name leaves all pages disabled and the selection unchanged.
        For Each tabPage As TabPage In tabProps.TabPages
            tabPage.Enabled = False
        Next

        Select Case tabName
            Case "OpenDebtorGeneralTab"
                ' The general tab has two variants, and _flagSecond decides which one is present
                ' after ConfigureTabsByType has swapped them.
                If _flagSecond Then
                    tabPropsGeneralPhysical.Enabled = True
                    tabProps.SelectedTab = tabPropsGeneralPhysical
                Else
                    tabPropsGeneral.Enabled = True
                    tabProps.SelectedTab = tabPropsGeneral
                End If
            Case "OpenDebtorContactInfoTab"
                tabAddress.Enabled = True
                tabProps.SelectedTab = tabAddress
            Case "OpenDebtorPreviousNamesTab"
                tabPreviousNames.Enabled = True
                tabProps.SelectedTab = tabPreviousNames
            Case "DebtorAccountTab"
                tabAccount.Enabled = True
                tabProps.SelectedTab = tabAccount
            Case "DebtorPhysicalProps"
                tabPropsPhysical.Enabled = True
                tabProps.SelectedTab = tabPropsPhysical
            Case "DebtorReceivingPayments"
                tabReceivingPayments.Enabled = True
                tabProps.SelectedTab = tabReceivingPayments
        End Select
    End Sub

    Private Sub ConfirmUnsavedChangesOnClose(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only the _flagSecond layout is checked, and only when the form is closing with Cancel,
        ' which also covers closing with the window's X button.
        If _flagSecond Then
            If DialogResult = Windows.Forms.DialogResult.Cancel Then 'При нажатии на кнопку отмена или крестика
                ' The prompt appears only when the form passes validation and HasPhysicalChanges
                ' reports edits, so an incomplete form closes without asking.
                If ValidateForm() AndAlso HasPhysicalChanges() Then
                    If Alert.YesNo(Me, "У вас есть несохраненные данные на вкладке ""Данные ФЛ""." & vbCrLf & vbCrLf & "Сохранить внесённые изменения?") Then
                        ' The result is switched to OK before saving so the caller sees the close
                        ' as confirmed rather than cancelled.
                        DialogResult = Windows.Forms.DialogResult.OK
                        SaveDebtor(Nothing, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub HandleFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AutoSize = True

        ' _flagFirst is true when no debtor id was supplied and selects the new debtor branch
        ' below; _flagSecond comes from the procedure and selects the physical layout throughout
        ' the form.
        _flagFirst = _debtorId = Guid.Empty
        _flagSecond = DBCommon.ProcedureForPhysical(_managerProcedureId)
        ' The deregistration checkbox is shown only when the procedure id equals the
        ' DeceasedDebtor procedure's id.
        cbDeregistered.Visible = _managerProcedureId = CType(DBCommon.GetGuid(CType(DBCommon.ManagerProcedureType.DeceasedDebtor, DBCommon.ManagerProcedureType)), Guid)

        Try
            cbSecurityLevels.DataSource = DBCommon.SecurityLevelNames

            BindRegionLists()

            If _flagFirst Then 'новый должник
                If _flagSecond Then
                    Text = "Свойства гражданина — Новый гражданин"
                Else
                    Text = "Свойства предприятия — Новое предприятие"
                End If

                ' A new dataset with one fresh row is built so DebtorRow and the fill methods
                ' below have a row to read even for a new debtor.
                _debtorDataSet = New DeptorDS
                Dim row As DeptorDS.DeptorRow = DeptorBO.NewDeptorRow(_debtorDataSet)

                _debtorDataSet.Deptor.AddDeptorRow(row)

                ' _flagThird keeps the row's original deregistred value so later code can compare
                ' it against the edited checkbox.
                _flagThird = row.deregistred

                btnPrint.Enabled = False

                rbTypeFizlico.Checked = True 'вначале всегда показываем физ. лица
                llDeptorWorker.Visible = False

                cbSecurityLevels.SelectedIndex = 0

                SetDefaultTerritoryFactor(row)
                btnChangeCategory.Visible = False
                ' Widens the category box to the width used when there is no change-category
                ' button, which is hidden here.
                cmbCategory.Size = New Size(464, cmbCategory.Height) 'размер текст. поля, если нет справочника задолж.
            Else
                ' LoadDebtor2 must populate _debtorDataSet before the next line reads its first
                ' row.
                LoadDebtor2()
                'Сохраняем оригинальное значение чекбокса "Дееспособен"
                _flagThird = _debtorDataSet.Deptor(0).deregistred

                UcDebtorAccountsTab1.Render(DB.g_Connection, _debtorId2, _debtorId, Common.g_IsLite, New DebtorAccountsTabBridge)

                btnPrint.Enabled = True

                llDeptorWorker.Visible = True
                ' Both name fields are editable only when the host reports MaxDebtors as 0.
                txtFullName.Enabled = Launcher.Host.MaxDebtors = 0
                txtName.Enabled = Launcher.Host.MaxDebtors = 0
            End If

            FillCategories()

            chbCopy.Checked = IsAddressSameAsMain() 'проверяем, есть ли копирование адреса регистрации на адрес проживания
            ' Save starts enabled only if the loaded or default values already pass validation.
            btnOk.Enabled = ValidateForm() 'проверяем заполненность полей перед включением кнопки сохранить
            ApplyAddressLabels() 'изменяем текст в зависимости от физики или юрики

            If _flagSecond Then 'если должник - физическое лицо, изменяем необходимые надписи в GUI
                ' Setting ObjectForScripting to the form lets script in the hosted page call the
                ' form's public members, which is why the page is navigated only after this.
                UcPhysicalProps1._browser.ObjectForScripting = Me
                UcPhysicalProps1.PathToIndex = PathHelper.DebtorIndex
                UcPhysicalProps1.NavigateToIndex()
                btnExtractFromEGRUL.Visible = False

                ' The physical model is deserialized only from non-empty JSON; otherwise
                ' _debtorPhysicalModel keeps whatever value it already had.
                If Not Me.DebtorRow.IsjsonNull AndAlso Not String.IsNullOrEmpty(Me.DebtorRow.json) Then
                    _debtorPhysicalModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModelToLoad)(Me.DebtorRow.json)
                End If
            Else
                ' For the legal layout the physical properties page is dropped here, while the
                ' other tab removals happen in ConfigureTabsByType.
                tabProps.TabPages.Remove(tabPropsPhysical)
            End If

            FillPreviousFios(Me.DebtorRow)
            If Not Me.DebtorRow.Isprevious_passport_infoNull Then
                FillPreviousPassport(Me.DebtorRow)
            End If


            'если он умер, то делаем видимыми элементы с информацией о смерти, в противном случае - нет 
            If _managerProcedureId = DBCommon.GetGuid(CType(DBCommon.ManagerProcedureType.DeceasedDebtor, DBCommon.ManagerProcedureType)) Then
                pnlPhysicalStatus.Visible = False
                pnlDeceasedInfo.Visible = True
            Else
                pnlPhysicalStatus.Visible = True
                pnlDeceasedInfo.Visible = False
            End If

            ' Tabs are arranged near the end so the initial tab selection inside it runs against
            ' the final set of pages.
            ConfigureTabsByType()

            BindPassportLink()
        Catch ex As Exception
            ' Any failure while loading is reported and the dialog result set to Cancel so the
            ' caller treats the open as unsuccessful.
            Alert.ShowErrorBox(ex)
            DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
        ' Runs outside the Try so scaling happens even after a load error.
        ScaleForDpi()
    End Sub

#Region "* New Common Code *"

    ''' <summary>
    ''' Отключаем AutoScale и масштабируем форму вручную для решения проблемы зачем-то скалируемой формы и соответственно кривой вёрстки при размере шрифта больше 100%
    ''' </summary>
    Private Sub ScaleForDpi()
        ' Ratio is the screen's horizontal DPI over 96; at 144 DPI it is 1.5, and at 96 DPI
        ' nothing is changed.
        Dim ratio As Single = 1
        Dim base_dpi As Single = 96
        Using graphics As Graphics = Me.CreateGraphics()
            ratio = graphics.DpiX / base_dpi
        End Using
        If (ratio <> 1) Then
            Me.AutoScaleMode = AutoScaleMode.None
            ' With automatic scaling off, the form and its children are scaled once by the same
            ' ratio on both axes.
            Me.Scale(New SizeF(ratio, ratio))
            'Явно устанавливаем размер TabControl
            Dim itemHeight As Single = (tabProps.ItemSize.Height * ratio)
            Dim itemWidth As Single = (tabProps.ItemSize.Width * ratio)
            ' Tab headers are resized by the same factor, e.g. an ItemSize of 100x20 becomes
            ' 150x30 at a ratio of 1.5.
            tabProps.ItemSize = New System.Drawing.Size(CInt(itemWidth), CInt(itemHeight))
        End If
    End Sub

    Private Sub FillPreviousFios(ByRef row As DeptorDS.DeptorRow)
        Dim arrCtrls(4) As PreviousFioPanel
        arrCtrls(0) = ctlPreviousFIO1
        arrCtrls(1) = ctlPreviousFIO2
        arrCtrls(2) = ctlPreviousFIO3
        arrCtrls(3) = ctlPreviousFIO4
        arrCtrls(4) = ctlPreviousFIO5
        Dim serializer As New Web.Script.Serialization.JavaScriptSerializer()
        Dim previous_fio_list As List(Of DebtorFIO) = Nothing
        ' An empty previous_fio_list leaves all five panels as they are.
        If Not Me.DebtorRow.previous_fio_list = String.Empty Then
            previous_fio_list = serializer.Deserialize(Of List(Of DebtorFIO))(row.previous_fio_list)
            ' Panels are filled in list order, the first stored name going to the first panel; the
            ' loop stops once the list runs out.
            For Q As Integer = 0 To arrCtrls.Count
                If Q >= previous_fio_list.Count Then
                    Exit For
                End If
                arrCtrls(Q).PName = previous_fio_list(Q).Firstname
                arrCtrls(Q).PLastName = previous_fio_list(Q).Lastname
                arrCtrls(Q).PMiddleName = previous_fio_list(Q).Middlename
            Next
        End If
    End Sub
    Private Sub FillPreviousPassport(ByVal row As DeptorDS.DeptorRow)
        ' Only the first stored passport entry is shown, matching CollectPreviousPassports, which
        ' always writes a single entry.
        Dim previos_passport_info As List(Of DebtorPreviousPassport) = JsonConvert.DeserializeObject(Of List(Of DebtorPreviousPassport))(row.previous_passport_info)
        If row.previous_passport_info IsNot Nothing AndAlso previos_passport_info IsNot Nothing AndAlso previos_passport_info.Any() Then
            Dim passportInfo As New OBVEVO.Domain.PassportDocument.PassportInfo()
            passportInfo.Serial = previos_passport_info(0).PassportSerial
            passportInfo.Number = previos_passport_info(0).PassportNumber
            passportInfo.GivenBy = previos_passport_info(0).IssuedBy
            passportInfo.GivenCode = previos_passport_info(0).PassportCode
            Dim passportDate As DateTime
            ' The date is parsed in the same dd.MM.yyyy invariant format that
            ' CollectPreviousPassports writes, so "05.03.2010" becomes 5 March 2010; text that
            ' does not parse leaves GivenDate unset.
            If DateTime.TryParseExact(previos_passport_info(0).PassportDate, "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, passportDate) Then
                passportInfo.GivenDate = passportDate
            End If
            mtbBirthDate1.Text = previos_passport_info(0).BirthDate
            tbBirthPlace.Text = previos_passport_info(0).BirthPlace
            lnkPreviousPassport.Passport = passportInfo
        End If
    End Sub
    ''' <summary>
    ''' Assigns a name to a panel; no code in this file calls it.
    ''' </summary>
    Private Sub SetFioFields(ByVal fioControl As PreviousFioPanel, ByVal lastName As String, ByVal name As String, ByVal middlename As String)
        fioControl.PLastName = lastName
        fioControl.PName = name
        fioControl.PMiddleName = middlename
    End Sub
    Private Function CreateFioFromControl(ByVal fioControl As PreviousFioPanel) As DebtorFIO
        Dim outFIO As New DebtorFIO
        outFIO.Lastname = fioControl.PLastName
        outFIO.Firstname = fioControl.PName
        outFIO.Middlename = fioControl.PMiddleName
        Return outFIO
    End Function
    ''' <summary>
    ''' Reads the current name from the physical tab so CollectPreviousFios can drop previous names
    ''' equal to it.
    ''' </summary>
    Private Function ReadPhysicalFio() As DebtorFIO
        Dim fio As New DebtorFIO
        fio.Lastname = tbPhysicalLastName.Text
        fio.Middlename = tbPhysicalMiddlename.Text
        fio.Firstname = tbPhysicalFirstName.Text
        Return fio
    End Function
    Private Function FormatFio(ByVal fioControl As PreviousFioPanel) As String
        Return String.Format("{0} {1} {2}", fioControl.PLastName, fioControl.PName, fioControl.PMiddleName)
    End Function
    Private Function CollectPreviousFios() As List(Of DebtorFIO)
        Dim arrCtrls(4) As PreviousFioPanel
        arrCtrls(0) = ctlPreviousFIO1
        arrCtrls(1) = ctlPreviousFIO2
        arrCtrls(2) = ctlPreviousFIO3
        arrCtrls(3) = ctlPreviousFIO4
        arrCtrls(4) = ctlPreviousFIO5
        Dim newList As New List(Of DebtorFIO)
        Dim curFio As DebtorFIO = ReadPhysicalFio()
        ' A panel with both last and first name becomes a full entry; a panel with only a last
        ' name becomes a last-name-only entry; a panel with an empty last name, or a middle name
        ' without a first name, is skipped.
        For Q As Integer = 0 To arrCtrls.Length - 1
            Dim ctrl As PreviousFioPanel = arrCtrls(Q)
            If (Not String.IsNullOrEmpty(ctrl.PLastName) AndAlso Not String.IsNullOrEmpty(ctrl.PName)) Then
                Dim newfio As New DebtorFIO()
                newfio.Firstname = ctrl.PName
                newfio.Lastname = ctrl.PLastName
                newfio.Middlename = ctrl.PMiddleName
                newList.Add(newfio)
            ElseIf (Not String.IsNullOrEmpty(ctrl.PLastName) AndAlso String.IsNullOrEmpty(ctrl.PName) AndAlso String.IsNullOrEmpty(ctrl.PMiddleName)) Then
                Dim newfio As New DebtorFIO()
                newfio.Lastname = ctrl.PLastName
                newList.Add(newfio)
            End If
        Next
        ' Distinct relies on DebtorFIO's own equality to merge repeated entries.
        newList = newList.Distinct().ToList()
        ' The loop runs backwards so RemoveAt never shifts an entry that has not yet been checked.
        For Q As Integer = newList.Count - 1 To 0 Step -1
            If String.IsNullOrEmpty(newList(Q).Firstname) Then
                ' A last-name-only entry is dropped when it matches the current last name, e.g.
                ' "Ivanov" against a current "Ivanov Ivan" is removed, while "Petrov" stays.
                If newList(Q).Lastname = curFio.Lastname Then
                    newList.RemoveAt(Q)
                End If
            ElseIf newList(Q).Lastname = curFio.Lastname AndAlso newList(Q).Firstname = curFio.Firstname AndAlso newList(Q).Middlename = curFio.Middlename Then
                newList.RemoveAt(Q)
            End If
        Next
        Return newList
    End Function
    Private Function CollectPreviousPassports() As List(Of DebtorPreviousPassport)
        Dim newList As New List(Of DebtorPreviousPassport)()
        ' Exactly one entry is produced, even when the passport link and birth fields are empty.
        Dim newPassport As New DebtorPreviousPassport()
        newPassport.PassportSerial = lnkPreviousPassport.Passport.Serial
        newPassport.PassportNumber = lnkPreviousPassport.Passport.Number
        newPassport.PassportCode = lnkPreviousPassport.Passport.GivenCode
        newPassport.IssuedBy = lnkPreviousPassport.Passport.GivenBy
        ' A missing issue date is stored as an empty string rather than a formatted date.
        newPassport.PassportDate = If(lnkPreviousPassport.Passport.GivenDate.HasValue, lnkPreviousPassport.Passport.GivenDate.GetValueOrDefault().ToString("dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture), String.Empty)
        newPassport.BirthDate = mtbBirthDate1.Text
        newPassport.BirthPlace = tbBirthPlace.Text
        newList.Add(newPassport)
        Return newList
    End Function

#End Region

    ''' <summary>
    ''' Reports the passport save section to the controller's statistics sender.
    ''' </summary>
    Private Sub SendStatistic203()
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SavePassport, Nothing)
    End Sub

    ''' <summary>
    ''' Reports the name declension save section the same way.
    ''' </summary>
    Private Sub SendStatistic310()
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SaveNameDeclension, Nothing)
    End Sub

    Private Sub ApplyAddressLabels()
        ' The email field on the phone picker is shown for both layouts.
        ctlPhonePicker.Label16.Visible = True    'отображаем Эл. почта
        ctlPhonePicker.txtEmail.Visible = True

        ' Only the _flagSecond layout relabels the address groups and the copy checkbox; the legal
        ' layout keeps the designer text.
        If _flagSecond Then
            chbCopy.Text = "Совпадает с адресом регистрации"
            GroupBox1.Text = "Адрес регистрации по месту жительства"
            GroupBox3.Text = "Адрес фактический"
        End If

    End Sub

    Private Sub ConfigureTabsByType()
        ' The physical general page is always removed first, so in the legal layout only the
        ' ordinary general page remains.
        tabProps.TabPages.Remove(tabPropsGeneralPhysical)

        If _flagSecond Then
            ' Whether the general page was selected must be read before it is removed, since
            ' removing the selected page moves the selection.
            Dim generalTabSelected = tabProps.SelectedTab.Equals(tabPropsGeneral)

            tabProps.TabPages.Remove(tabPropsGeneral)

            ' The physical variant takes position 0 so it appears where the ordinary general page
            ' was.
            tabProps.TabPages.Insert(0, tabPropsGeneralPhysical)

            If generalTabSelected Then
                tabProps.SelectTab(0)
            End If

            ' Payment details are hidden for the DeceasedDebtor procedure type.
            If DBCommon.GetProcedureType(_managerProcedureId, Nothing) = DBCommon.ManagerProcedureType.DeceasedDebtor Then
                tabProps.TabPages.Remove(tabReceivingPayments)
            End If
        Else 'ЕСЛИ ЮРЛИЦО, ТО УДАЛЯЕМ ВКЛАДКИ
            ' The legal layout also drops the previous names, payment and documents pages.
            tabProps.TabPages.Remove(tabPreviousNames)
            tabProps.TabPages.Remove(tabReceivingPayments)
            tabProps.TabPages.Remove(tabDocuments)
        End If

        ' The requested tab is applied last, so SelectInitialTab disables and selects among the
        ' final set of pages only.
        If Not String.IsNullOrEmpty(_initialTabName) Then
            SelectInitialTab(_initialTabName)
        End If
    End Sub

    Private Sub FillCategories()
        cmbCategory.Items.Clear()
        ' A new debtor gets the default category list; an existing one gets the list chosen by
        ' DeptorBO.IsBuilder for its row.
        If _flagFirst Then
            cmbCategory.Items.AddRange(DeptorBO.GetCategories)
        Else
            If DeptorBO.IsBuilder(DebtorRow) Then
                cmbCategory.Items.AddRange(DeptorBO.GetCategories(True))
            Else
                cmbCategory.Items.AddRange(DeptorBO.GetCategories(False))

            End If
        End If
    End Sub

    Private Sub BindRegionLists()

        ' Each region box gets its own BindingSource, so choosing a region in one box does not
        ' move the other, as a shared source would.
        cmbRegion.DataSource = New BindingSource(RegionAddressDictionary.AllAddressRegion, Nothing)
        cmbRegion.DisplayMember = "Name"
        cmbRegion.ValueMember = "Code"

        cmbRegion2.DataSource = New BindingSource(RegionAddressDictionary.AllAddressRegion, Nothing)
        cmbRegion2.DisplayMember = "Name"
        cmbRegion2.ValueMember = "Code"

    End Sub

#End Region

End Class
End Namespace
