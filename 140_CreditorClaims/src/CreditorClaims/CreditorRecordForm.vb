' Edits one creditor registry record tied to a building, can save the edit as a new archive entry,
' and lists the record's claims in a sortable grid. On load the record is fetched twice: m_DS is
' the copy the form edits and m_DSord stays as loaded. Both are then handed to
' CreditorRegistryBO.Update when OK is pressed. Any text change reruns isValidForm to enable or
' disable OK, and the archive check box swaps the number-line fields and the entry date. Grid
' clicks update m_ClaimSel, which CanCommand reads to enable toolbar buttons and to allow opening
' a claim's properties.
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Domain
Imports log4net
Imports System.Text.RegularExpressions

Namespace CreditorClaims
Public Class CreditorRecordForm

    ''' <summary>
    ''' Builds the designer controls, rebinds the toolbar images and reports the screen to Google
    ''' Analytics under the form caption as it is at this point, before FillFormMain may add the
    ''' archive suffix.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Clearing the list first makes the next assignment a real change even if ilsCommands was
        ' already assigned.
        ctlClaimToolBar.ImageList = Nothing
        ctlClaimToolBar.ImageList = ilsCommands
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    'Инициализация формы редактирования данных о кредиторе-ппн
    Public Sub New(ByVal creditor_id As Guid, ByVal Sream As Byte, ByVal Branch As Byte, Optional ByVal NumberLineBuilding As String = "")
        ' Chains to the parameterless constructor so the controls exist before txtNumberLine is
        ' touched. The Sream and Branch bytes are only used when asking for the next number line.
        Me.New()
        Me.m_CreditorID = creditor_id
        Me.m_Sream = Sream
        Me.m_Branch = Branch
        Me.m_NumberLineBuilding = NumberLineBuilding

        ' This is only a starting state: FillFormMain calls the check-box handler, which sets
        ' ReadOnly to the check box state.
        txtNumberLine.ReadOnly = True
    End Sub

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Receives errors that the event handlers log instead of showing.
    ''' </summary>
    Private Shared log As ILog = log4net.LogManager.GetLogger(GetType(CreditorRecordForm))

#End Region

#Region "Declarations"

    Private m_CreditorID As Guid = Guid.Empty
    Private m_Sream, m_Branch As Byte
    ''' <summary>
    ''' Untouched copy of the record as loaded, passed to Update next to the edited row from m_DS.
    ''' </summary>
    Private m_DSord As CreditorRegistryDS = New CreditorRegistryDS()
    Private m_DS As CreditorRegistryDS = New CreditorRegistryDS()
    ''' <summary>
    ''' Number of selected grid rows, recomputed by EnableButtonToolBar; CanCommand allows ClaimProp
    ''' only when this is exactly 1.
    ''' </summary>
    Private m_ClaimSel As Integer = 0
    ''' <summary>
    ''' True when any claim of the root record has include = True; isValidForm then makes the number
    ''' line required.
    ''' </summary>
    Private m_ExistedClaim As Boolean = False
    ''' <summary>
    ''' True when registry_id differs from root_id, meaning the open record is an archive entry.
    ''' </summary>
    Private m_ExistedArchive As Boolean = False
    ''' <summary>
    ''' Upper limit for the entry date of an archive record; it stays at MaxValue for current
    ''' records, or when the root has no date, so no cap applies.
    ''' </summary>
    Private m_DateTimeMaybeGreatest As Date = Date.MaxValue
    ''' <summary>
    ''' Number line passed in by the caller; it is put back into txtNumberLine on fill and whenever
    ''' the archive box is ticked.
    ''' </summary>
    Private m_NumberLineBuilding As String = String.Empty
    'Группа проекта
    Private m_group As ProjectGroup
#End Region

#Region "Form Event Handlers"

    ''' <summary>
    ''' Order matters: grid styles must exist before data is bound, the sort needs the bound view,
    ''' and InitPopupMenu reads TableStyles(0). If any step fails, the error is shown and the form
    ''' closes.
    ''' </summary>
    Private Sub FormCreditorBuildingProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        Try
            InitGridClaims()
            FillFormDs()
            SortGridHistoryCurrent("SortClaim")

            InitPopupMenu(Me.ctlClaimGrid, mnuSortPopup, AddressOf mnuSortPopup_Click)
            If Common.g_IsEnterprise Then
                ' Loaded only in enterprise mode; btnOK_Click reads m_group only under the same
                ' flag.
                m_group = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(m_DS.CreditorRegistry(0).manproc_id)
            End If

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes whether OK is available after any edit of the checked fields, or when the number
    ''' line's read-only state flips.
    ''' </summary>
    Private Sub txtBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCreditorNo.TextChanged, txtDateIn.TextChanged, txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged, txtNumberLineNext.TextChanged
        Try
            btnOK.Enabled = isValidForm()
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ticking prepares a new archive entry: the date becomes today and the next free number line
    ''' is fetched. Unticking restores the stored date and clears the next number.
    ''' </summary>
    Private Sub chkCreateArch_CheckedChanged(sender As Object, e As EventArgs) Handles chkCreateArch.CheckedChanged
        lblNumberLineNext.Visible = chkCreateArch.Checked
        txtNumberLineNext.Visible = chkCreateArch.Checked

        txtNumberLine.ReadOnly = chkCreateArch.Checked

        Dim dr As CreditorRegistryDS.CreditorRegistryRow = m_DS.CreditorRegistry(0)

        If chkCreateArch.Checked Then
            txtDateIn.Text = Date.Now.ToShortDateString()
            Dim rootId As Guid = Guid.Empty
            ' A record without a building is looked up with Guid.Empty as its root.
            If Not dr.Isbuilding_idNull Then
                rootId = dr.building_id
            End If
            txtNumberLineNext.Text = CreditorRegistryBO.GetNextNumberLine(dr.manproc_id, m_Sream, m_Branch, rootId, Nothing).ToString()
            txtNumberLine.Text = m_NumberLineBuilding.ToString()
        Else
            ' Restores the stored date as text, so unticking throws away a date typed while the
            ' box was ticked.
            txtDateIn.Text = DBCommon.StringDBValue(dr, "date_in", DBCommon.DBTypeEnum.Date)
            txtNumberLineNext.Clear()
        End If
    End Sub

    'Изменение примечания при изменении даты внесения в реестр (при текущей записи)
    Private Sub txtDateIn_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumberLineNext.TextChanged
        ' This handler is also attached to txtDateIn, but only for current records (see
        ' FillFormMain). Date edits are ignored unless the archive box is ticked; changes to the
        ' next number always go through.
        If sender Is txtDateIn AndAlso chkCreateArch.Checked = False Then
            Return
        End If

        Dim strUserInn As String = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(m_DS.CreditorRegistry(0).manproc_id).ManagerProcedure(0).manager_id, True, Nothing, False, Nothing)
        ' Matches text such as "№<digits> от dd.mm.yy" or a four-digit year, then a semicolon, an
        ' optional word and two initials separated by dots.
        Dim strRegExpComment As String = "^№\d+\s*от\s*\d{2}\.\d{2}\.(\d{2}|\d{4});\s*\w*\s*\w\.\w\.$"

        If txtNote.Text.Trim.Length = 0 OrElse Regex.IsMatch(txtNote.Text, strRegExpComment) Then
            Dim iNumberLineNext As Long
            ' Unticking the archive box clears txtNumberLineNext, so this path also clears a
            ' generated note.
            If Not Long.TryParse(txtNumberLineNext.Text, iNumberLineNext) Then
                txtNote.Clear()
                Return
            End If

            Dim dateIn As Date
            If Not Date.TryParse(txtDateIn.Text, dateIn) Then
                txtNote.Clear()
                Return
            End If

            ' For next number 12 the note becomes "№12 от <short date>; ________<manager name>",
            ' which the regex above recognises on later edits.
            txtNote.Text = String.Format("№{0} от {1}; {2}{3}", iNumberLineNext, dateIn.ToShortDateString(), "________", strUserInn)
        End If
    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order: permission, duplicate creditor number, duplicate number
    ''' line, date order. Only then are the fields written to the row and saved. Declining a
    ''' warning, or an error, resets DialogResult to None so the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim creditorRow As CreditorRegistryDS.CreditorRegistryRow

        Try

            If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, m_group, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If

            creditorRow = m_DS.CreditorRegistry(0)

            Dim dt As New CreditorRegistryDS()
            ' Loads every building record of the procedure into a scratch dataset so the duplicate
            ' checks run in memory.
            CreditorRegistryBO.GetListBuildings(creditorRow.manproc_id, dt, Nothing, True, True, False)
            ' A match is another contact in the same building that already uses this creditor
            ' number.
            Dim res() As DataRow = dt.CreditorRegistry.Select(String.Format("creditor_no='{0}' AND contact_id<>'{1}' AND building_id='{2}'", txtCreditorNo.Text, creditorRow.contact_id, creditorRow.building_id))
            If res.Length > 0 Then
                If Not Alert.OkCancel(Me, "В реестре уже существует кредитор с таким номером" & ControlChars.CrLf & "Продолжить создание?") Then
                    Me.DialogResult = DialogResult.None
                    Return
                End If
            End If

            ' The number line is checked only when filled in. The record's own registry_id is
            ' excluded, so keeping its current number does not warn.
            If txtNumberLine.Text.Length > 0 Then
                '16.04.2015 при сохранении архивной записи по кредитору у краткосрочного страх-я проверка давала ошибку
                res = dt.CreditorRegistry.Select(String.Format("number_line='{0}' AND registry_id<>'{1}' AND building_id='{2}'", txtNumberLine.Text, creditorRow.registry_id, creditorRow.building_id))

                If res.Length > 0 Then
                    If Not Alert.OkCancel(Me, "В реестре уже существует кредитор с таким номером записи" & ControlChars.CrLf & "Продолжить создание?") Then
                        Me.DialogResult = DialogResult.None
                        Return
                    End If
                End If
            End If

            ' Date-order checks run only when the date text validates; both are warnings the user
            ' can override.
            If txtDateIn.ValidateText IsNot Nothing Then
                Dim sMsg As String = String.Empty

                ' The previous date depends on whether an archive entry is being created.
                Dim datePrevious As Date = CreditorRegistryBO.GetPrevDate(creditorRow, chkCreateArch.Checked)
                Dim dateNext As Date = CreditorRegistryBO.GetNextDate(creditorRow)

                If datePrevious > CDate(txtDateIn.Text) Then
                    sMsg += "Дата внесения меньше, чем дата внесения предыдущей архивной записи" + ControlChars.CrLf
                End If

                If dateNext < CDate(txtDateIn.Text) Then
                    sMsg += "Дата внесения больше, чем дата внесения следующей записи" + ControlChars.CrLf
                End If

                If sMsg.Length > 0 AndAlso Not Alert.OkCancel(Me, sMsg + "Продолжить создание?") Then
                    Me.DialogResult = DialogResult.None
                    Return
                End If
            End If

            ' txtNumberLineNext is visible only while the archive box is ticked, so an archive
            ' save stores the next number.
            If txtNumberLineNext.Visible Then
                DBCommon.SetDbValue(creditorRow, "number_line", txtNumberLineNext.Text, DBCommon.DBTypeEnum.Integer)
            Else
                DBCommon.SetDbValue(creditorRow, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.Integer)
            End If

            DBCommon.SetDbValue(creditorRow, "creditor_no", txtCreditorNo.Text, DBCommon.DBTypeEnum.Integer)
            ' A date that fails validation is written as an empty value instead of the bad text.
            DBCommon.SetDbValue(creditorRow, "date_in", If(txtDateIn.ValidateText IsNot Nothing, txtDateIn.Text, String.Empty), DBCommon.DBTypeEnum.Date)

            DBCommon.SetDbValue(creditorRow, "name", txtName.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(creditorRow, "requisites", txtRequisites.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(creditorRow, "address", txtAddress.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(creditorRow, "address_post", txtAddressPost.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(creditorRow, "director", txtDirector.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(creditorRow, "account", txtAccount.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(creditorRow, "note", txtNote.Text, DBCommon.DBTypeEnum.String)

            ' Receives the edited row, the row as originally loaded, the archive flag and the
            ' whole edited dataset.
            CreditorRegistryBO.Update(creditorRow, m_DSord.CreditorRegistry(0), chkCreateArch.Checked, m_DS)

        Catch ex As Exception
            Me.DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try

    End Sub

#End Region


#Region "btnSortClaim_ButtonClick"

    Private Sub btnSortClaim_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlClaimToolBar.ButtonClick
        SortGridHistoryCurrent(CStr(e.Button.Tag))
    End Sub
#End Region

#Region "SortGridHistoryCurrent"

    ''' <summary>
    ''' Counts highlighted rows. If none are highlighted but a row is current, it counts as one;
    ''' three highlighted rows give 3, which disables ClaimProp.
    ''' </summary>
    Private Function RowsSelected(ByVal grid As DataGrid) As Integer
        If grid Is Nothing Then Return 0
        Dim rowCount As Integer = Me.BindingContext.Item(grid.DataSource).Count
        Dim retVal As Integer = 0
        For i As Integer = 0 To rowCount - 1
            If grid.IsSelected(i) Then retVal += 1
        Next
        If retVal = 0 AndAlso grid.CurrentRowIndex >= 0 Then retVal = 1
        Return retVal
    End Function

    'Проверка доступности команды
    Private Function CanCommand(ByVal com As String) As Boolean
        Dim openSel As Boolean = m_ClaimSel = 1
        Dim result As Boolean = True
        Select Case com
            Case "ClaimProp"
                result = openSel
        End Select
        Return result
    End Function

    'Вызываем методы только если доступна команда
    Private Sub SortGridHistoryCurrent(ByVal com As String)
        Try
            If Not CanCommand(com) Then Return

            Select Case com
                Case "SortClaim"
                    ' Passing False keeps the first sort ascending by claim_no instead of toggling
                    ' it.
                    SortData(CType(m_DS.CreditorClaim, DataTable), "claim_no", False)
                Case "RefreshClaim"
                    FillFormClaim()
                Case "ClaimProp"
                    ClaimProp()
                Case Else
                    Throw New NotSupportedException("Unknown command")
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        EnableButtonToolBar()
    End Sub

#End Region

#Region "ClaimProp"

    ''' <summary>
    ''' Opens the claim form for the first collected id and reloads the grid only if it returns OK.
    ''' </summary>
    Private Sub ClaimProp()
        Using cfci As New CreditorClaimForm2(SelGridClaims(ctlClaimGrid)(0), m_DS.CreditorRegistry(0).manproc_id, False, True, False)
            If cfci.ShowDialog() = DialogResult.OK Then
                FillFormClaim()
            End If
        End Using
    End Sub

#End Region

#Region "SelGridClaims"

    ''' <summary>
    ''' Collects the first column of each highlighted row and of the current row; those values must
    ''' be Guids or the final conversion throws. Moving bm.Position changes the grid's current row
    ''' as a side effect.
    ''' </summary>
    Private Function SelGridClaims(ByVal grid As DataGrid) As Guid()
        Dim reg As ArrayList = New ArrayList()
        Dim bm As BindingManagerBase = Me.BindingContext(grid.DataSource)
        Dim rowCount As Integer = bm.Count
        Dim ri As Integer = grid.CurrentRowIndex
        For i As Integer = 0 To rowCount - 1
            If grid.IsSelected(i) OrElse ri = i Then
                bm.Position = i
                Dim drv As DataRowView = CType(bm.Current, DataRowView)
                reg.Add(drv(0))
            End If
        Next i
        Return CType(reg.ToArray(GetType(Guid)), Guid())
    End Function

#End Region

#Region "FillForm"

    ''' <summary>
    ''' Loads the record separately into both datasets, so m_DSord is an independent copy. When no
    ''' record is found, the controls and the grid are left empty.
    ''' </summary>
    Private Sub FillFormDs()
        m_DS = New CreditorRegistryDS()
        m_DSord = New CreditorRegistryDS()
        CreditorRegistryBO.GetByIdBuildings(m_CreditorID, m_DS)
        CreditorRegistryBO.GetByIdBuildings(m_CreditorID, m_DSord)
        If m_DS.CreditorRegistry.Count > 0 Then
            Dim dtClaim As New CreditorRegistryDS()
            ' The two calls differ only in the second flag and add to the same dataset, so the
            ' include check sees the claims from both.
            CreditorClaimBO.GetListByRegistryID(m_DS.CreditorRegistry(0).root_id, True, dtClaim, False, False, Date.MinValue, False)
            CreditorClaimBO.GetListByRegistryID(m_DS.CreditorRegistry(0).root_id, False, dtClaim, False, False, Date.MinValue, False)
            m_ExistedClaim = dtClaim.CreditorClaim.Select("include = True").Count() > 0

            FillFormMain()
            FillFormClaim()
        End If
    End Sub

#End Region

#Region "FillPropControls"


    ''' <summary>
    ''' For an archive entry, the claims tab is hidden and the entry date is capped by the root
    ''' record's date. The creditor details are read-only here; only the numbers, date and note can
    ''' be edited.
    ''' </summary>
    Private Sub FillFormMain()
        Dim dr As CreditorRegistryDS.CreditorRegistryRow = m_DS.CreditorRegistry(0)
        m_ExistedArchive = dr.registry_id <> dr.root_id
        If m_ExistedArchive Then
            Me.tabMain.TabPages.Remove(Me.tbpClaims)
            Me.Text += " (архивная запись — отметка о внесении изменений)"
            m_DateTimeMaybeGreatest = GetRootDate(dr.root_id)
        End If

        With m_DS.CreditorRegistry
            Dim ds As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(.Item(0).manproc_id)
            txtProcedure.Text = ds.ManagerProcedure(0).p_name
            txtDeptor.Text = ds.ManagerProcedure(0).d_name
            txtCreditor.Text = DBCommon.StringDBValue(dr, "_name", DBCommon.DBTypeEnum.String)
            txtNumberLine.Text = m_NumberLineBuilding.ToString()
            txtCreditorNo.Text = DBCommon.StringDBValue(dr, "creditor_no", DBCommon.DBTypeEnum.String)
            txtDateIn.Text = DBCommon.StringDBValue(dr, "date_in", DBCommon.DBTypeEnum.Date)

            ' Reads the six detail values by position: name, requisites, address, postal address,
            ' director, account.
            Dim creditorInfo As IList(Of String) = CreditorBO.GetCreditorInfo(dr)
            txtName.Text = creditorInfo(0)
            txtRequisites.Text = creditorInfo(1)
            txtAddress.Text = creditorInfo(2)
            txtAddressPost.Text = creditorInfo(3)
            txtDirector.Text = creditorInfo(4)
            txtAccount.Text = creditorInfo(5)
            txtNote.Text = DBCommon.StringDBValue(dr, "note", DBCommon.DBTypeEnum.String)

            ' Only a current record, where registry_id equals root_id, can spawn an archive entry.
            Dim canEdit As Boolean = .Item(0).registry_id = .Item(0).root_id
            chkCreateArch.Visible = canEdit

            txtName.ReadOnly = True
            txtRequisites.ReadOnly = True
            txtAddress.ReadOnly = True
            txtAddressPost.ReadOnly = True
            txtDirector.ReadOnly = True
            txtAccount.ReadOnly = True
        End With

        ' Called directly so visibility, read-only state, date and next number match the box's
        ' starting state; it overwrites the date set above with the same stored value.
        chkCreateArch_CheckedChanged(Nothing, Nothing)

        txtBuilding.Text = dr._building_name

        If Not m_ExistedArchive Then
            ' Attached here instead of with Handles so the note autofill never reacts to date
            ' edits on archive records.
            AddHandler txtDateIn.TextChanged, AddressOf txtDateIn_TextChanged
        End If
        btnOK.Enabled = isValidForm()
    End Sub

#End Region

    ''' <summary>
    ''' Returns MaxValue when the root record has no entry date, which leaves the archive date
    ''' uncapped.
    ''' </summary>
    Private Function GetRootDate(ByVal rootId As Guid) As Date
        Dim DS As New CreditorRegistryDS()
        CreditorRegistryBO.GetById(rootId, DS, Nothing)
        If DS.CreditorRegistry(0).Isdate_inNull() Then
            Return Date.MaxValue
        Else
            Return DS.CreditorRegistry(0).date_in
        End If

    End Function

#Region "isValidForm "

    ''' <summary>
    ''' Each rule marks its control through the tooltip, and Validated gives the overall result. The
    ''' number line is required only when included claims exist, and it must be an integer.
    ''' </summary>
    Private Function isValidForm() As Boolean
        Dim checker As New ValidationContext(tipValidation)

        If txtCreditorNo.Visible Then
            'Проверяем номер кредитора
            checker.ValidateRequired(txtCreditorNo, -1, False)
            checker.ValidateInteger(txtCreditorNo, Integer.MinValue, Integer.MaxValue)
        End If

        If m_ExistedClaim Then
            'Проверяем "№ п/п (номер записи)"
            checker.ValidateRequired(txtNumberLine, -1, False)
            If txtNumberLineNext.Visible Then
                checker.ValidateRequired(txtNumberLineNext, -1, False)
            End If
        End If

        'Проверяем дату внесения записи
        checker.ValidateDate(txtDateIn, False)
        checker.ValidateInteger(txtNumberLine, Integer.MinValue, Integer.MaxValue)
        If txtNumberLineNext.Visible Then
            checker.ValidateInteger(txtNumberLineNext, Integer.MinValue, Integer.MaxValue)
        End If

        If m_ExistedArchive Then
            ' For an archive entry whose root date is D, any date after D fails.
            checker.ValidateDateMax(txtDateIn, m_DateTimeMaybeGreatest, String.Format("Дата внесения в реестр не может быть больше даты внесения в реестр итоговой записи о кредиторе ({0}).", m_DateTimeMaybeGreatest.ToShortDateString()))
        End If

        Return checker.Validated
    End Function

#End Region

#Region "FillGrids"

    ''' <summary>
    ''' Clears and reloads the claims for m_CreditorID, rebinds the grid and refreshes the toolbar,
    ''' since the row count may have changed.
    ''' </summary>
    Private Sub FillFormClaim()

        m_DS.CreditorClaim.Clear()
        CreditorClaimBO.GetListForBuildingByRegistryID(m_CreditorID, m_DS)
        ctlClaimGrid.DataSource = m_DS.CreditorClaim
        EnableButtonToolBar()
    End Sub

#End Region

#Region "InitPopupMenu"

    ''' <summary>
    ''' Adds one radio-style menu item per column with a positive width, so the zero-width claim_id
    ''' column gets no item. Items are later matched back to columns by header text.
    ''' </summary>
    Private Sub InitPopupMenu(ByVal grid As DataGrid, ByVal ctx As ContextMenu, ByVal mnuClick As EventHandler)
        Dim dts As DataGridTableStyle = grid.TableStyles(0)
        If dts Is Nothing Then Return
        ctx.MenuItems.Clear()
        For Each dgc As DataGridColumnStyle In dts.GridColumnStyles
            If dgc.Width > 0 Then
                Dim mnuItem As New MenuItem(dgc.HeaderText)
                mnuItem.RadioCheck = True
                AddHandler mnuItem.Click, mnuClick
                ctx.MenuItems.Add(mnuItem)
            End If
        Next
    End Sub

#End Region

#Region "mnuSortPopup_Popup"

    ''' <summary>
    ''' Ticks the menu item of the column the view is currently sorted by.
    ''' </summary>
    Private Sub mnuSortPopup_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
        Try
            SetPopupSelection(mnuSortPopup, ctlClaimGrid)
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub
#End Region

#Region "mnuSortPopup_Click"

    Private Sub mnuSortPopup_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            SortGrid(ctlClaimGrid, CType(sender, MenuItem).Text)
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub

#End Region

#Region "SortGrid"

    ''' <summary>
    ''' Maps the clicked item's header text to the column's MappingName; a header with no match does
    ''' nothing.
    ''' </summary>
    Private Sub SortGrid(ByVal grid As SingleClickDataGrid, ByVal colHeader As String)

        Dim dts As DataGridTableStyle = grid.TableStyles(0)
        For Each dgc As DataGridColumnStyle In dts.GridColumnStyles
            If dgc.HeaderText = colHeader Then
                SortData(CType(grid.DataSource, DataTable), dgc.MappingName)
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' With Sort "claim_no", sorting that column again gives "[claim_no] DESC". A third time,
    ''' "[claim_no] DESC" differs from "claim_no", so the sort goes back to ascending.
    ''' </summary>
    Private Sub SortData(ByVal dt As DataTable, ByVal dc As String, Optional ByVal changeDirection As Boolean = True)
        Dim manager As CurrencyManager = CType(Me.BindingContext(dt), CurrencyManager)
        Dim sortView As DataView = CType(manager.List, DataView)
        If sortView.Sort = dc AndAlso changeDirection Then
            sortView.Sort = String.Format("[{0}] DESC", dc)
        Else
            sortView.Sort = dc
        End If
    End Sub

#End Region

#Region "SetPopupSelection"

    ''' <summary>
    ''' "[claim_no] DESC" is cut down to "claim_no", while a plain "claim_no" is left as is. When
    ''' nothing matches, the existing ticks stay unchanged.
    ''' </summary>
    Private Sub SetPopupSelection(ByVal ctx As ContextMenu, ByVal grid As DataGrid)
        Dim ri As String = CType(CType(Me.BindingContext.Item(grid.DataSource), CurrencyManager).List, DataView).Sort
        If ri.StartsWith("[") Then ri = ri.Substring(1, ri.IndexOf("]"c) - 1)

        Dim dts As DataGridTableStyle = grid.TableStyles(0)
        If dts Is Nothing Then Return
        For Each dgc As DataGridColumnStyle In dts.GridColumnStyles
            If dgc.MappingName = ri Then
                For Each m As MenuItem In ctx.MenuItems
                    m.Checked = (m.Text = dgc.HeaderText)
                Next
                Exit Sub
            End If
        Next
    End Sub

#End Region

#Region "InitGrid"

    ''' <summary>
    ''' claim_id gets zero width: it stays in the style but hidden, and it is left out of the sort
    ''' menu.
    ''' </summary>
    Private Sub InitGridClaims()

        ctlClaimGrid.TableStyles.Clear()
        Dim dts As DataGridTableStyle = GridHelper2.CreateTableStyle(ctlClaimGrid, m_DS.CreditorClaim.TableName)
        dts.GridColumnStyles.Clear()
        With m_DS.CreditorClaim
            GridHelper2.AddTextColumn(dts, "claim_id", "claim_id", 0, DBCommon.DBTypeEnum.Guid)
            GridHelper2.AddTextColumn(dts, "№ по реестру", "claim_no", 100, DBCommon.DBTypeEnum.String)
            GridHelper2.AddTextColumn(dts, "Дата внесения", "date_in", 100, DBCommon.DBTypeEnum.Date)
            GridHelper2.AddTextColumn(dts, "Уплачено", "building_sum", 160, DBCommon.DBTypeEnum.Currency)
            GridHelper2.AddTextColumn(dts, "Неисполненные обязательства", "building_rest", 160, DBCommon.DBTypeEnum.Currency)
            GridHelper2.AddBoolColumn(dts, "Вкл", "include", 40, True, False)
            GridHelper2.AddBoolColumn(dts, "Погашено", "_is_hist", 40, True, False)
        End With
    End Sub

#End Region

#Region "EnableButtonToolBar"

    ''' <summary>
    ''' Recomputes the selection count first, because CanCommand reads m_ClaimSel, then enables each
    ''' button by its Tag.
    ''' </summary>
    Private Sub EnableButtonToolBar()
        m_ClaimSel = RowsSelected(ctlClaimGrid)
        For Each tb As ToolBarButton In ctlClaimToolBar.Buttons
            tb.Enabled = CanCommand(CStr(tb.Tag))
        Next
    End Sub
#End Region

#Region "EventHandler forGrid"

    Private Sub ctlClaimGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlClaimGrid.CurrentCellChanged
        Try
            EnableButtonToolBar()
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' MouseUp also catches selection changes that leave the current cell where it was.
    ''' </summary>
    Private Sub ctlClaimGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlClaimGrid.MouseUp
        Try
            EnableButtonToolBar()
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Double-clicking goes through the same gate as the toolbar, so properties open only when
    ''' exactly one row is selected.
    ''' </summary>
    Private Sub ctlClaimGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlClaimGrid.DoubleClick
        SortGridHistoryCurrent("ClaimProp")
    End Sub

#End Region

End Class
End Namespace
