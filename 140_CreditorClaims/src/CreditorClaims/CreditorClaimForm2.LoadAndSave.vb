' Runs the load and save cycle of the creditor claim form. Each constructor records the procedure,
' claim or building context and, in enterprise mode, the user's project group. The Load handler
' fills the controls. Change handlers fetch fresh claim, line and creditor numbers and re-run
' validation to enable OK. On OK, rights are checked against whether the claim is new, and
' SaveRegistry then writes the claim row held in _registryData, copies the edited fields onto
' co-owner claims of the same group, can archive the previous version under a new group id, and
' updates building totals and the action log. Handlers index the claim row at position 0 of
' _registryData, so that row must be loaded before they fire.
Option Explicit On 

Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports System.Text.RegularExpressions

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

#Region "Private members"
#Region "Инициализация"
    ''' <summary>
    ''' The building constructor sets this to 100. It is passed to every next-number, next-line and
    ''' line-existence query below, so numbering is kept separate for each registry type.
    ''' </summary>
    Private _registryType As Byte 'Тип реестра: общий реестр, закладка, текущ реализация

    ''' <summary>
    ''' Holds the co-owner contacts that already had claims in the group. SaveRegistry rewrites a
    ''' group claim only for ids found both here and in _coOwnerIds. While this list is empty, the
    ''' co-owner update branch is skipped.
    ''' </summary>
    Private _existingCoOwnerIds As List(Of Guid) = New List(Of Guid)

#End Region
#End Region

    ''' <summary>
    ''' Opens a claim for a procedure. When logging is on, defaultModalGroup chooses the log action
    ''' prefix. The same flag is kept in _isCoOwnersChanged, which makes IsNew true even for a
    ''' non-empty ClaimId. useInfoText is kept in _isBuildingChanged, and OnSaveClick saves nothing
    ''' while that is set.
    ''' </summary>
    Public Sub New(ByVal ClaimId As Guid, ByVal ManProcId As Guid, ByVal defaultModalGroup As Boolean, ByVal LoadFromXML As Boolean, Optional ByVal useInfoText As Boolean = False)
        MyClass.new()
        If Settings.Instance.ASaveLog Then
            If defaultModalGroup Then
                _excludeReasonText2 = "Создана запись "
            Else
                _excludeReasonText2 = "Изменена запись "
            End If
        End If

        _isCoOwnersChanged = defaultModalGroup
        _claimId = ClaimId
        _managerProcedureId = ManProcId
        ' Only the first procedure row is read. If the lookup returns no rows, indexing position 0
        ' throws and construction fails.
        With BO.ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure(0)
            _isNewRecord = BO.UserProcedureBO.CheckUserProcedure(WorkspaceState.CurrentUser.Id, .manproc_id)
        End With
        _isCommentChanged = LoadFromXML
        _isBuildingChanged = useInfoText
        ' The project group is fetched only in enterprise mode. Every PermissionChecker call in
        ' the form uses it, and all of those calls sit behind the same g_IsEnterprise test.
        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_managerProcedureId)
        End If
    End Sub

    ''' <summary>
    ''' Opens a blank claim under a given building. This constructor does not assign _claimId. It
    ''' fixes the registry type and exclusion status, and stores buildingId as the fallback that
    ''' GetBuildingId returns until a building is picked.
    ''' </summary>
    Public Sub New(ByVal ManProcId As Guid, ByVal buildingId As Guid)
        MyClass.new()
        If Settings.Instance.ASaveLog Then
            _excludeReasonText2 = "Создана запись "
        End If
        ' The scale dimensions must be set before ApplyDpiScale, which reads their height. For
        ' example, 336 / 96 gives 3.5, so the tab headers and toolbar heights become 3.5 times
        ' larger.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0F, 336.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ApplyDpiScale()
        EfrsbMsgLink.Visible = False
        _managerProcedureId = ManProcId
        _registryType = 100
        _excludeStatus = 0
        With BO.ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure(0)
            _isNewRecord = BO.UserProcedureBO.CheckUserProcedure(WorkspaceState.CurrentUser.Id, .manproc_id)
        End With
        _buildingKeyId = buildingId
        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_managerProcedureId)
        End If
    End Sub
  
#Region "Приведение к нормальному масштабу формы"
    ''' <summary>
    ''' Derives the factor from AutoScaleDimensions.Height over the 96 baseline. When the factor is
    ''' not 1, it multiplies the tab header size and the heights of both toolbars by it. Toolbar
    ''' widths are kept as they are.
    ''' </summary>
    Private Sub ApplyDpiScale()
        _scaleFactor = Me.AutoScaleDimensions.Height / 96
        _logger.InfoFormat("Текущий масштаб: {0}%", _scaleFactor * 100)
        If Not _scaleFactor.Equals(1.0) Then   ' Если масштаб не равен 100%, выполняется пересчет элементов 
            Dim width As Integer = tabMain.ItemSize.Width
            Dim height As Integer = tabMain.ItemSize.Height
            tabMain.ItemSize = New Size(width * _scaleFactor, height * _scaleFactor)
            ctlToolBar.Size = New Size(ctlToolBar.Width, ctlToolBar.Height * _scaleFactor)
            ctlCoOwnersToolbar.Size = New Size(ctlCoOwnersToolbar.Width, ctlCoOwnersToolbar.Height * _scaleFactor)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' True for a claim with an empty id, or when the first constructor set _isCoOwnersChanged. It
    ''' picks Create over Update rights in OnSaveClick, and creation over updating in SaveRegistry.
    ''' </summary>
    Private ReadOnly Property IsNew() As Boolean
        Get
            Return _claimId = System.Guid.Empty OrElse _isCoOwnersChanged
        End Get
    End Property

    ''' <summary>
    ''' The steps run in dependency order: the claim is loaded first, and the reason list, history
    ''' grid and fields are filled from it afterwards. Any exception shows the error and closes the
    ''' form, so it does not stay open half filled.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Try
            LoadClaim()
            FillReasonOptions()
            PopulateClaimHistoryGrid()
            PopulateFields()
            RefreshHistory()
            LoadCoOwners()

            ExecuteCommand("Sort")
            BuildSortMenu(CType(ctlHistoryGrid, DataGrid), mnuSortPopup, AddressOf HandleSortMenuItemClick)

            pvCreditor.ValidMessage = "Поле не может быть пустым"

            ' Before navigating to the registry index page, the form is given to the scripts of
            ' the embedded page through ObjectForScripting. The form implements IExternalCreditor.
            UcCreditor1._browser.ObjectForScripting = Me
            UcCreditor1.PathToIndex = OBVEVO.WebForms.Helpers.PathHelper.RegistryIndex
            UcCreditor1.NavigateToIndex()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Every listed edit re-runs the whole form validation to enable or disable OK. Errors are only
    ''' logged, so typing never brings up an error dialog.
    ''' </summary>
    Private Sub OnValidateInput(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuildingSum.TextChanged, txtBuildingRest.TextChanged, txtExcludeReason.TextChanged, txtExcludeDate.TextChanged, txtClaimNo.TextChanged, txtDateIn.TextChanged, cbReason.TextChanged, txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged, txtNumberLineNext.TextChanged, txtDateIncludeReason.TextChanged
        Try
            btnOK.Enabled = ValidateClaimForm()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' txtDateIn is also wired to OnValidateInput. This handler additionally rebuilds the history
    ''' when the entry date changes.
    ''' </summary>
    Private Sub OnRefreshValidation(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateIn.TextChanged
        Try
            RefreshHistory()
            btnOK.Enabled = ValidateClaimForm()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    Private Sub OnExcludeCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbExclude.CheckedChanged
        ' Unchecking clears both exclusion fields. Checking pre-fills today's short date.
        If Not cbExclude.Checked Then
            txtExcludeDate.Text = String.Empty
            txtExcludeReason.Text = String.Empty
        Else
            txtExcludeDate.Text = Util.GetDate(DateTime.Now, Util.DateFormat.ShortDate)
        End If
        Dim claim As CreditorRegistryDS.CreditorClaimRow = _registryData.CreditorClaim(0)
        ' The exclusion fields are editable only on the final record of a chain, meaning a claim
        ' whose root_id is null or equals its own claim_id. On an archive row whose root_id points
        ' elsewhere, they stay disabled even when the box is checked.
        txtExcludeDate.Enabled = cbExclude.Checked AndAlso (claim.Isroot_idNull() OrElse claim.root_id = claim.claim_id)
        txtExcludeReason.Enabled = txtExcludeDate.Enabled
        btnOK.Enabled = ValidateClaimForm()
    End Sub

    Private Sub OnIncludeCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbInclude.CheckedChanged
        ' Exclusion is available only for included claims.
        cbExclude.Enabled = cbInclude.Enabled AndAlso cbInclude.Checked
        txtExcludeDate.Enabled = cbExclude.Enabled
        txtNumberLine.Enabled = cbInclude.Checked
        Dim claim As CreditorRegistryDS.CreditorClaimRow = _registryData.CreditorClaim(0)
        ' The line number is filled only when the field is empty and the stored include flag is
        ' not null. A claim that was already included keeps its saved number_line. Otherwise the
        ' next free line is fetched, and UpdateNumberLine does nothing when no building is known.
        If txtNumberLine.Enabled Then
            If Not claim.IsincludeNull() AndAlso txtNumberLine.Text = String.Empty Then
                If claim.include AndAlso Not claim.Isnumber_lineNull() Then
                    txtNumberLine.Text = claim.number_line.ToString()
                Else
                    UpdateNumberLine()
                End If
            End If
        Else
            txtNumberLine.Clear()
        End If
        ' Exclusion is reset on each inclusion change. If it was checked, this raises
        ' OnExcludeCheckChanged, which clears the exclusion date and reason.
        cbExclude.Checked = False
        ' Removing inclusion also drops the archive option and the entry date. Including a claim
        ' with no date fills in today.
        If Not cbInclude.Checked Then
            chkCreateArch.Checked = False
            txtDateIn.Text = String.Empty
        End If
        If cbInclude.Checked AndAlso String.IsNullOrEmpty(txtDateIn.Text) Then
            txtDateIn.Text = DateTime.Now.ToShortDateString()
        End If
        ' Archive creation is offered only when editing an existing final record (root_id equals
        ' claim_id) that is included.
        chkCreateArch.Visible = Not IsNew AndAlso claim.root_id = claim.claim_id AndAlso cbInclude.Checked
        btnOK.Enabled = ValidateClaimForm()
    End Sub

    Private Sub OnCreditorSelected(ByVal picker As OBVEVO.UIBase.UCObjectPicker, ByVal row As DataRow) Handles linkCreditor.Selected
        Dim contact As ContactDS.ContactRow
        Try
            ' In enterprise mode, a user without Update rights for the project group gets a
            ' warning, and the pick is discarded.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
        End Try
        contact = CType(row, ContactDS.ContactRow)
        ' A contact already listed as a co-owner cannot also be the main creditor, so the picker
        ' keeps its previous value.
        If _coOwnerIds.Count > 0 AndAlso _coOwnerIds.Contains(contact.contact_id) Then
            Alert.Info(Me, "Кредитор " & contact.ContactFullName & " уже является сокредитором по данному требованию!")
            Return
        End If
        ' The creditor number is recomputed right after the picker is set. The contact id is then
        ' stored, the creditor details are loaded, and the embedded page is reloaded.
        SetCreditorPickerValue(linkCreditor, contact)
        RefreshCreditorState()
        _contactId = contact.contact_id
        LoadCreditor()
        UcCreditor1.NavigateToIndex()
        lblMainCreditorName.Text = linkCreditor.txtText.Text & " - "
    End Sub

    Private Sub RefreshCreditorState()
        UpdateCreditorNo()
        btnOK.Enabled = ValidateClaimForm()
    End Sub

    Private Sub OnBuildingSelected(ByVal row As DataRow) Handles linkBuilding.Selected
        Dim building As BuildingDS.BuildingRow
        Try
            ' The same Update-rights check as for the creditor applies before the building
            ' changes.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
        End Try
        building = CType(row, BuildingDS.BuildingRow)
        ' A building change refreshes every number that depends on the building: creditor number,
        ' claim number and line number are all fetched for the new building before validation.
        linkBuilding.SetValue(building.name, building.building_id)
        UpdateCreditorNo()
        UpdateClaimNo()
        UpdateNumberLine()
        btnOK.Enabled = ValidateClaimForm()
    End Sub

    ''' <summary>
    ''' When an archive version is requested, the current line becomes read-only and shows the
    ''' stored number_line, while the next free line goes into txtNumberLineNext. Unchecking
    ''' restores the stored entry date and clears the next line.
    ''' </summary>
    Private Sub OnCreateArchiveChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCreateArch.CheckedChanged
        lblNumberLineNext.Visible = chkCreateArch.Checked
        txtNumberLineNext.Visible = chkCreateArch.Checked
        txtNumberLine.ReadOnly = chkCreateArch.Checked
        Dim claim As CreditorRegistryDS.CreditorClaimRow = _registryData.CreditorClaim(0)
        If chkCreateArch.Checked Then
            txtDateIn.Text = DateTime.Now.ToShortDateString()
            txtNumberLineNext.Text = CreditorClaimBO.GetNextNumberLine(_managerProcedureId, _registryType, _excludeStatus, GetBuildingId(), Nothing).ToString()
            txtNumberLine.Text = DBCommon.StringDBValue(claim, "number_line", DBCommon.DBTypeEnum.Decimal)
            Return
        End If
        txtDateIn.Text = DBCommon.StringDBValue(claim, "date_in", DBCommon.DBTypeEnum.DateTime)
        txtNumberLineNext.Clear()
    End Sub

    ''' <summary>
    ''' Regenerates the note only when it is empty or still matches the generated format, so a note
    ''' the user wrote by hand is left alone. If the next line or the entry date does not parse, the
    ''' note is cleared instead. Example: a next line of 15 gives "№15 от &lt;short date&gt;;
    ''' ________&lt;manager name&gt;".
    ''' </summary>
    Private Sub UpdateNoteText(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumberLineNext.TextChanged
        If sender IsNot txtDateIn OrElse chkCreateArch.Checked Then
            Dim managerName As String = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure(0).manager_id, True, Nothing, False, Nothing)
            ' The pattern matches the generated text: "№", digits, "от", a dd.mm.yy or dd.mm.yyyy
            ' date, a semicolon, then words ending in two initials such as "X.Y.". Underscores
            ' count as word characters, so the placeholder and surname fit \w*.
            Dim notePattern As String = "^№\d+\s*от\s*\d{2}\.\d{2}\.(\d{2}|\d{4});\s*\w*\s*\w\.\w\.$"
            If txtNote.Text.Trim().Length = 0 OrElse Regex.IsMatch(txtNote.Text, notePattern) Then
                Dim lineNumber As Long
                If Not Long.TryParse(txtNumberLineNext.Text, lineNumber) Then
                    txtNote.Clear()
                    Return
                End If
                Dim dateIn As DateTime
                If Not DateTime.TryParse(txtDateIn.Text, dateIn) Then
                    txtNote.Clear()
                    Return
                End If
                txtNote.Text = String.Format("№{0} от {1}; {2}{3}", lineNumber, dateIn.ToShortDateString(), "________", managerName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when either the creditor or the building is unknown. UpdateCreditorNo clears the
    ''' field for any result that is not positive.
    ''' </summary>
    Private Function GetCreditorNumber() As Long
        Dim result As Long
        Dim creditorId As Guid = GetCreditorId()
        If creditorId = Guid.Empty Then
            result = -1L
        Else
            Dim buildingId As Guid = GetBuildingId()
            If buildingId = Guid.Empty Then
                result = -1L
            Else
                result = CreditorRegistryBO.GetCreditorNumberForBuilding(_managerProcedureId, creditorId, buildingId, Nothing)
            End If
        End If
        Return result
    End Function

    Private Function GetCreditorId() As Guid
        Dim result As Guid
        ' The picker's Tag holds the chosen contact id as text. It is used only while
        ' _isReasonChanged is set. Otherwise Guid.Empty is returned, and SaveRegistry falls back
        ' to the contact stored on the claim.
        If CType(linkCreditor, Control).Tag IsNot Nothing AndAlso _isReasonChanged Then
            result = New Guid(CType(linkCreditor, Control).Tag.ToString())
        Else
            result = Guid.Empty
        End If
        Return result
    End Function

    ''' <summary>
    ''' Falls back to _buildingKeyId when nothing is picked. SaveRegistry compares the result with
    ''' _buildingKeyId to detect that a claim is being moved to another building.
    ''' </summary>
    Private Function GetBuildingId() As Guid
        Dim result As Guid
        If CType(linkBuilding, Control).Tag IsNot Nothing Then
            result = New Guid(CType(linkBuilding, Control).Tag.ToString())
        Else
            result = _buildingKeyId
        End If
        Return result
    End Function

    ''' <summary>
    ''' Does nothing without a building. Otherwise the next free line is scoped by procedure,
    ''' registry type, exclusion status and building.
    ''' </summary>
    Private Sub UpdateNumberLine()
        Dim buildingId As Guid = GetBuildingId()
        If Not buildingId = Guid.Empty Then
            txtNumberLine.Text = CStr(CreditorClaimBO.GetNextNumberLine(_managerProcedureId, _registryType, _excludeStatus, buildingId, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Unlike the line number, the next claim number is scoped by procedure, building and registry
    ''' type only, without the exclusion status.
    ''' </summary>
    Private Sub UpdateClaimNo()
        Dim buildingId As Guid = GetBuildingId()
        If Not buildingId = Guid.Empty Then
            txtClaimNo.Text = CStr(CreditorClaimBO.GetNextNumber(_managerProcedureId, buildingId, _registryType, Nothing))
        End If
    End Sub

    Private Sub UpdateCreditorNo()
        Dim creditorNo As Long = GetCreditorNumber()
        If creditorNo > 0L Then
            txtCreditor_no.Text = creditorNo.ToString()
            Return
        End If
        txtCreditor_no.Clear()
    End Sub

    ''' <summary>
    ''' Setting DialogResult to None on a refusal or an error keeps the dialog open for correction.
    ''' New claims require Create rights and existing ones Update rights.
    ''' </summary>
    Private Sub OnSaveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If Not _isBuildingChanged Then
                Try
                    If Common.g_IsEnterprise Then
                        Dim isAvailable As Boolean = False
                        If IsNew Then
                            isAvailable = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                        Else
                            isAvailable = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                        End If
                        If Not isAvailable Then
                            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                            DialogResult = DialogResult.None
                            Return
                        End If
                    End If
                Catch permissionEx As Exception
                End Try
                SaveRegistry(True)
            End If
        Catch ex As Exception
            DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves in a fixed order: the contact, building totals, confirmation prompts, collected
    ''' co-owner rows, the main claim fields, other group members, then Create or Update, building
    ''' totals and the log. Every confirmation prompt comes before the first claim update, so
    ''' cancelling returns with DialogResult None and no claim row written.
    ''' </summary>
    Private Sub SaveRegistry(ByVal useEfrsbSetting As Boolean)
        Dim claimFilter As ClaimExclusionFilter = Nothing
        claimFilter = New ClaimExclusionFilter(claimFilter)
        claimFilter.Owner = Me
        SaveContact()
        claimFilter.Claim = _registryData.CreditorClaim(0)
        Dim hasGroup As Boolean
        Dim coOwnersUpdated As Boolean = False
        Dim pendingCoOwnerData As New List(Of CreditorRegistryDS)()
        Dim pendingCoOwnerOriginals As New List(Of CreditorRegistryDS)()
        Dim creditorId As Guid
        Dim claimsData As New CreditorRegistryDS()
        ' AndAlso binds tighter than OrElse. The totals are therefore applied for a new claim, or
        ' for a final record that is not an archive.
        If IsNew OrElse claimFilter.Claim.claim_id = claimFilter.Claim.root_id AndAlso Not claimFilter.Claim.is_archive Then
            ApplyBuildingTotals()
        End If
        ' The new group id is only used when an archive version is created. The new versions of
        ' all group members then share it, and prev_group_id keeps the old group.
        Dim newGroupId As Guid = Guid.NewGuid()
        creditorId = GetCreditorId()
        If creditorId = Guid.Empty AndAlso claimFilter.Claim IsNot Nothing Then
            creditorId = claimFilter.Claim._contact_id
        End If
        claimFilter.Claim._contact_id = creditorId
        hasGroup = Not claimFilter.Claim.Isclaim_group_idNull()
        Dim buildingId As Guid = GetBuildingId()
        ' When a court name was matched, the "АС " abbreviation in the trimmed reason is replaced
        ' by it. When the inclusion date passes ValidateText, " от " and the date are appended.
        ' With no match and no valid date, the reason text is used as typed.
        Dim reasonText As String = IIf(Not String.IsNullOrEmpty(_arbitrationCourtMatch), cbReason.Text.Trim().Replace("АС ", _arbitrationCourtMatch), cbReason.Text).ToString() & IIf(txtDateIncludeReason.ValidateText() IsNot Nothing, " от " & txtDateIncludeReason.Text, String.Empty).ToString()
        Dim contactFilter As ContactClaimFilter = Nothing
        If IsNew Then
            ' For a new claim, searches the building for another included final claim with the
            ' same number. Single quotes are doubled so the number can sit inside the DataTable
            ' filter. The user may continue anyway.
            If txtClaimNo.Text.Length > 0 Then
                CreditorClaimBO.GetByBuilding(buildingId, claimsData, Nothing)
                If claimsData.CreditorClaim.Select(String.Format("claim_no='{0}' AND claim_id<>'{1}' AND claim_id=root_id AND include=true", txtClaimNo.Text.Replace("'", "''"), claimFilter.Claim.claim_id)).Length > 0 AndAlso Not Alert.OkCancel(Me, "В реестре уже существует требование с таким номером" & vbCrLf & "Продолжить создание?") Then
                    DialogResult = DialogResult.None
                    Return
                End If
            End If
        ElseIf Not claimFilter.Claim.Isclaim_group_idNull() AndAlso _existingCoOwnerIds.Count > 0 AndAlso _coOwnerIds.Count > 0 Then
            coOwnersUpdated = True
            Dim groupClaims As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupId(claimFilter.Claim.claim_group_id, Nothing)
            For Each coOwnerId As Guid In _coOwnerIds
                contactFilter = New ContactClaimFilter(contactFilter)
                contactFilter.ContactId = coOwnerId
                If _existingCoOwnerIds.Contains(contactFilter.ContactId) Then
                    Dim groupClaim As CreditorRegistryDS.CreditorClaimRow = groupClaims.CreditorClaim.FirstOrDefault(AddressOf contactFilter.MatchesContact)
                    Dim coOwnerData As New CreditorRegistryDS()
                    CreditorClaimBO.GetById(groupClaim.claim_id, coOwnerData, Nothing)
                    Dim coOwnerClaim As CreditorRegistryDS.CreditorClaimRow = coOwnerData.CreditorClaim(0)
                    Dim originalCoOwnerData As New CreditorRegistryDS()
                    originalCoOwnerData.CreditorClaim.ImportRow(coOwnerClaim)
                    EnsureCreditorRegistry(coOwnerClaim, contactFilter.ContactId, buildingId, coOwnerData)
                    FillClaimRow(coOwnerClaim, useEfrsbSetting, reasonText, False)
                    If chkCreateArch.Checked Then
                        coOwnerClaim.claim_group_id = newGroupId
                        coOwnerClaim.prev_group_id = claimFilter.Claim.claim_group_id
                    End If
                    pendingCoOwnerData.Add(coOwnerData)
                    pendingCoOwnerOriginals.Add(originalCoOwnerData)
                End If
            Next
        ElseIf claimFilter.Claim.root_id <> claimFilter.Claim.claim_id AndAlso txtClaimNo.Text <> String.Empty Then
            claimsData = New CreditorRegistryDS()
            CreditorClaimBO.GetById(claimFilter.Claim.root_id, claimsData, Nothing)
            If Not claimsData.CreditorClaim(0).Isclaim_noNull() Then
                If claimsData.CreditorClaim(0).claim_no.ToString() <> txtClaimNo.Text AndAlso Not Alert.OkCancel(Me, "Номер требования архивной записи не совпадает с номером требования итоговой записи." & vbCrLf & "Продолжить создание?") Then
                    DialogResult = DialogResult.None
                    Return
                End If
            End If
        End If
        ' Line-number uniqueness is checked only for claims without a group.
        If claimFilter.Claim.Isclaim_group_idNull() AndAlso txtNumberLine.Text.Length > 0 AndAlso CreditorClaimBO.IsNumberLineExist(_managerProcedureId, buildingId, _registryType, _excludeStatus, claimFilter.Claim.claim_id, txtNumberLine.Text) AndAlso Not Alert.OkCancel(Me, "В реестре уже существует требование с таким номером записи" & vbCrLf & "Продолжить создание?") Then
            DialogResult = DialogResult.None
            Return
        End If

        ' The entry date is expected to lie between the previous archive record's date and the
        ' next record's date. Both violations are joined into one warning.
        If txtDateIn.ValidateText() IsNot Nothing Then
            Dim warningText As String = String.Empty
            Dim prevDate As DateTime = CreditorClaimBO.GetPrevDate(claimFilter.Claim, chkCreateArch.Checked)
            Dim nextDate As DateTime = CreditorClaimBO.GetNextDate(claimFilter.Claim)
            If DateTime.Compare(prevDate, CDate(txtDateIn.Text)) > 0 Then
                warningText &= "Дата внесения меньше, чем дата внесения предыдущей архивной записи" & vbCrLf
            End If
            If DateTime.Compare(nextDate, CDate(txtDateIn.Text)) < 0 Then
                warningText &= "Дата внесения больше, чем дата внесения следующей записи" & vbCrLf
            End If
            If warningText.Length > 0 AndAlso Not Alert.OkCancel(Me, warningText & "Продолжить создание?") Then
                DialogResult = DialogResult.None
                Return
            End If
        End If
        ' The co-owner rows collected above are written only now, after every prompt has been
        ' accepted. Each one is compared with its saved original.
        For i As Integer = 0 To pendingCoOwnerData.Count - 1
            CreditorClaimBO.UpdateForCoOwners(pendingCoOwnerData(i).CreditorClaim(0), pendingCoOwnerOriginals(i).CreditorClaim(0), chkCreateArch.Checked, pendingCoOwnerData(i), Nothing, True)
        Next
        EnsureCreditorRegistry(claimFilter.Claim, creditorId, buildingId, _registryData)
        FillClaimRow(claimFilter.Claim, useEfrsbSetting, reasonText, False)

        ' With an archive, the claim moves to newGroupId. prev_group_id is set to the old group
        ' only if co-owners were updated, added, or other rows remain. New co-owners get entries
        ' in the new group, and each other row is copied, given the note and marked as archive.
        ' Without an archive, new co-owners get entries with empty group ids, and the other rows
        ' are deleted.
        If hasGroup Then
            Dim otherClaims As List(Of CreditorRegistryDS.CreditorClaimRow) = _groupRegistryData.CreditorClaim.Where(AddressOf claimFilter.IsUnlinkedOtherClaim).ToList()
            Dim newCoOwnerIds As List(Of Guid) = _coOwnerIds.Where(AddressOf IsNotInContactIds).ToList()
            If chkCreateArch.Checked Then
                If coOwnersUpdated OrElse otherClaims.Count > 0 OrElse newCoOwnerIds.Count > 0 Then
                    claimFilter.Claim.prev_group_id = claimFilter.Claim.claim_group_id
                End If
                claimFilter.Claim.claim_group_id = newGroupId
                For Each newCoOwnerId As Guid In newCoOwnerIds
                    EnsureRegistryEntry(newCoOwnerId, True, newGroupId, claimFilter.Claim.prev_group_id)
                Next
                For Each otherClaim As CreditorRegistryDS.CreditorClaimRow In otherClaims
                    Dim archiveData As New CreditorRegistryDS()
                    archiveData.CreditorClaim.ImportRow(otherClaim)
                    Dim archiveClaim As CreditorRegistryDS.CreditorClaimRow = archiveData.CreditorClaim(0)
                    Dim originalArchiveData As New CreditorRegistryDS()
                    originalArchiveData.CreditorClaim.ImportRow(otherClaim)
                    EnsureCreditorRegistry(archiveClaim, otherClaim._contact_id, buildingId, archiveData)
                    DBCommon.SetDbValue(archiveClaim, "note", txtNote.Text, DBCommon.DBTypeEnum.String)
                    archiveClaim.is_archive = True
                    CreditorClaimBO.UpdateForCoOwners(archiveClaim, originalArchiveData.CreditorClaim(0), False, archiveData, Nothing, True)
                Next
            Else
                For Each newCoOwnerId As Guid In newCoOwnerIds
                    EnsureRegistryEntry(newCoOwnerId, False, Guid.Empty, Guid.Empty)
                Next
                For Each otherClaim As CreditorRegistryDS.CreditorClaimRow In otherClaims
                    DeleteCoOwnerRow(otherClaim)
                Next
            End If
        End If
        ' With no co-owners listed, the group link is cleared so the claim is saved on its own.
        If lstCoOwners.Items.Count = 0 Then
            _registryData.CreditorClaim(0)("claim_group_id") = DBNull.Value
        End If
        Dim canEdit As Boolean = CanEditClaim()
        ' A move is detected by comparing the current building with the one the form was opened
        ' with.
        Dim moveToOtherBuilding As Boolean = Not IsNew AndAlso GetBuildingId() <> _buildingKeyId
        If IsNew Then
            CreditorClaimBO.Create(_registryData, "", Nothing)
            ' Storing the new id means a second save in the same form updates instead of creating
            ' again, unless _isCoOwnersChanged is set.
            _claimId = claimFilter.Claim.claim_id
            If cbInclude.Checked AndAlso _originalDataSet.CreditorRegistry.Count > 0 Then
                CreditorRegistryBO.Update(_registryData.CreditorRegistry(0), _originalDataSet.CreditorRegistry(0), False, _registryData)
            End If
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.CreateCreditorClaim, Nothing)
        ElseIf hasGroup Then
            CreditorClaimBO.UpdateForCoOwners(claimFilter.Claim, _originalDataSet.CreditorClaim(0), chkCreateArch.Checked, _registryData, Nothing, True)
        Else
            CreditorClaimBO.Update(claimFilter.Claim, _originalDataSet.CreditorClaim(0), chkCreateArch.Checked, _registryData, Nothing, True)
            ' For an included claim without a group, the registry row is made its own root before
            ' it is updated.
            If cbInclude.Checked AndAlso _originalDataSet.CreditorRegistry.Count > 0 Then
                Dim registryRow As CreditorRegistryDS.CreditorRegistryRow = _registryData.CreditorRegistry(0)
                registryRow.root_id = registryRow.registry_id
                CreditorRegistryBO.Update(registryRow, _originalDataSet.CreditorRegistry(0), False, _registryData)
            End If
        End If
        If canEdit Then
            SaveBuildingTotals(moveToOtherBuilding)
        End If
        ' The action log is written only when logging is enabled and MaxDebtors is 0.
        If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
            UpdateLogEntry(claimFilter.Claim)
        End If
    End Sub

    ''' <summary>
    ''' Appends the building name to the action text. For a creation, it builds a description with
    ''' the creditor, building, inclusion date and formatted sum, and sets _isReadOnly. The log is
    ''' written only while _isReadOnly is true, so an edit is logged only if that flag is already
    ''' set.
    ''' </summary>
    Private Sub UpdateLogEntry(ByVal claim As CreditorRegistryDS.CreditorClaimRow)
        _excludeReasonText2 &= "Требование по """ & linkBuilding.ComboBox.Text & """"
        If _excludeReasonText2.Contains("Создана запись ") Then
            _logDescription = String.Format("Требование кредитора {0}, объект строительства ""{1}"", дата включения: {2}, размер: {3}", linkCreditor.txtText.Text, linkBuilding.ComboBox.Text, txtDateIncludeReason.Text, Util.FormatCurrency(claim.building_sum))
            _isReadOnly = True
        End If
        If _isReadOnly Then
            Dim logs As New LogsController()
            logs.AddLogsToRow(claim, _excludeReasonText2, _logDescription, WorkspaceState.CurrentUser.Id, _managerProcedureId, False, True)
            logs.SaveLogsToDB(Nothing)
        End If
    End Sub
End Class
End Namespace
