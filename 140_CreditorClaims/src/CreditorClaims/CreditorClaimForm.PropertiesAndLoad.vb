Imports System.Text.RegularExpressions
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.EFRSB.DB.Datasets
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.DataUtils
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports WinForms = System.Windows.Forms

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

#Region "Ссылки на требования ЕФРСБ"

    ''' <summary>
    ''' Сообщение ЕФРСБ о получении требования
    ''' </summary>
    Private Function GetReceivingDemandRow() As EfrsbDemandDS.EfrsbDemandRow
        ' Loaded once per form and kept, so UpdateDemands saves the same rows the link text was
        ' built from.
        If _efrsbDemandDataSet Is Nothing Then
            _efrsbDemandDataSet = EfrsbDemandController.SelectRowByManProcIdItemIdAndMessageTypeFromDB(
                       ClaimId2, GetClaimRow.claim_id, 25S, DB.g_Connection, Nothing, Nothing)
        End If
        Return _efrsbDemandDataSet.EfrsbDemand.FirstOrDefault()
    End Function

    ''' <summary>
    ''' Сообщение ЕФРСБ о включении требования в реестр
    ''' </summary>
    Private Function GetInclusionDemandRow() As EfrsbDemandDS.EfrsbDemandRow
        If _efrsbReceivedDataSet Is Nothing Then
            _efrsbReceivedDataSet = EfrsbDemandController.SelectRowByManProcIdItemIdAndMessageTypeFromDB(
                        ClaimId2, GetClaimRow.claim_id, 26S, DB.g_Connection, Nothing, Nothing)
        End If
        Return _efrsbReceivedDataSet.EfrsbDemand.FirstOrDefault()
    End Function

    ''' <summary>
    ''' Returns only the dataset cached by GetReceivingDemandRow or GetInclusionDemandRow. Until the
    ''' matching one has run, this is Nothing, so UpdateDemands must run after that call.
    ''' </summary>
    Private Function GetDemandDataSet(isInclusionClaim As Boolean) As EfrsbDemandDS
        If Not isInclusionClaim Then
            Return _efrsbDemandDataSet
        Else
            Return _efrsbReceivedDataSet
        End If
    End Function

    Private Sub UpdateDemands(isInclusionClaim As Boolean)
        Dim claimEfrsbDemandDS As EfrsbDemandDS = GetDemandDataSet(isInclusionClaim)
        EfrsbDemandController.UpdateAll(claimEfrsbDemandDS, DB.g_Connection, Nothing)
    End Sub

    Private Function GetDemandRow(isInclusionClaim As Boolean) As EfrsbDemandDS.EfrsbDemandRow
        If Not isInclusionClaim Then
            Return GetReceivingDemandRow()
        Else
            Return GetInclusionDemandRow()
        End If
    End Function

    ''' <summary>
    ''' Обновляет ссылки на требования ЕФРСБ на форме с учетом их актуального состояния.
    ''' </summary>
    Private Sub RefreshEfrsbLinkTexts()
        UpdateEfrsbLinkText(False)
        UpdateEfrsbLinkText(True)
    End Sub

    Private Sub UpdateEfrsbLinkText(isInclusionClaim As Boolean)

        Dim row As EfrsbDemandDS.EfrsbDemandRow
        row = If(isInclusionClaim, GetInclusionDemandRow(), GetReceivingDemandRow())

        ' A missing message row or null fields are passed on as an empty number and Date.MinValue,
        ' not as Nothing.
        Dim message_number As String = If(row Is Nothing OrElse row.Ismessage_numberNull,
                                                     String.Empty, row.message_number)
        Dim message_date As Date = If(row Is Nothing OrElse row.Ismessage_dateNull,
                                                     Date.MinValue, row.message_date)

        Dim linkText = DataAboutMessageEfrsbController.GetCreditorClaimEfrsbDataLinkText(message_number, message_date, isInclusionClaim)

        Dim labelEfrsb As WinForms.LinkLabel = If(isInclusionClaim, linkEfrsbInclusionClaim, linkEfrsbReceivingClaim)

        labelEfrsb.Text = linkText

    End Sub

#End Region

#Region "Свойства"

    ''' <summary>
    ''' FormMode 1, 2, 41 and 42 ignore Part. Any other FormMode must come with Part 1 to 4. An
    ''' unlisted combination, for example FormMode 3 with Part 5, falls back to Queue1.
    ''' </summary>
    Private ReadOnly Property CurrentQueue As ProcessingQueue
        Get
            Dim queue As ProcessingQueue
            If FormMode = 1 Then
                queue = ProcessingQueue.Queue1
            ElseIf FormMode = 2 Then
                queue = ProcessingQueue.Queue2
            ElseIf FormMode = 3 AndAlso Part = 1 Then
                queue = ProcessingQueue.Queue3_1
            ElseIf FormMode = 3 AndAlso Part = 2 Then
                queue = ProcessingQueue.Queue3_2
            ElseIf FormMode = 3 AndAlso Part = 3 Then
                queue = ProcessingQueue.Queue3_3
            ElseIf FormMode = 3 AndAlso Part = 4 Then
                queue = ProcessingQueue.Queue3_4
            ElseIf FormMode = 41 Then
                queue = ProcessingQueue.Queue41
            ElseIf FormMode = 42 Then
                queue = ProcessingQueue.Queue42
            ElseIf FormMode = 43 AndAlso Part = 1 Then
                queue = ProcessingQueue.Queue43_1
            ElseIf FormMode = 43 AndAlso Part = 2 Then
                queue = ProcessingQueue.Queue43_2
            ElseIf FormMode = 43 AndAlso Part = 3 Then
                queue = ProcessingQueue.Queue43_3
            ElseIf FormMode = 43 AndAlso Part = 4 Then
                queue = ProcessingQueue.Queue43_4
            ElseIf FormMode = 44 AndAlso Part = 1 Then
                queue = ProcessingQueue.Queue44_1
            ElseIf FormMode = 44 AndAlso Part = 2 Then
                queue = ProcessingQueue.Queue44_2
            ElseIf FormMode = 44 AndAlso Part = 3 Then
                queue = ProcessingQueue.Queue44_3
            ElseIf FormMode = 44 AndAlso Part = 4 Then
                queue = ProcessingQueue.Queue44_4
            ElseIf FormMode = 10 AndAlso Part = 1 Then
                queue = ProcessingQueue.Queue10_1
            ElseIf FormMode = 10 AndAlso Part = 2 Then
                queue = ProcessingQueue.Queue10_2
            ElseIf FormMode = 10 AndAlso Part = 3 Then
                queue = ProcessingQueue.Queue10_3
            ElseIf FormMode = 10 AndAlso Part = 4 Then
                queue = ProcessingQueue.Queue10_4
            ElseIf FormMode = 50 AndAlso Part = 1 Then
                queue = ProcessingQueue.Queue50_1
            ElseIf FormMode = 50 AndAlso Part = 2 Then
                queue = ProcessingQueue.Queue50_2
            ElseIf FormMode = 50 AndAlso Part = 3 Then
                queue = ProcessingQueue.Queue50_3
            ElseIf FormMode = 50 AndAlso Part = 4 Then
                queue = ProcessingQueue.Queue50_4
            Else
                queue = ProcessingQueue.Queue1
            End If
            Return queue
        End Get
    End Property

    ''' <summary>
    ''' Все требования группы текущего требования
    ''' </summary>
    Private ReadOnly Property Claims As List(Of CreditorClaimRow)
        Get
            Dim registry As CreditorRegistryDS
            ' Built once and cached. A new claim gets an empty list. Without a group id the claims
            ' are fetched by root id, otherwise by procedure and group id.
            If _claimRows Is Nothing Then
                _claimRows = New List(Of CreditorClaimRow)
                If Not IsNew Then
                    registry = New CreditorRegistryDS
                    With _creditorRegistryData.CreditorClaim(0)
                        If .Isclaim_group_idNull Then
                            CreditorClaimBO.GetByRootId(.root_id, registry, Nothing)
                        Else
                            registry = CreditorClaimBO.GetByClaimAndPrevGroupId(.manproc_id, .claim_group_id)
                        End If
                    End With
                    For Each claimRow As CreditorClaimRow In registry.CreditorClaim
                        _claimRows.Add(claimRow)
                    Next
                End If
            End If
            Return _claimRows
        End Get
    End Property

    ''' <summary>
    ''' Сокращенное имя текущего управляющего
    ''' </summary>
    Private ReadOnly Property GetShortManagerName As String
        Get
            ' The short manager name is fetched once and cached in _selectedClaimNo. It is
            ' refetched only while that field is empty.
            If String.IsNullOrEmpty(_selectedClaimNo) Then
                _selectedClaimNo = ManagerBO.GetManagerName(ProcedureRow.manager_id, True, Nothing, False, Nothing)
            End If
            Return _selectedClaimNo
        End Get
    End Property

    ''' <summary>
    ''' Требование.
    ''' </summary>
    Public ReadOnly Property GetClaimRow As CreditorClaimRow _

        Get
            Return _creditorRegistryData.CreditorClaim.FirstOrDefault()
        End Get
    End Property

    Public Property SelectTabOnLoadForm() As String _


    ''' <summary>
    ''' Все датасеты формы
    ''' </summary>
    Public ReadOnly Property GetRegistryDS As CreditorRegistryDS _

        Get
            Return _creditorRegistryData
        End Get
    End Property

    ''' <summary>
    ''' Датасет счета
    ''' </summary>
    Public ReadOnly Property GetAccountDS As AccountDS _

        Get
            Return _accountDataSet
        End Get
    End Property

    ''' <summary>
    ''' Имя вкладки журнала изменений
    ''' </summary>
    Public ReadOnly Property GetHistTabName As String _

        Get
            ' Empty when the history tab control is absent.
            If tbpHistory IsNot Nothing Then
                Return tbpHistory.Name
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property DebtorRow As DeptorDS.DeptorRow
        Get
            ' Loaded on first use and cached for the form's lifetime.
            If _deptorRow Is Nothing Then
                _deptorRow = DeptorBO.GetByManprocId(ClaimId2, Nothing).Deptor.FirstOrDefault
            End If
            Return _deptorRow
        End Get
    End Property

    ''' <summary>
    ''' Выбранная строка истории
    ''' </summary>
    Private ReadOnly Property SelectedHistRow() As CreditorClaimHistoryRow
        Get
            ' Uses only the first selected grid row. Its hist_id cell must hold a Guid.
            If dgvHist.SelectedRows Is Nothing OrElse dgvHist.SelectedRows.Count = 0 Then
                Return Nothing
            Else

                Return GetRegistryDS.CreditorClaimHistory.FindByhist_id(DirectCast(dgvHist.SelectedRows(0).Cells("hist_id").Value, Guid))

            End If
        End Get
    End Property

    ''' <summary>
    ''' The creating constructors never set ClaimId, so a form built by them always counts as new.
    ''' </summary>
    Private ReadOnly Property IsNew As Boolean
        Get
            Return ClaimId = Guid.Empty
        End Get
    End Property

#End Region

#Region "Конструкторы"

    ''' <summary>
    ''' Открытие существующего требования
    ''' </summary>
    Public Sub New(p_ClaimID As Guid,
                       p_ManprocID As Guid,
                       Optional p_IsSaveRequested As Boolean = False,
                       Optional p_IsInitialized As Boolean = False,
                       Optional p_IsLocked As Boolean = False,
                       Optional p_OpenExpenseId As Guid = Nothing)

        ' Runs before anything else here, so the controls that CorrectPixelFormat resizes already
        ' exist when it is called.
        Me.New()

        If (Settings.Instance.ASaveLog) Then
            _actionText = "Изменена запись "
        End If

        ' Must be set before CorrectPixelFormat, which derives its scale factor from this value.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = WinForms.AutoScaleMode.Dpi

        CorrectPixelFormat()

        Me.IsSaveRequested = p_IsSaveRequested

        Me.ClaimId = p_ClaimID
        Me.ClaimId2 = p_ManprocID
        Me.ProcedureRow = ManagerProcedureBO.GetByManProcId(ClaimId2).ManagerProcedure(0)
        Me._managerRow = ManagerBO.GetById(ProcedureRow.manager_id).Manager(0)
        Me.ManagerProcedureType = ProcedureRow.procedure_id
        Me.CascadeDelete = UserProcedureBO.CheckUserProcedure(WorkspaceState.CurrentUser.Id, Me.ProcedureRow.manproc_id)

        Me.IsFourthPriority = DeptorBO.IsBuilder(ProcedureRow.deptor_id, Nothing)

        Me._isInitialized = p_IsInitialized
        Me.IsLocked = p_IsLocked
        Me.OpenExpenseId = p_OpenExpenseId

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(ClaimId2)
        End If

    End Sub

    ''' <summary>
    ''' Создание новой записи
    ''' </summary>
    ''' <param name="p_ManProcId">Ид упр.процедуры</param>
    ''' <param name="p_QueueNum">Номер очереди</param>
    ''' <param name="p_QueueDivision">Номер подочереди</param>
    Public Sub New(p_ManProcId As Guid,
                       p_QueueNum As Byte,
                       p_QueueDivision As Byte,
                       Optional p_bSyndicate As Boolean = False,
                       Optional p_ContactId As Guid = Nothing,
                       Optional p_Id As Guid = Nothing,
                       Optional p_IsIndividual As Boolean = False,
                       Optional p_ReasonText As String = "",
                       Optional p_DocumentNumber As String = "",
                       Optional p_CreditorName As String = "",
                       Optional p_CreditorOgrn As String = "",
                       Optional p_CreditorInn As String = "",
                       Optional p_ContactPhone As String = "",
                       Optional p_ContactEmail As String = "")

        Me.New()

        If (Settings.Instance.ASaveLog) Then
            _actionText = "Создана запись "
        End If

        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = WinForms.AutoScaleMode.Dpi

        CorrectPixelFormat()

        Me.ClaimId2 = p_ManProcId
        Me.ProcedureRow = ManagerProcedureBO.GetByManProcId(ClaimId2).ManagerProcedure(0)
        Me._managerRow = ManagerBO.GetById(ProcedureRow.manager_id).Manager(0)
        Me.FormMode = p_QueueNum
        Me.Part = p_QueueDivision
        Me._isCreditorChanged = p_bSyndicate
        Me.ManagerProcedureType = ProcedureRow.procedure_id
        Me.CascadeDelete = UserProcedureBO.CheckUserProcedure(WorkspaceState.CurrentUser.Id, Me.ProcedureRow.manproc_id)

        Me.IsFourthPriority = DeptorBO.IsBuilder(ProcedureRow.deptor_id, Nothing)

        ' Voting is allowed only in queues 3 and 10, parts 1 and 2. The constructor below adds
        ' queue 50.
        Me._canVote = (FormMode = 3 OrElse FormMode = 10) AndAlso (Part = 1 OrElse Part = 2)

        ' An empty contact id leaves ContactId untouched.
        If p_ContactId <> Guid.Empty Then
            ContactId = p_ContactId
        End If
        ' p_Id is used only when p_bSyndicate is set.
        If _isCreditorChanged AndAlso p_Id <> Guid.Empty Then
            _contactId = p_Id
        End If
        Me._isIndividual = p_IsIndividual
        Me._reasonText = p_ReasonText
        Me._documentNumber = p_DocumentNumber
        Me._creditorName = p_CreditorName
        Me._creditorInn = p_CreditorInn
        Me._creditorOgrn = p_CreditorOgrn
        Me._contactPhone = p_ContactPhone
        Me._contactEmail = p_ContactEmail

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(ClaimId2)
        End If

    End Sub

    Public Sub New(p_ManProcId As Guid,
                   p_QueueNum As Byte,
                   p_QueueDivision As Byte,
                   p_ContactId As Guid,
                   p_CreditorOgrn As String,
                   p_IsIndividual As Boolean,
                   p_DocumentNumber As String,
                   p_ReasonText As String,
                   p_CreditorName As String,
                   p_CreditorInn As String)

        Me.New()

        If (Settings.Instance.ASaveLog) Then
            _actionText = "Создана запись "
        End If

        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = WinForms.AutoScaleMode.Dpi

        CorrectPixelFormat()

        Me.ClaimId2 = p_ManProcId
        Me.ProcedureRow = ManagerProcedureBO.GetByManProcId(ClaimId2).ManagerProcedure(0)
        Me._managerRow = ManagerBO.GetById(ProcedureRow.manager_id).Manager(0)
        Me.FormMode = p_QueueNum
        Me.Part = p_QueueDivision
        ' The creditor counts as changed only for queue division 3. This path also marks the claim
        ' as submitted.
        Me._isCreditorChanged = p_QueueDivision = 3
        Me.ManagerProcedureType = ProcedureRow.procedure_id
        Me.CascadeDelete = UserProcedureBO.CheckUserProcedure(WorkspaceState.CurrentUser.Id, Me.ProcedureRow.manproc_id)

        Me.IsFourthPriority = DeptorBO.IsBuilder(ProcedureRow.deptor_id, Nothing)

        Me._canVote = (FormMode = 3 OrElse FormMode = 10 OrElse FormMode = 50) AndAlso (p_QueueDivision = 1 OrElse p_QueueDivision = 2)
        Me.ContactId = p_ContactId
        Me._creditorOgrn = p_CreditorOgrn
        Me._isIndividual = p_IsIndividual
        Me._documentNumber = p_DocumentNumber
        Me._reasonText = p_ReasonText
        Me._creditorName = p_CreditorName
        Me._creditorInn = p_CreditorInn
        Me._contactPhone = "Штрафные санкции по договору"
        Me.IsSubmitted = True

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(ClaimId2)
        End If

    End Sub

#End Region

#Region "Приватные методы"
    Private Sub CorrectPixelFormat()
        ' Reads AutoScaleDimensions, so the constructors must set it to 336 before calling this.
        ' With 336 the scale is 336 / 96 = 3.5, so a tab item size of 100 x 20 becomes 350 x 70.
        _charWidthScale = Me.AutoScaleDimensions.Height / 96.0F
        ClassLogger.InfoFormat("Текущий масштаб: {0}%", _charWidthScale * 100)

        Dim itemWidth As Integer
        Dim itemHeight As Integer
        If Not _charWidthScale.Equals(1.0) Then
            itemWidth = tabMain.ItemSize.Width
            itemHeight = tabMain.ItemSize.Height
            tabMain.ItemSize = New Size(itemWidth * _charWidthScale, itemHeight * _charWidthScale)

            ' Only the toolbar heights are scaled. Their widths stay as laid out.
            ctlToolBar.Size = New Size(ctlToolBar.Width, ctlToolBar.Height * _charWidthScale)
            ctlPawnToolBar.Size = New Size(ctlPawnToolBar.Width, ctlPawnToolBar.Height * _charWidthScale)
            ctlCoOwnersToolbar.Size = New Size(ctlCoOwnersToolbar.Width, ctlCoOwnersToolbar.Height * _charWidthScale)
        End If

    End Sub

#Region "Инициализация и загрузка данных"
    Private Sub HandleFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor = WinForms.Cursors.WaitCursor
        Try
            ' Adds the acc_transaction_link column when the dataset does not already have it, so
            ' that the history grid setup that follows can rely on it.
            Dim column As DataColumn = GetRegistryDS.CreditorClaimHistory.Columns("acc_transaction_link")

            If column Is Nothing Then
                column = New DataColumn("acc_transaction_link", GetType(String))
                GetRegistryDS.CreditorClaimHistory.Columns.Add(column)
            End If

            ApplyFormSettingFlags()
            PopulateClaimForm()
            FillReasonItems()
            InitializeGrid()
            ShowHistoryColumns()
            RefreshClaimView()
            ReloadAll()
            LoadCoOwners()
            RefreshDataGrid()
            RefreshEfrsbLinkTexts()

            ' Установим сортировку грида.
            ExecuteCommand("Sort")
            ExecuteCommand("SortPawn")

            RebuildSortMenu()

            BuildSortMenu(ctlPawnGrid, mnuSortPawnPopup, AddressOf OnPawnSortItemClick)

            pvCreditor.ValidMessage = "Поле не может быть пустым"

            ' The creditor panel is loaded only when editing the main creditor, not a co-owner.
            If Not IsCoOwnerEdit Then

                UcCreditor1._browser.ObjectForScripting = Me
                UcCreditor1.PathToIndex = PathHelper.RegistryIndex

                UcCreditor1.NavigateToIndex()

            End If
            If CurrentQueue = ProcessingQueue.Queue3_3 Then
                lnkInstruction.Visible = True
            End If

            IsInitialized = True

            If Not String.IsNullOrEmpty(Me.SelectTabOnLoadForm) Then

                tabMain.SelectTab(SelectTabOnLoadForm)
            End If

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        Finally
            Cursor = WinForms.Cursors.Default
        End Try

        ' Outside the Try, so the screen view is sent even after a failed load.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub ApplyFormSettingFlags()
        Me.SuspendLayout()

        ' Hiding also disables, so a keyboard shortcut cannot trigger a hidden button.
        If Session.FormSettingFlags.HasFlag(FormSetting.HideMultiplyAddButton) Then
            btnAddCurrentCreditorClaim.Visible = False
            btnAddCurrentCreditorClaim.Enabled = False
        End If

        If Session.FormSettingFlags.HasFlag(FormSetting.HideMultiplyAddButton) Then
            btnPenaltiesForm.Visible = False
            btnPenaltiesForm.Enabled = False
        End If

        ' The flag hides both federal-registry message links together.
        If Session.FormSettingFlags.HasFlag(FormSetting.HideEfrsbMsgLink) Then
            linkEfrsbReceivingClaim.Visible = False
            linkEfrsbReceivingClaim.Enabled = False

            linkEfrsbInclusionClaim.Visible = False
            linkEfrsbInclusionClaim.Enabled = False
        End If

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Runs on Shown rather than Load, so the history row is selected once the grid is visible. It
    ''' acts only when an expense id was passed in.
    ''' </summary>
    Private Sub HandleHistoryRowChanged(sender As Object, e As EventArgs) Handles Me.Shown
        SyncHistoryRowSelection()
    End Sub

    Private Sub SyncHistoryRowSelection()
        If Not OpenExpenseId = Guid.Empty AndAlso GetRegistryDS IsNot Nothing Then
            Dim selectRow As CreditorClaimHistoryRow = GetRegistryDS.CreditorClaimHistory.FirstOrDefault(AddressOf IsLinkedToOutcome)
            ' The history record opens only if the linked row was found and its selection
            ' succeeded.
            If selectRow IsNot Nothing AndAlso SelectHistRow(selectRow.hist_id) Then
                EditHistoryRecord(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves text boxes, masked boxes and a combo box, so Text is reached through late
    ''' binding on Object.
    ''' </summary>
    Private Sub CleanTextControlChars(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaimNo.TextChanged, txtPercRate.TextChanged,
                                                                                                   txtPercPeriod.TextChanged, cbReason.TextChanged,
                                                                                                   txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged,
                                                                                                   txtNumberLineNext.TextChanged,
                                                                                                   mtbClaimDate.TextChanged, mtbReceiptDate.TextChanged,
                                                                                                   mtbClaimDocumentDate.TextChanged
        Dim controlText = CType(sender.Text, String)
        StringUtils.ClearControlCharInString(controlText)
        sender.Text = controlText
        ' Errors from refreshing the buttons are only logged, so typing is never interrupted by an
        ' error box.
        Try
            UpdateButtonsEnabled()
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    Private Sub HandleClaimSumChanged(sender As Object, e As EventArgs) Handles txtClaimSumRub.TextChanged, txtClaimSumKop.TextChanged,
                                                                                mtbDateIn.TextChanged
        Try
            If sender Is txtClaimSumRub OrElse sender Is txtClaimSumKop Then
                ' The stated amount follows the sum boxes only while the claim is not included. A
                ' sum of zero leaves the stored amount unchanged.
                If Not cbInclude.Checked Then
                    Dim sum As Decimal = ParseSum(txtClaimSumRub.GetValue, txtClaimSumKop.Text)
                    If sum <> 0D Then
                        GetClaimRow.stated_claim_amount = sum
                        UpdateReviewText(GetClaimRow)
                    End If
                End If
            End If
            ReloadAll()
            UpdateButtonsEnabled()
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Denied and included exclude each other. Checking denied clears inclusion and locks the
    ''' inclusion fields.
    ''' </summary>
    Private Sub HandleDeniedChanged(sender As Object, e As EventArgs) Handles cbIsDenied.CheckedChanged

        cbInclude.Enabled = Not cbIsDenied.Checked
        If cbIsDenied.Checked AndAlso cbInclude.Checked Then
            cbInclude.Checked = False
        End If

        mtbDateIn.Enabled = Not cbIsDenied.Checked
        cbReason.Enabled = Not cbIsDenied.Checked
        mtbDateIncludeReason.Enabled = Not cbIsDenied.Checked

        dateIncludeReason.Enabled = Not cbIsDenied.Checked
        dtpDateIn.Enabled = Not cbIsDenied.Checked

        linkExclusionOfRequirement.Enabled = Not cbIsDenied.Checked AndAlso cbInclude.Checked
        linkMakingChanges.Enabled = Not cbIsDenied.Checked AndAlso cbInclude.Checked
        UpdateButtonsEnabled()
    End Sub

    Private Sub RefreshLinkStates()
        UpdateReceivingLinkState()
        UpdateInclusionLinkState()
    End Sub

    Private Sub UpdateReceivingLinkState()
        Try
            If GetClaimRow Is Nothing Then
                Return
            End If

            ' The receiving link is enabled only for a saved claim with no pending save request,
            ' and only while OK is enabled.
            Dim b = Not IsNew AndAlso Not IsSaveRequested
            If Not btnOK.Enabled Then
                b = False
            End If

            linkEfrsbReceivingClaim.Enabled = b
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateInclusionLinkState()
        Try
            If GetClaimRow Is Nothing Then
                Return
            End If
            ' The inclusion link additionally needs the claim to be included and not excluded.
            Dim txt = Not IsNew AndAlso Not IsSaveRequested AndAlso cbInclude.Checked

            If _exclusion.ТребованиеИсключено Then
                txt = False
            End If

            If Not btnOK.Enabled Then
                txt = False
            End If

            linkEfrsbInclusionClaim.Enabled = txt
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unchecking denied from here and clearing inclusion in HandleDeniedChanged raise each other's
    ''' events. Both handlers keep the two checkboxes mutually exclusive.
    ''' </summary>
    Private Sub HandleIncludeChanged(sender As Object, e As EventArgs) Handles cbInclude.CheckedChanged

        UpdateInclusionLinkState()

        linkExclusionOfRequirement.Enabled = Not cbIsDenied.Checked AndAlso cbInclude.Checked
        linkMakingChanges.Enabled = Not cbIsDenied.Checked AndAlso cbInclude.Checked
        txtNumberLine.Enabled = cbInclude.Checked
        cbIsDenied.Enabled = Not cbInclude.Checked

        Dim registryRow As CreditorClaimRow

        registryRow = _creditorRegistryData.CreditorClaim(0)

        ' Keeps the stored line number when the row is already included and has one. Otherwise the
        ' next free number for this procedure, queue and part is taken.
        If txtNumberLine.Enabled Then
            If Not registryRow.IsincludeNull AndAlso txtNumberLine.Text = String.Empty Then
                If registryRow.include AndAlso Not registryRow.Isnumber_lineNull Then
                    'Возможна ситуация, когда требование является архивным и один из его дочерних включен
                    'В этом случае записываем номер строки родительского, чтобы его не потерять
                    txtNumberLine.Text = registryRow.number_line.ToString
                Else
                    AssignNextNumberLine()
                End If

            End If
        Else
            txtNumberLine.Clear()
        End If

        cbIsDenied.Enabled = Not cbInclude.Checked

        If (cbIsDenied.Checked AndAlso cbInclude.Checked) Then
            cbIsDenied.Checked = False
        End If

        If cbInclude.Checked Then
            If txtClaimNo.Text = String.Empty Then
                AssignNextClaimNumber()
            End If
            If String.IsNullOrEmpty(txtNumberLine.Text) Then
                txtNumberLine.Text = CreditorClaimBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing).ToString
            End If
            ' An existing claim with no valid inclusion date takes the reason date if that is
            ' valid, otherwise today. A new claim is left as is.
            If Not IsNew AndAlso Not Validation.ValidationContext.DateIsValid(mtbDateIn, False) Then
                If Not Validation.ValidationContext.DateIsValid(mtbDateIncludeReason, False) Then
                    mtbDateIn.Text = Date.Now.ToShortDateString()
                Else
                    mtbDateIn.Text = mtbDateIncludeReason.Text
                End If
            End If
        Else
            ' Unchecking inclusion also drops the archive flag, the change date and the line
            ' number, so nothing from an earlier inclusion remains.
            _changeMark.ЯвляетсяАрхивной = False
            _changeMark.ДатаВнесенияИзменений = String.Empty
            txtNumberLine.Text = String.Empty
        End If

        ' The change mark checkbox is offered only for a saved root claim (root_id = claim_id)
        ' that is included, not archived, not in status 1 and not waiting for a requested save.
        _changeMark.ОтображатьЧекБокс = Not IsNew AndAlso
                                              Not IsSaveRequested AndAlso
                                              registryRow.root_id = registryRow.claim_id AndAlso
                                              cbInclude.Checked AndAlso
                                              Not registryRow.is_archive AndAlso
                                              Not registryRow.status = 1
        If btnPercCalculate.Visible Then
            btnPercCalculate.Enabled = cbInclude.Checked AndAlso Not registryRow.Isdate_inNull AndAlso Not IsNew
        End If

        UpdateButtonsEnabled()
    End Sub

    Private Sub HandleCreditorPicked(control As UCObjectPicker, row As DataRow) Handles linkCreditor.Selected
        Dim contact_row As ContactDS.ContactRow = row
        ' A contact that is already a co-creditor of this claim is rejected before any field
        ' changes.
        If CoOwnerIds.Count > 0 Then
            If CoOwnerIds.Contains(contact_row.contact_id) Then
                Alert.Info(Me, "Кредитор " & contact_row.ContactFullName & " уже является сокредитором по данному требованию!")
                Exit Sub
            End If
        End If

        SetCreditorDisplay(linkCreditor, contact_row)

        RefreshCreditorFields()

        If Not IsCoOwnerEdit Then
            ContactId = contact_row.contact_id
            UcCreditor1.NavigateToIndex()
        End If

        lblMainCreditorName.Text = linkCreditor.txtText.Text & " - "

        ' Focus moves to the rubles box after the pick.
        ShouldFocusRubBox = True

    End Sub

    Private Sub HandleRefreshRequested(sender As Object, e As EventArgs) Handles cmbCreditorPercent.SelectedIndexChanged
        RefreshCreditorFields()
    End Sub

    Private Sub RefreshCreditorFields()
        UpdateCreditorNumberText()
        UpdateButtonsEnabled()
    End Sub

    ''' <summary>
    ''' In archive mode the date is reset to today, a next line number is issued and the current
    ''' line stays shown read-only. Leaving archive mode restores the date and clears the next
    ''' number.
    ''' </summary>
    Private Sub UpdateArchiveControls()
        lblNumberLineNext.Visible = _changeMark.ЯвляетсяАрхивной
        txtNumberLineNext.Visible = _changeMark.ЯвляетсяАрхивной
        txtNumberLine.ReadOnly = _changeMark.ЯвляетсяАрхивной
        btnExtractFromEGRUL.Visible = Not _changeMark.ЯвляетсяАрхивной

        Dim claimRow As CreditorClaimRow = _creditorRegistryData.CreditorClaim(0)

        If _changeMark.ЯвляетсяАрхивной Then
            mtbDateIn.Text = Date.Now.ToShortDateString
            txtNumberLineNext.Text = CreditorClaimBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing).ToString
            txtNumberLine.Text =
                DBCommon.StringDBValue(
                    claimRow,
                    "number_line",
                    DBCommon.DBTypeEnum.String
                )
        Else
            mtbDateIn.Text =
                DBCommon.StringDBValue(
                    claimRow,
                    "date_in",
                    DBCommon.DBTypeEnum.Date
                )
            txtNumberLineNext.Clear()
        End If
    End Sub

    Private Sub HandleMtbDateInValidated(sender As Object, e As EventArgs) Handles txtNumberLineNext.TextChanged
        ' This handler is wired only to txtNumberLineNext, so sender is never mtbDateIn here and
        ' every change of the next line number rebuilds the mark.
        If sender IsNot mtbDateIn OrElse mtbDateIn.Text = Date.Now.ToShortDateString Then
            BuildChangeMark()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the change mark only while it is empty or still has the generated shape
    ''' "№&lt;line&gt;;[ &lt;date&gt;,] ________&lt;short manager name&gt;". Once the user edits it
    ''' by hand, the regex stops matching and the typed text is kept.
    ''' </summary>
    Private Sub BuildChangeMark()
        Dim regex = "№\d+;(\s*\d{2}\.\d{2}\.\d{4},|)\s*\w*\s*\w\.\w\.$"
        'Если очищено поле то после ввода номера строки вводится готовая строка
        If _changeMark.ОтметкаОбИзмененииТребования.Trim().Length = 0 OrElse
           System.Text.RegularExpressions.Regex.IsMatch(_changeMark.ОтметкаОбИзмененииТребования, regex) Then
            Dim out As Int64
            If Int64.TryParse(txtNumberLineNext.Text, out) Then
                Dim str As String = String.Empty
                If CS.ValidationContext.DateIsValid(_changeMark.ДатаВнесенияИзменений, False) Then
                    str = $" {CDate(_changeMark.ДатаВнесенияИзменений).ToShortDateString},"
                End If

                _changeMark.ОтметкаОбИзмененииТребования =
                $"№{out};{str} ________{GetShortManagerName}"
            Else
                _changeMark.ОтметкаОбИзмененииТребования = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when no contact is resolved. UpdateCreditorNumberText clears the box for any
    ''' value of zero or below.
    ''' </summary>
    Private Function GetCreditorNumber() As Long
        Dim creditor_no As Long
        Dim included_id As Guid = GetSelectedContactId()
        If included_id = Guid.Empty Then
            creditor_no = -1
        Else
            creditor_no = GetCreditorNumberForContact(included_id)
        End If
        Return creditor_no
    End Function

    Private Function GetCreditorNumberForContact(included_id As Guid) As Long
        Return CreditorRegistryBO.GetCreditorNumberByQueue(ClaimId2, included_id, FormMode, Nothing)
    End Function

    Private Function GetSelectedContactId() As Guid
        Dim creditorId As Guid
        ' The link's Tag is trusted as the contact id only after a save. Before that, the contact
        ' comes from the registry row of the selected percent item.
        If Me.linkCreditor.Tag IsNot Nothing AndAlso Me._isSaved Then
            creditorId = New Guid(Me.linkCreditor.Tag.ToString())
        Else
            Dim reg As New CreditorRegistryDS
            If Me.cmbCreditorPercent.SelectedItem IsNot Nothing Then
                CreditorRegistryBO.GetById(DirectCast(Me.cmbCreditorPercent.SelectedItem, CreditorClaimComboItem).RegistryID, reg, Nothing)

                If reg.CreditorRegistry.Count > 0 Then
                    creditorId = reg.CreditorRegistry(0).contact_id
                    Return creditorId
                End If
            End If
            ' Empty when no percent item is selected or its registry row is not found.
            creditorId = Guid.Empty
        End If
        Return creditorId
    End Function

    Private Sub AssignNextNumberLine()
        txtNumberLine.Text = CreditorClaimBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing)
    End Sub

    Private Sub AssignNextClaimNumber()
        txtClaimNo.Text = CreditorClaimBO.GetNextNumber(ClaimId2, Guid.Empty, FormMode, Nothing)
    End Sub

    Private Sub UpdateCreditorNumberText()
        Dim creditor_no As Long = GetCreditorNumber()
        If creditor_no > 0 Then
            txtCreditor_no.Text = creditor_no.ToString()
            Return
        End If
        txtCreditor_no.Clear()
    End Sub

#End Region

#End Region

End Class
End Namespace
