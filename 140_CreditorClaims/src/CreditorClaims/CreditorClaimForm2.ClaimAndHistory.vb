' Loads a creditor claim into the form, validates what the user enters, and saves a new claim
' together with the creditor's registry entry for a building. It also shows the claim's change
' history in a grid that can be sorted from a menu. LoadClaim fills _registryData and, for
' archived or non-root claims, the _lastChangeDate, _isValidated and exclusion text fields.
' PopulateFields then reads all of these, so LoadClaim must run before it. EnsureRegistryEntry
' finds or builds the registry row and passes it to CreateClaimRow, which saves through
' CreditorClaimBO.Create. LoadHistory fills the group data that LoadCoOwners later reads.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CS.BuildingDeveloper.Premise
Imports OBVEVO.UIBase.Lookup

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits Form

    ''' <summary>
    ''' Finds the creditor's registry row for the current building under _managerProcedureId, or
    ''' builds one if there is none, and then adds the claim through CreateClaimRow. Omitted Guid
    ''' arguments arrive as Guid.Empty. CreateClaimRow only uses them when efrsbSetting is True.
    ''' </summary>
    Private Sub EnsureRegistryEntry(ByVal contactId As Guid,
                                    ByVal efrsbSetting As Boolean,
                                    Optional ByVal newClaimId As Guid = Nothing,
                                    Optional ByVal oldRegistryId As Guid = Nothing)

        Dim buildingId As Guid = GetBuildingId()
        Dim creditorRDS As New CreditorRegistryDS

        ' If several registry rows come back, only the first one is used as the claim's
        ' registry_id.
        CreditorRegistryBO.GetByCreditorForBuildings(_managerProcedureId, contactId, buildingId, creditorRDS, False, Nothing)

        'Если кредитора нет в реестре
        If creditorRDS.CreditorRegistry.Count = 0 Then

            Dim crRow As CreditorRegistryDS.CreditorRegistryRow
            crRow = CreditorRegistryBO.NewCreditorRegistryRow(creditorRDS)
            ' creditor_no is the next free number for this contact and building.
            crRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumberForBuilding(_managerProcedureId, contactId, buildingId, Nothing)
            If cbInclude.Checked Then
                ' Only included claims get a line number, taken from the sequence for this queue
                ' (_creditorType) and part (_excludeStatus). Otherwise number_line keeps whatever
                ' NewCreditorRegistryRow gave it.
                crRow.number_line = CreditorRegistryBO.GetNextNumberLine(_managerProcedureId, _creditorType, _excludeStatus, buildingId, Nothing)
            End If
            ' The date text from the form is converted into a Date value in the row through
            ' DBCommon.
            DBCommon.SetDbValue(crRow, "date_in", txtDateIn.Text, DBCommon.DBTypeEnum.Date)
            crRow.contact_id = contactId
            crRow.queue = _creditorType
            crRow.part = _excludeStatus

            crRow.manproc_id = _managerProcedureId
            crRow.building_id = buildingId

            ' The new registry row is only added to creditorRDS here. This method saves nothing
            ' itself; the same dataset, holding this row, goes on to CreateClaimRow.
            creditorRDS.CreditorRegistry.AddCreditorRegistryRow(crRow)

            CreateClaimRow(creditorRDS, contactId, crRow.registry_id, efrsbSetting, newClaimId, oldRegistryId)
        Else
            'кредитор в реестре есть
            CreateClaimRow(creditorRDS, contactId, creditorRDS.CreditorRegistry(0).registry_id, efrsbSetting, newClaimId, oldRegistryId)
        End If

    End Sub

    ''' <summary>
    ''' Adds one claim row to creditorRDS, fills it from the form and saves the dataset. Errors are
    ''' not rethrown: the form stays open with DialogResult None and an error box, so the caller
    ''' cannot tell that the save failed.
    ''' </summary>
    Private Sub CreateClaimRow(ByVal creditorRDS As CreditorRegistryDS,
                               ByVal contactId As Guid,
                               ByVal creditorRegistryId As Guid,
                               ByVal efrsbSetting As Boolean,
                               ByVal newClaimId As Guid,
                               ByVal oldGroupId As Guid)
        Try

            Dim claimRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(creditorRDS)
            creditorRDS.CreditorClaim.AddCreditorClaimRow(claimRow)
            claimRow.registry_id = creditorRegistryId
            ' The new claim joins the group of the claim this form holds (_registryData's first
            ' claim). With efrsbSetting, this value is replaced further down.
            claimRow.claim_group_id = _registryData.CreditorClaim(0).claim_group_id

            claimRow._contact_id = contactId

            ' Builds the stored reason text. If _arbitrationCourtMatch is set, each "АС " in the
            ' trimmed reason is replaced by it. If the date field validates, " от " and that date
            ' are appended. PopulateFields splits this "от dd.mm.yyyy" suffix off again when
            ' loading.
            Dim reason As String = IIf(Not String.IsNullOrEmpty(_arbitrationCourtMatch), cbReason.Text.Trim.Replace("АС ", _arbitrationCourtMatch), cbReason.Text).ToString() +
                IIf(txtDateIncludeReason.ValidateText() IsNot Nothing, " от " + txtDateIncludeReason.Text, String.Empty).ToString()

            FillClaimRow(claimRow, False, reason, True)

            ' This runs after FillClaimRow, so the group ids passed in win over anything
            ' FillClaimRow set.
            If efrsbSetting Then
                claimRow.claim_group_id = newClaimId
                claimRow.prev_group_id = oldGroupId
            End If

            ' The note is cleared after FillClaimRow, so a claim created here is always saved with
            ' an empty note.
            claimRow.note = String.Empty
            CreditorClaimBO.Create(creditorRDS, "", Nothing)
        Catch ex As Exception
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the id in column 0 of the grid's current row, or Guid.Empty when no row is current.
    ''' isGroupRoot is True when column 0 equals column 8, and it is left untouched in the empty
    ''' case. The column positions are fixed here, so reordering the grid's source columns changes
    ''' the result.
    ''' </summary>
    Private Function GetSelectedClaimId(ByVal grid As DataGrid, ByRef isGroupRoot As Boolean) As Guid

        Dim bm As BindingManagerBase = Me.BindingContext(grid.DataSource)
        Dim i As Integer = grid.CurrentRowIndex

        If i >= 0 Then
            ' Moves the binding manager to the grid's row so that Current returns that row's view.
            bm.Position = i
            Dim drv As DataRowView = CType(bm.Current, DataRowView)
            isGroupRoot = CType(drv.Item(0), Guid) = CType(drv.Item(8), Guid)
            Return CType(drv.Item(0), Guid)
        Else
            Return Guid.Empty
        End If

    End Function

    ''' <summary>
    ''' Puts the form's claim into _registryData as row 0. For a new claim this is a fresh row;
    ''' otherwise it is loaded from the database. It also sets the tabs, the archive controls, the
    ''' title and, for archived or non-root claims, the comparison state.
    ''' </summary>
    Private Sub LoadClaim()
        Dim crr As CreditorRegistryDS.CreditorClaimRow = Nothing

        If IsNew Then
            crr = CreditorClaimBO.NewCreditorClaimRow(_registryData)

            ' When co-owners change, the new claim copies the building fields, queue, part,
            ' building and contact from the existing claim _claimId and its registry row.
            If _isCoOwnersChanged Then
                Dim ds As New CreditorRegistryDS
                CreditorClaimBO.GetById(_claimId, ds, Nothing)

                Dim CRow As CreditorRegistryDS.CreditorClaimRow
                CRow = ds.CreditorClaim(0)

                CreditorClaimBO.CloneBuildingClaimFieldValue(CRow, crr)
                _creditorType = crr._queue
                _excludeStatus = crr._part

                CreditorRegistryBO.GetById(CRow.registry_id, ds, Nothing)

                Dim crRow As CreditorRegistryDS.CreditorRegistryRow
                crRow = ds.CreditorRegistry(0)
                crr.building_id = crRow.building_id
                _contactId = crRow.contact_id
            Else
                crr.date_in = DateTime.Now
                crr.include = True
            End If


            ' The new row must be in _registryData, because PopulateFields and CreateClaimRow read
            ' CreditorClaim(0).
            _registryData.CreditorClaim.AddCreditorClaimRow(crr)

            ' Without a known contact, the tabs are rebuilt with only the creditor, general and
            ' comment pages, so the creditor can be created first.
            If _contactId = Guid.Empty Then
                tabMain.Controls.Clear()
                tabMain.Controls.Add(tbpCreditor)
                tabMain.Controls.Add(tbpGeneral)
                tabMain.Controls.Add(tbpComment)

                tbpCreditor.TabIndex = 0
                tbpCreditor.Text = "Создание кредитора"

                tbpGeneral.TabIndex = 1
            End If

            chkCreateArch.Visible = False
            chkCreateArch.Checked = False
            txtComment.Text = String.Empty
            grpArch.Visible = False
            grpExclude.Visible = False
        Else
            ' The claim is loaded twice, into _originalDataSet and _registryData, giving two
            ' separate datasets.
            CreditorClaimBO.GetById(_claimId, _originalDataSet, Nothing)
            CreditorClaimBO.GetById(_claimId, _registryData, Nothing)
            crr = _registryData.CreditorClaim(0)
            _creditorType = crr._queue
            _excludeStatus = crr._part

            ' Making an archive copy is offered only for a root claim that is included and not
            ' archived.
            chkCreateArch.Visible = (crr.claim_id = crr.root_id AndAlso crr.include AndAlso Not crr.is_archive)
            linkCreditor.Enabled = chkCreateArch.Visible AndAlso Not _isCommentChanged
        End If
        If IsNew Then
            Me.Text = "Новое требование"
        Else
            Dim bm As BuildingDS.BuildingRow
            bm = BuildingBO.GetByRegistry(crr.registry_id)
            If bm IsNot Nothing Then Me.Text = "Требование по: " + bm.name
        End If


        If Not IsNew Then
            ' Archived or non-root claims are marked _isDirty and take their exclusion state from
            ' another row. For an archived grouped claim, that row is the claim whose
            ' prev_group_id is this group. Otherwise it is the root claim.
            If (crr.root_id <> crr.claim_id OrElse crr.is_archive) Then
                _isDirty = True
                If (crr.is_archive AndAlso Not crr.Isclaim_group_idNull()) Then
                    ' _isLoading is set only on this path. PopulateFields uses it to keep the
                    ' co-owners tab.
                    _isLoading = True
                    LoadPreviousGroupState(crr.claim_group_id)
                Else
                    LoadRootClaimState(crr.root_id)
                End If

                Me.Text = String.Concat(Me.Text, " (архивная запись — отметка о внесении изменений)")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads date_in and the exclusion fields of the root claim into form fields. A null date_in
    ''' gives Date.MaxValue, which means the date-limit check in ValidateClaimForm can never fail.
    ''' </summary>
    Private Sub LoadRootClaimState(claimId As System.Guid)
        Dim creditorRDS As New CreditorRegistryDS
        CreditorClaimBO.GetById(claimId, creditorRDS, Nothing)
        Dim crRow As CreditorRegistryDS.CreditorClaimRow
        crRow = creditorRDS.CreditorClaim(0)

        If crRow.Isdate_inNull() Then
            _lastChangeDate = Date.MaxValue
        Else
            _lastChangeDate = crRow.date_in
        End If

        ' _isValidated is True when the root claim has an exclusion date. PopulateFields copies it
        ' into cbExclude.
        _isValidated = Not (crRow.Isexclude_dateNull())
        _claimNoText2 = DBCommon.StringDBValue(crRow, "exclude_date", DBCommon.DBTypeEnum.Date)
        _claimProcedureText = DBCommon.StringDBValue(crRow, "exclude_reason", DBCommon.DBTypeEnum.String)

    End Sub

    ''' <summary>
    ''' Same as LoadRootClaimState, but the row is the first claim in the procedure whose previous
    ''' group is groupId.
    ''' </summary>
    Private Sub LoadPreviousGroupState(groupId As System.Guid)
        Dim crr As CreditorRegistryDS.CreditorClaimRow
        crr = CreditorClaimBO.GetByPrevGroupId(_managerProcedureId, groupId, Nothing).CreditorClaim(0)

        If crr.Isdate_inNull() Then
            _lastChangeDate = Date.MaxValue
        Else
            _lastChangeDate = crr.date_in
        End If

        _isValidated = Not (crr.Isexclude_dateNull())
        _claimNoText2 = DBCommon.StringDBValue(crr, "exclude_date", DBCommon.DBTypeEnum.Date)
        _claimProcedureText = DBCommon.StringDBValue(crr, "exclude_reason", DBCommon.DBTypeEnum.String)
    End Sub

    ''' <summary>
    ''' Copies _registryData's first claim into the controls. It relies on LoadClaim having run, and
    ''' on the fields LoadRootClaimState or LoadPreviousGroupState set when _isDirty is True.
    ''' </summary>
    Private Sub PopulateFields()
        ' History is hidden for new, co-owner-change and dirty claims. The co-owners tab stays
        ' only when _isLoading was set for an archived grouped claim.
        If IsNew OrElse _isCoOwnersChanged OrElse _isDirty Then
            tabMain.TabPages.Remove(tbpHistory)
            If Not _isLoading Then
                tabMain.TabPages.Remove(tbpCoOwners)
            End If
        End If

        Dim crRow As CreditorRegistryDS.CreditorClaimRow = _registryData.CreditorClaim(0)

        If IsNew AndAlso _contactId = Guid.Empty Then
            tabMain.SelectedTab = tbpCreditor
        Else
            tabMain.SelectedTab = tbpGeneral
        End If

        If _isBuildingChanged Then
            tabMain.TabPages.Remove(tbpCreditor)
        End If

        OnCreateArchiveChanged(Nothing, Nothing)

        If chkCreateArch.Visible Then
            AddHandler txtDateIn.TextChanged, AddressOf UpdateNoteText
        End If

        With _registryData.CreditorClaim
            Dim settings As New LookupSettings("Выбор кредитора", LSuiteFilters.CC, TypeLookup.Lookup)


            linkCreditor.Init(settings, True)

            pvCreditor.Visible = False
            ' Always True after this method, so linkCreditor is shown at the end and
            ' ValidateClaimForm always checks the creditor name.
            _isReasonChanged = True

            linkCreditor.Init(New LookupSettings("Выбор кредитора", LSuiteFilters.CC, TypeLookup.Lookup), True)
            linkBuilding.Init(LFilters.Building, True, String.Empty, New String() {}, False, -1)
            Dim strIncludeReason As String
            If (IsNew) Then
                pvCreditor.Visible = True

                If (_isCoOwnersChanged) Then
                    Dim buildingRow As BuildingDS.BuildingRow = BuildingBO.GetById(.Item(0).building_id).Building(0)
                    If (Not buildingRow Is Nothing) Then
                        _buildingKeyId = buildingRow.building_id
                        linkBuilding.SetValue(buildingRow.name, buildingRow.building_id)
                    End If
                    txtBuildingSum.Text = Util.FormatCurrency(crRow.building_sum)
                    txtBuildingRest.Text = Util.FormatCurrency(crRow.building_rest)
                    ' The premise info is read from JSON only when the stored text is not empty.
                    ' Otherwise the control keeps its current PremiseFormInfo, and only
                    ' Formulation is set.
                    If (Not crRow.Isbuilding_premise_infoNull() AndAlso Not String.IsNullOrEmpty(crRow.building_premise_info)) Then
                        lnkPremiseProps.PremiseFormInfo = JsonConvert.DeserializeObject(Of PremiseFormInfo)(crRow.building_premise_info)
                    End If

                    lnkPremiseProps.PremiseFormInfo.Formulation = DBCommon.StringDBValue(crRow, "building_info", DBCommon.DBTypeEnum.String)
                End If
                UpdateClaimNo()
                UpdateNumberLine()

                If _contactId <> Guid.Empty Then
                    Dim contactRow As ContactDS.ContactRow = ContactBO.GetById(_contactId, Nothing).Contact(0)
                    If Not IsNothing(contactRow) Then
                        ' The short name is shown when there is one, else the full name. Tag keeps
                        ' the contact id.
                        If (contactRow.IsshortnameNull()) OrElse String.IsNullOrEmpty(contactRow.shortname) Then
                            linkCreditor.txtText.Text = contactRow.ContactFullName
                        Else
                            linkCreditor.txtText.Text = contactRow.shortname
                        End If
                        linkCreditor.Tag = _contactId
                    End If
                End If

            Else
                ' For an existing claim, the creditor comes from the joined _name and _contact_id
                ' fields of the loaded row.
                linkCreditor.txtText.Text = .Item(0)._name
                linkCreditor.Tag = .Item(0)._contact_id
                txtClaimNo.Text = DBCommon.StringDBValue(crRow, "claim_no", DBCommon.DBTypeEnum.Number)
                txtCreditor_no.Text = DBCommon.StringDBValue(.Item(0), "_creditor_no", DBCommon.DBTypeEnum.String)

                If Not .Item(0).Isnumber_lineNull() Then
                    txtNumberLine.Text = .Item(0).number_line.ToString
                End If

                Dim buildingRow As BuildingDS.BuildingRow
                buildingRow = BuildingBO.GetByRegistry(.Item(0).registry_id)
                If Not buildingRow Is Nothing Then
                    _buildingKeyId = buildingRow.building_id
                    linkBuilding.SetValue(buildingRow.name, buildingRow.building_id)
                End If

                txtBuildingSum.Text = Util.FormatCurrency(crRow.building_sum)
                txtBuildingRest.Text = Util.FormatCurrency(crRow.building_rest)
                If (Not crRow.Isbuilding_premise_infoNull() AndAlso Not String.IsNullOrEmpty(crRow.building_premise_info)) Then
                    lnkPremiseProps.PremiseFormInfo = JsonConvert.DeserializeObject(Of PremiseFormInfo)(crRow.building_premise_info)
                End If
                lnkPremiseProps.PremiseFormInfo.Formulation = DBCommon.StringDBValue(crRow, "building_info", DBCommon.DBTypeEnum.String)

            End If
            cbInclude.Checked = DBCommon.BoolDBValue(crRow, "include")
            txtDateIn.Text = DBCommon.StringDBValue(crRow, "date_in", DBCommon.DBTypeEnum.Date)
            _dateInText2 = linkBuilding.ComboBox.Text

            strIncludeReason = DBCommon.StringDBValue(crRow, "reason", DBCommon.DBTypeEnum.String)
            If Not String.IsNullOrEmpty(strIncludeReason) Then strIncludeReason = NormalizeCourtName(strIncludeReason)

            ' The reason is split into text and date. For "X от dd.mm.yyyy", cbReason gets "X" and
            ' txtDateIncludeReason gets the date. Replace removes every such "от" date, while
            ' regexpd takes the first date it finds anywhere in the text.
            Dim regexp As New Regex("от\s\d\d\.\d\d\.\d\d\d\d")
            Dim regexpd As New Regex("\d\d\.\d\d\.\d\d\d\d")

            If (regexp.Match(strIncludeReason).Success) Then
                txtDateIncludeReason.Text = regexpd.Match(strIncludeReason).Value.ToString
                cbReason.Text = regexp.Replace(strIncludeReason, "").Trim
            Else
                cbReason.Text = strIncludeReason
            End If

            txtClaim.Text = DBCommon.StringDBValue(crRow, "claim", DBCommon.DBTypeEnum.String)
            txtNote.Text = DBCommon.StringDBValue(crRow, "note", DBCommon.DBTypeEnum.String)
            txtComment.Text = DBCommon.StringDBValue(crRow, "comment", DBCommon.DBTypeEnum.String)
            ' Include and exclude can be edited only for new claims and for root claims that are
            ' not archived.
            cbInclude.Enabled = IsNew OrElse (crRow.claim_id = crRow.root_id AndAlso Not crRow.is_archive)
            cbExclude.Enabled = cbInclude.Enabled
            txtExcludeDate.Enabled = cbInclude.Enabled

            ' The handlers are called directly so that the dependent controls follow the checkbox
            ' states set above.
            OnIncludeCheckChanged(Me, EventArgs.Empty)
            OnExcludeCheckChanged(Me, EventArgs.Empty)
            ' Dirty claims show the exclusion state loaded from the root or successor row, not
            ' from this row.
            If _isDirty Then
                cbExclude.Checked = _isValidated
                txtExcludeDate.Text = _claimNoText2
                txtExcludeReason.Text = _claimProcedureText
            Else

                cbExclude.Checked = Not .Item(0).Isexclude_dateNull
                If cbExclude.Checked Then
                    txtExcludeDate.Text = DBCommon.StringDBValue(crRow, "exclude_date", DBCommon.DBTypeEnum.Date)
                    txtExcludeReason.Text = DBCommon.StringDBValue(crRow, "exclude_reason", DBCommon.DBTypeEnum.String)
                End If
            End If

        End With

        cbInclude.Enabled = IsNew OrElse (crRow.claim_id = crRow.root_id AndAlso Not crRow.is_archive)

        linkCreditor.Visible = _isReasonChanged


        ' When the building changes, the form is read-only, and the creditor tab was removed
        ' above.
        If _isBuildingChanged Then SetReadOnlyMode()
    End Sub


    ''' <summary>
    ''' Stops all editing: it disables or locks the inputs, hides the date pickers, links and
    ''' toolbar, and removes the co-owners tab. Only PopulateFields calls it, when
    ''' _isBuildingChanged is True.
    ''' </summary>
    Private Sub SetReadOnlyMode()

        linkBuilding.Enabled = False
        linkCreditor.Enabled = False
        txtClaimNo.ReadOnly = True
        txtNumberLine.ReadOnly = True
        txtNumberLineNext.ReadOnly = True

        txtBuildingSum.ReadOnly = True
        txtBuildingRest.ReadOnly = True
        txtClaim.ReadOnly = True
        cbInclude.Enabled = False

        txtDateIn.ReadOnly = True
        cbReason.Enabled = False
        txtDateIncludeReason.ReadOnly = True
        dtpDateIn.Visible = False
        dateIncludeReason.Visible = False

        chkCreateArch.Enabled = False

        txtNote.ReadOnly = True

        cbExclude.Enabled = False
        txtExcludeDate.ReadOnly = True
        txtExcludeReason.ReadOnly = True

        DatePicker3.Visible = False

        EfrsbMsgLink.Visible = False
        linkEditContact.Visible = False

        ctlToolBar.Enabled = False

        ctlHistoryGrid.Enabled = False

        txtComment.ReadOnly = True
        tabMain.TabPages.Remove(tbpCoOwners)
    End Sub


    ''' <summary>
    ''' Checks the form through one ValidationContext and returns its combined result. Inclusion
    ''' fields are required only for included claims, and exclusion fields only when the claim is
    ''' also excluded. MarkValid clears earlier error marks on fields that are skipped.
    ''' </summary>
    Private Function ValidateClaimForm() As Boolean

        Dim vc As New ValidationContext(tipValidation)

        If (_isReasonChanged) Then
            Me.pvCreditor.ControlValidate(vc.ValidateRequired(linkCreditor.txtText, -1, False))
        End If

        vc.ValidateRequired(linkBuilding.ComboBox, -1, False)
        If (cbInclude.Checked) Then
            vc.ValidateRequired(txtClaimNo, -1, False)
            vc.ValidateRequired(txtDateIn)
            vc.ValidateRequired(cbReason, -1, False)
            vc.ValidateDate(txtDateIncludeReason, False)

            ' For a dirty claim whose root or successor has no exclusion date, date_in may not be
            ' later than that row's date_in (_lastChangeDate).
            If (_isDirty AndAlso Not _isValidated) Then
                vc.ValidateDateMax(txtDateIn, _lastChangeDate, $"Дата внесения в реестр не может быть больше даты внесения в реестр итогового требования ({_lastChangeDate.ToShortDateString}).")
            End If

            If (cbExclude.Checked) Then
                vc.ValidateRequired(txtExcludeDate)
                vc.ValidateDate(txtExcludeDate, False)
                vc.ValidateRequired(txtExcludeReason, -1, False)
            Else
                vc.MarkValid(txtExcludeDate)
                vc.MarkValid(txtExcludeReason)
            End If

        Else
            vc.MarkValid(txtClaimNo)
            vc.MarkValid(txtDateIn)
            vc.MarkValid(cbReason)
            vc.MarkValid(txtDateIncludeReason)
            vc.MarkValid(txtExcludeDate)
            vc.MarkValid(txtExcludeReason)
        End If
        vc.ValidateInteger(txtClaimNo, Integer.MinValue, Integer.MaxValue)
        vc.ValidateDate(txtDateIn, False)
        vc.ValidateRequired(txtBuildingSum, -1, False)
        ' Both sums are required and must lie between 0 and 1.0E+14.
        vc.ValidateCurrency(txtBuildingSum, 0, 1.0E+14)
        vc.ValidateRequired(txtBuildingRest, -1, False)
        vc.ValidateCurrency(txtBuildingRest, 0, 1.0E+14)
        ' The next line number is checked only when an archive copy will be created.
        If chkCreateArch.Checked Then vc.ValidateInteger(txtNumberLineNext, Integer.MinValue, Integer.MaxValue)

        Return vc.Validated
    End Function


    Private Sub RefreshHistory()
        LoadHistory()
    End Sub

    Private Sub LoadHistory()
        ' History is loaded only when _creditorType is non-zero.
        If _creditorType = 0 Then Return
        ' The history table is cleared first, because GetListByClaimID adds rows to _registryData.
        _registryData.CreditorClaimHistory.Clear()
        Dim crr As CreditorRegistryDS.CreditorClaimRow
        crr = _registryData.CreditorClaim(0)
        If crr.Isclaim_group_idNull() Then
            CreditorClaimHistoryBO.GetListByClaimID(_claimId, Date.MaxValue, _registryData, Nothing)
        Else
            ' _groupRegistryData is filled only here, and LoadCoOwners reads it for grouped
            ' claims. For those claims this must run first, and with _creditorType = 0 it is never
            ' filled.
            _groupRegistryData = CreditorClaimBO.GetByClaimGroupId(crr.claim_group_id, Nothing)
            ' The history of each claim in the group is appended to the same table, so the grid
            ' shows the whole group.
            For Each cc As CreditorRegistryDS.CreditorClaimRow In _groupRegistryData.CreditorClaim
                CreditorClaimHistoryBO.GetListByClaimID(cc.claim_id, Date.MaxValue, _registryData, Nothing)
            Next
        End If

        ctlHistoryGrid.DataSource = _registryData.CreditorClaimHistory
        Hashing()
    End Sub

    ''' <summary>
    ''' Lists the other claims in the claim's group as co-owners, with their contact ids in
    ''' _coOwnerIds at the same index as lstCoOwners.Items. The claim is reloaded from the database
    ''' to read its current group id.
    ''' </summary>
    Private Sub LoadCoOwners()
        lblMainCreditorName.Text = (_registryData.CreditorClaim(0)._name + " - ")
        lstCoOwners.Items.Clear()
        _coOwnerIds.Clear()
        If _claimId <> Guid.Empty Then
            Dim crr As CreditorRegistryDS.CreditorClaimRow
            Dim crrds As New CreditorRegistryDS
            CreditorClaimBO.GetById(_claimId, crrds, Nothing)
            crr = crrds.CreditorClaim(0)

            If Not crr.Isclaim_group_idNull Then
                For Each cc As CreditorRegistryDS.CreditorClaimRow In _groupRegistryData.CreditorClaim
                    If cc.claim_id <> crr.claim_id Then
                        lstCoOwners.Items.Add(cc._name)
                        _coOwnerIds.Add(cc._contact_id)
                    End If
                Next
                If lstCoOwners.Items.Count > 0 Then lstCoOwners.SelectedIndex = 0
            End If
        End If
        ' _existingCoOwnerIds is appended to here and never cleared, so each call adds the current
        ' ids again.
        _existingCoOwnerIds.AddRange(_coOwnerIds)
    End Sub

    ''' <summary>
    ''' Adds one radio-style menu item for each visible column (width greater than 0), captioned
    ''' with the column header. ClickEvent is attached to each item.
    ''' </summary>
    Private Sub BuildSortMenu(ByVal g As DataGrid, ByVal menu As ContextMenu, ByVal ClickEvent As EventHandler)
        Dim ts As DataGridTableStyle = g.TableStyles(0)
        If ts Is Nothing Then Return
        menu.MenuItems.Clear()
        For Each cs As DataGridColumnStyle In ts.GridColumnStyles
            If cs.Width > 0 Then
                Dim i As New MenuItem(cs.HeaderText)
                i.RadioCheck = True
                AddHandler i.Click, ClickEvent
                menu.MenuItems.Add(i)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Each time the popup opens, the check marks are refreshed to show the grid's current sort.
    ''' Errors are logged, not shown.
    ''' </summary>
    Private Sub HandleSortMenuRebuild(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
        Try
            UpdateSortMenuChecks(mnuSortPopup, ctlHistoryGrid)
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub


    ''' <summary>
    ''' The clicked item's caption is a column header text, which SortHistoryByColumn maps back to a
    ''' column.
    ''' </summary>
    Private Sub HandleSortMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            SortHistoryByColumn(ctlHistoryGrid, CType(sender, MenuItem).Text)
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sorts by the first column whose header equals title. Nothing happens if no header matches.
    ''' </summary>
    Private Sub SortHistoryByColumn(ByVal g As SingleClickDataGrid, ByVal title As String)
        Dim ts As DataGridTableStyle = g.TableStyles(0)
        For Each cs As DataGridColumnStyle In ts.GridColumnStyles
            If cs.HeaderText = title Then
                ApplySort(g.DataSource, cs.MappingName, True)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switches the grid's bound DataView between ascending and descending. For a column "amount",
    ''' the first click sets "amount" and the second sets "[amount] DESC". A third click sees a
    ''' string other than "amount" and goes back to ascending.
    ''' </summary>
    Private Sub ApplySort(ByVal dt As DataTable, ByVal sortAttribut As String, Optional descendingOnRepeat As Boolean = True)
        Dim dv As DataView = CType(BindingContext(dt), CurrencyManager).List
        If dv.Sort = sortAttribut Then

            If descendingOnRepeat Then
                dv.Sort = String.Format("[{0}] DESC", sortAttribut)
            End If

        Else
            dv.Sort = sortAttribut
        End If
    End Sub


    ''' <summary>
    ''' Checks the menu item whose caption is the header of the sorted column and unchecks the
    ''' others. If no column matches the sort string, for example when there is no sort, the marks
    ''' are left as they were.
    ''' </summary>
    Private Sub UpdateSortMenuChecks(ByVal menu As ContextMenu,
                                     ByVal g As DataGrid)
        Dim columnName As String

        Dim dv As DataView = CType(BindingContext(g.DataSource), CurrencyManager).List
        columnName = dv.Sort
        ' Turns "[amount] DESC" into "amount": Substring(1, IndexOf("]") - 1) takes the text
        ' between the brackets.
        If columnName.StartsWith("[") Then
            columnName = columnName.Substring(1, columnName.IndexOf("]"c) - 1)
        End If

        Dim ts As DataGridTableStyle = g.TableStyles(0)
        If Not ts Is Nothing Then
            For Each cs As DataGridColumnStyle In ts.GridColumnStyles
                If cs.MappingName = columnName Then
                    For Each mitem As MenuItem In menu.MenuItems
                        mitem.Checked = (mitem.Text = cs.HeaderText)
                    Next
                    Exit Sub
                End If

            Next
        End If
    End Sub
End Class
End Namespace
