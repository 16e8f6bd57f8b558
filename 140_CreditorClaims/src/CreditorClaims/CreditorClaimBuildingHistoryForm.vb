' Edits one repayment history entry of a creditor claim in a dialog. When no active history id is
' given, the form builds a new entry; otherwise it loads the existing one. Load runs FillData to
' build or fetch the row, then FillControlls to copy it into the text boxes. Each edit re-runs
' ValidateData to enable OK, while date and number handlers fill in the line number and note. OK
' checks permissions, duplicate line numbers and date order with prompts, writes the boxes back
' into the row, then creates or updates it; a new entry also gets an account transaction row in
' the supplied AccountDS.
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace CreditorClaims
Public Class CreditorClaimBuildingHistoryForm
    Inherits System.Windows.Forms.Form
    Private Shared Logger As ILog = LogManager.GetLogger(GetType(CreditorClaimBuildingHistoryForm))

    ''' <summary>
    ''' The history entry being edited; Guid.Empty means a new entry is created (see IsNew).
    ''' </summary>
    Private _histActiveId As Guid = Guid.Empty
    ''' <summary>
    ''' The claim the history belongs to: written into claim_id of new rows and used for the claim
    ''' list, history list and next-number lookups.
    ''' </summary>
    Private _histForChangeId As Guid = Guid.Empty
    ''' <summary>
    ''' Building whose registry is searched for duplicate line numbers on OK.
    ''' </summary>
    Private _claimBuildingId As Guid = Guid.Empty
    ''' <summary>
    ''' Receives the claim's history rows in FillHistoryList.
    ''' </summary>
    Private _historyCreditorBuildingList As New List(Of CreditorRegistryDS.CreditorClaimHistoryRow)

    ''' <summary>
    ''' Rows loaded for the claim in FillData; only the first row's include flag is read.
    ''' </summary>
    Private _claimList As List(Of CreditorRegistryDS.CreditorClaimRow)

    ''' <summary>
    ''' Holds the single history row being edited; every method reaches it through
    ''' CreditorClaimHistory(0).
    ''' </summary>
    Private _historyCreditorBuildingDS As New CreditorRegistryDS()
    ''' <summary>
    ''' A second load of the same existing row, left unedited and passed to Update next to the
    ''' edited one.
    ''' </summary>
    Private _historyCreditorBuildingDS_forCompare As New CreditorRegistryDS()

    ''' <summary>
    ''' Признак того, новая запись или история
    ''' </summary>
    Private _IsArchRow As Boolean = False

    ''' <summary>
    ''' Upper limit for date_in of an archived row; it stays MaxValue, which limits nothing, unless
    ''' FillControlls sets it from the root entry.
    ''' </summary>
    Private _LastDateIn As Date = Date.MaxValue

    ''' <summary>
    ''' Supplied by the caller; for a new entry OK appends one transaction row to it.
    ''' </summary>
    Private _AccountDS As AccountDS
    ''' <summary>
    ''' Stays Nothing unless enterprise mode is on and a group is passed; it is then given as is to
    ''' the permission checks.
    ''' </summary>
    Private ReadOnly ProjectGroup As GARTARO.Domain.ProjectGroup

#Region " Конструкторы "
    Public Sub New()
        MyBase.New()
        'Вызов обязателен для Windows Form Designer
        InitializeComponent()
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Public Sub New(ByVal histActiveId As Guid, ByVal histForChangeId As Guid, ByVal claimBuildingId As Guid, ByVal accountDs As AccountDS, Optional ByVal projGroup As GARTARO.Domain.ProjectGroup = Nothing)

        ' Chains to the parameterless constructor so the controls exist before the fields are set;
        ' data is read only later, in the Load event.
        Me.New()
        _histActiveId = histActiveId
        _histForChangeId = histForChangeId
        _claimBuildingId = claimBuildingId
        _AccountDS = accountDs

        Dim creditorRegistryDS As New CreditorRegistryDS()
        BO.CreditorClaimBO.GetById(histForChangeId, creditorRegistryDS, Nothing)

        ' The group is kept only in enterprise mode, the only mode in which OK checks permissions.
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso projGroup IsNot Nothing Then
            ProjectGroup = projGroup
        End If
    End Sub
#End Region

    Public ReadOnly Property IsNew() As Boolean
        Get
            Return _histActiveId = Guid.Empty
        End Get
    End Property
    ''' <summary>
    ''' False while the list is not loaded or is empty; when true, ValidateData makes the line
    ''' numbers required.
    ''' </summary>
    Private ReadOnly Property IsClaimInclude As Boolean
        Get
            If _claimList IsNot Nothing AndAlso _claimList.Count > 0 Then
                Return _claimList(0).include
            Else
                Return False
            End If
        End Get
    End Property
#Region " Построение формы "
    Private Sub FormCreditorClaimBuildingHistoryProps_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor

        ' Any failure while loading is shown and the form closes instead of opening on a
        ' half-filled row.
        Try
            FillData()
            FillControlls()
            ' OK starts disabled when the loaded values already fail validation.
            btnOk.Enabled = ValidateData()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub FillData()
        Dim _dictionaryDS As New CreditorRegistryDS()
        ' The claim rows are read into a local data set and only the row references are kept in
        ' the list.
        BO.CreditorClaimBO.GetByRootId(_histForChangeId, _dictionaryDS, Nothing)
        _claimList = New List(Of CreditorRegistryDS.CreditorClaimRow)

        For Each row As CreditorRegistryDS.CreditorClaimRow In _dictionaryDS.CreditorClaim
            _claimList.Add(row)
        Next

        If IsNew Then
            Dim historyCreditorBuildingRow As CreditorRegistryDS.CreditorClaimHistoryRow = BO.CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(_historyCreditorBuildingDS)

            ' Next free line number for today; a result of zero or less leaves number_line unset
            ' on the new row.
            Dim number_line As Long = BO.CreditorClaimHistoryBO.GetNextNumberLineAndExclude(Date.Now.Date, _histForChangeId, Nothing)
            If number_line > 0 Then
                historyCreditorBuildingRow.number_line = number_line
            End If
            historyCreditorBuildingRow.claim_id = _histForChangeId
            historyCreditorBuildingRow.date_in = Date.Now
            ' The payment date starts equal to the entry date.
            historyCreditorBuildingRow.date_paid = historyCreditorBuildingRow.date_in

            _historyCreditorBuildingDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(historyCreditorBuildingRow)
            FillHistoryList()
        Else
            'запись из архива
            BO.CreditorClaimHistoryBO.GetById(_histActiveId, _historyCreditorBuildingDS, Nothing)
            ' Loaded separately so later edits to the first data set do not reach this copy.
            BO.CreditorClaimHistoryBO.GetById(_histActiveId, _historyCreditorBuildingDS_forCompare, Nothing)

            Dim creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow = _historyCreditorBuildingDS.CreditorClaimHistory(0)

            ' Only a root entry, whose hist_id equals root_id, loads the claim's history list;
            ' archived editions skip it.
            If creditorClaimHistoryRow.root_id = creditorClaimHistoryRow.hist_id Then
                FillHistoryList()
            End If
        End If
    End Sub
    Private Sub FillHistoryList()
        Dim historyDS As New CreditorRegistryDS()
        ' Date.MaxValue reads the claim's history with no date cut-off; rows are appended without
        ' clearing the list first.
        BO.CreditorClaimHistoryBO.GetListByClaimID(_histForChangeId, Date.MaxValue, historyDS, Nothing)

        For Each row As CreditorRegistryDS.CreditorClaimHistoryRow In historyDS.CreditorClaimHistory
            _historyCreditorBuildingList.Add(row)
        Next
    End Sub
    Private Sub FillControlls()
        Dim CreditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow = _historyCreditorBuildingDS.CreditorClaimHistory(0)

        ' Runs the checkbox handler by hand so the enabled and read-only states match before
        ' values are shown; with the box unchecked it also fills txtDateIn and clears
        ' txtNumberLineNext.
        chkCreateArch_CheckedChanged(Nothing, Nothing)

        With _historyCreditorBuildingDS.CreditorClaimHistory

            txtNumberLine.Text = DBCommon.StringDBValue(CreditorClaimHistoryRow, "number_line", DBCommon.DBTypeEnum.Number)
            txtDateIn.Text = DBCommon.StringDBValue(CreditorClaimHistoryRow, "date_in", DBCommon.DBTypeEnum.DateTime)
            txtDatePaid.Text = DBCommon.StringDBValue(CreditorClaimHistoryRow, "date_paid", DBCommon.DBTypeEnum.DateTime)
            txtComment.Text = DBCommon.StringDBValue(CreditorClaimHistoryRow, "comment", DBCommon.DBTypeEnum.String)
            txtNote.Text = DBCommon.StringDBValue(CreditorClaimHistoryRow, "note", DBCommon.DBTypeEnum.String)

            ' A row is the current (root) edition when root_id is present and equals its own
            ' hist_id.
            Dim isRoot_Hist As Boolean = Not CreditorClaimHistoryRow.Isroot_idNull() AndAlso CreditorClaimHistoryRow.hist_id = CreditorClaimHistoryRow.root_id

            ' Archiving is offered only for an existing root entry, never for a new one.
            chkCreateArch.Visible = If(IsNew, False, isRoot_Hist)

            If chkCreateArch.Visible Then
                ' Date changes update the note only when archiving is possible; the same handler
                ' already reacts to txtNumberLineNext.
                AddHandler txtDateIn.TextChanged, AddressOf Me.txtDateIn_TextChanged
            End If

            ' An existing non-root row is an archived edition: the title is marked and its entry
            ' date is capped by the root entry's date_in.
            If Not IsNew AndAlso Not isRoot_Hist Then
                Me.Text += " (архивная запись — отметка о внесении изменений)"
                _IsArchRow = True
                _LastDateIn = GetLastDateIn(CreditorClaimHistoryRow.root_id)
            End If

        End With
    End Sub

#End Region

    ''' <summary>
    ''' Получение даты последней редакции записи (по root_id)
    ''' </summary>
    Private Function GetLastDateIn(ByVal rootId As Guid) As Date

        ' Loads the root entry and returns its date_in; a null date yields MaxValue, so the cap in
        ' ValidateData has no effect.
        Dim creditorRegistryLastDS As CreditorRegistryDS = New CreditorRegistryDS
        BO.CreditorClaimHistoryBO.GetById(rootId, creditorRegistryLastDS, Nothing)

        Dim creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow =
                    creditorRegistryLastDS.CreditorClaimHistory(0)

        If creditorClaimHistoryRow.Isdate_inNull() Then
            GetLastDateIn = Date.MaxValue
        Else
            GetLastDateIn = creditorClaimHistoryRow.date_in
        End If
    End Function

    Private Function ValidateData() As Boolean

        ' Each rule marks its control through the tooltip context and Validated reports whether
        ' all rules passed. Example: for an archived row whose root date_in is the 10th, entering
        ' the 12th fails the maximum check and OK stays disabled.
        Dim validator As New OBVEVO.Common.Validation.ValidationContext(tipValidation)

        validator.ValidateDate(txtDateIn, False)
        validator.ValidateRequired(txtDateIn)
        If _IsArchRow Then
            validator.ValidateDateMax(txtDateIn, _LastDateIn,
                          $"Дата внесения в реестр не может быть больше даты внесения в реестр итоговой записи о погашении ({_LastDateIn.ToShortDateString()}).")
        End If

        validator.ValidateDate(txtDatePaid, False)
        validator.ValidateRequired(txtDatePaid)
        validator.ValidateInteger(txtNumberLine, Integer.MinValue, Integer.MaxValue)
        ' The next-number box is reset to valid first, so an old error mark does not stay when the
        ' box is disabled and skipped below.
        validator.MarkValid(txtNumberLineNext)
        If txtNumberLineNext.Enabled Then
            validator.ValidateInteger(txtNumberLineNext, Integer.MinValue, Integer.MaxValue)
        End If
        ' For an included claim the line number, and the next number while archiving, must also be
        ' filled in.
        If (IsClaimInclude) Then
            validator.ValidateRequired(txtNumberLine, -1, False)
            If (txtNumberLineNext.Enabled) Then
                validator.ValidateRequired(txtNumberLineNext, -1, False)
            End If
        End If

        Return validator.Validated
    End Function

    Private Sub txtNumberLine_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged, txtDateIn.TextChanged, txtNumberLineNext.TextChanged
        ' Re-validates on any number, date or read-only change; errors are only logged so typing
        ' is not interrupted.
        Try
            btnOk.Enabled = ValidateData()
        Catch ex As Exception
            Logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработчик изменения значения на форме
    ''' </summary>
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtDatePaid.TextChanged
        btnOk.Enabled = ValidateData()
    End Sub

    Private Sub txtDateIn_NumberLineTextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtDateIn.TextChanged
        Dim dateIn As Date
        ' For a new entry, each parseable date fetches the next free line number for that date.
        If IsNew AndAlso Date.TryParse(txtDateIn.Text, dateIn) Then
            CreateNumberLine(dateIn)
        End If
    End Sub

    Private Sub chkCreateArch_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles chkCreateArch.CheckedChanged
        lblNumberLineNext.Enabled = chkCreateArch.Checked
        txtNumberLineNext.Enabled = chkCreateArch.Checked
        ' While archiving, the current number is frozen and the new edition's number goes into
        ' txtNumberLineNext.
        txtNumberLine.ReadOnly = chkCreateArch.Checked
        Dim creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow = _historyCreditorBuildingDS.CreditorClaimHistory(0)
        If chkCreateArch.Checked Then
            ' Archiving starts a new edition dated today with the next free number for today.
            txtDateIn.Text = Date.Now.ToShortDateString()
            CreateNumberLine(Date.Now.Date)
            ' The frozen box shows the number stored on the row.
            txtNumberLine.Text = DBCommon.StringDBValue(creditorClaimHistoryRow, "number_line", DBCommon.DBTypeEnum.Number)
        Else
            ' Unchecking restores the stored date and clears the next number; that clear raises
            ' txtNumberLineNext.TextChanged, which empties a generated note.
            txtDateIn.Text = DBCommon.StringDBValue(creditorClaimHistoryRow, "date_in", DBCommon.DBTypeEnum.DateTime)
            txtNumberLineNext.Clear()
        End If
    End Sub

    Private Sub txtDateIn_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtNumberLineNext.TextChanged
        ' Builds the note "№{number} от {date}; " from the next number and entry date. Date edits
        ' count only while archiving. Example: next number 15 gives "№15 от " plus the short date
        ' and "; ".
        If (sender Is txtDateIn) AndAlso (Not chkCreateArch.Checked) Then Exit Sub

        ' Matches a generated note at the end of the text: number, "от", a dd.mm.yy or dd.mm.yyyy
        ' date and a trailing semicolon. A non-empty note that does not match was typed by the
        ' user and is left untouched.
        Const rx As String = "№\d+\s*от\s*\d{2}\.\d{2}\.(\d{2}|\d{4});\s*$"
        If (txtNote.Text.Trim().Length <> 0) AndAlso (Not System.Text.RegularExpressions.Regex.IsMatch(txtNote.Text, rx)) Then Exit Sub

        Dim numberLineNext As Long
        Dim dateIn As Date
        Const notesFormat As String = "№{0} от {1}; "

        ' An unparseable number or date empties the note rather than leaving an outdated one.
        If Not Long.TryParse(txtNumberLineNext.Text, numberLineNext) Then
            txtNote.Clear()
            Exit Sub
        End If

        If Not Date.TryParse(txtDateIn.Text, dateIn) Then
            txtNote.Clear()
            Exit Sub
        End If

        txtNote.Text = String.Format(notesFormat, numberLineNext, dateIn.ToShortDateString())

    End Sub

    Private Sub CreateNumberLine(ByVal dateIn As Date)
        ' A result of zero or less changes neither box. Otherwise the number goes to the
        ' next-number box while it is visible and enabled (archiving), else to the main box.
        Dim number_line As Long = BO.CreditorClaimHistoryBO.GetNextNumberLineAndExclude(dateIn, _histForChangeId, Nothing)
        If number_line > 0 Then
            If txtNumberLineNext.Visible AndAlso txtNumberLineNext.Enabled Then
                txtNumberLineNext.Text = number_line.ToString()
            Else
                txtNumberLine.Text = number_line.ToString()
            End If
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click

        Try
            Dim creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow
            Dim number_line As Long
            Dim isNumberParsed As Boolean
            Dim question As String
            Dim prev_date_in, next_date_in, date_in As Date

            Try
                ' Enterprise mode only: a new entry needs Create rights, an existing one Update
                ' rights; a denial or an exception stops the save.
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    Dim check As Boolean = True
                    If IsNew Then
                        check = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, ProjectGroup,
                                                                        AppCommands.CommonEmployer.Create)
                    Else
                        check = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, ProjectGroup,
                                                                        AppCommands.CommonEmployer.Update)
                    End If
                    If Not check Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                ' DialogResult None keeps the dialog open after the error.
                Me.DialogResult = DialogResult.None
                Alert.ShowErrorBox(ex)
                Exit Sub
            End Try

            creditorClaimHistoryRow = _historyCreditorBuildingDS.CreditorClaimHistory(0)

            ' проверяем наличие записей с таким же номеров пункта ===============
            If chkCreateArch.Checked Then
                ' While archiving, the new edition's number is the one checked for duplicates.
                isNumberParsed = Long.TryParse(txtNumberLineNext.Text, number_line)
            Else
                isNumberParsed = Long.TryParse(txtNumberLine.Text, number_line)
            End If
            ' A number that does not parse skips the duplicate check.
            If isNumberParsed Then
                Dim total_line_number_lines As Long = 0
                Dim Building As BuildingDS.BuildingRow = BO.BuildingBO.GetById(_claimBuildingId).Building(0)
                ' Builds the registry of the building's procedure with no date cut-off so all its
                ' history rows can be read.
                Dim RegistryBuilding As RegistryBuildingsFacade = New RegistryBuildingsFacade(Building.manproc_id, DateTime.MaxValue, Guid.Empty, Nothing)

                If chkCreateArch.Checked Then
                    ' Counts non-excluded rows with the same number; this branch does not skip the
                    ' edited row, while the plain-edit branch below skips its own hist_id so the
                    ' row does not count as its own duplicate.
                    total_line_number_lines = (From CreditorClaimBuilding In RegistryBuilding.BuildingsRegistryData.First(Function(registryData) registryData.BuildingID = Building.building_id).GetHistoryRows() Where Not CreditorClaimBuilding.IsExclude AndAlso CreditorClaimBuilding.LineNumber = number_line).Count
                Else
                    total_line_number_lines = (From CreditorClaimBuilding In RegistryBuilding.BuildingsRegistryData.First(Function(registryData) registryData.BuildingID = Building.building_id).GetHistoryRows() Where Not CreditorClaimBuilding.IsExclude AndAlso CreditorClaimBuilding.HistoryId <> creditorClaimHistoryRow.hist_id AndAlso CreditorClaimBuilding.LineNumber = number_line).Count
                End If
                ' A duplicate only prompts: Cancel keeps the dialog open, OK continues the save.
                If total_line_number_lines > 0 AndAlso Not Alert.OkCancel(Me,
                                             String.Format(
                                                "В разделе уже существует погашение с таким номером записи{0}Продолжить создание?",
                                                ControlChars.NewLine)) Then
                    Me.DialogResult = DialogResult.None
                    Exit Sub
                End If
            End If

            ' Проверка логики дат
            question = String.Empty

            ' Neighbouring entry dates come from the business layer; the archive flag is passed to
            ' GetPrevDate.
            prev_date_in = BO.CreditorClaimHistoryBO.GetPrevDate(creditorClaimHistoryRow, chkCreateArch.Checked)
            next_date_in = BO.CreditorClaimHistoryBO.GetNextDate(creditorClaimHistoryRow)
            ' CDate expects both date boxes to parse; otherwise validation kept OK disabled, and
            ' any conversion error lands in the outer catch.
            date_in = CDate(txtDateIn.Text)

            ' All failed date rules are joined into one prompt. Example: an entry date earlier
            ' than the paid date adds the third message.
            If prev_date_in > date_in Then question = question + "Дата внесения меньше чем дата внесения предыдущей архивной записи" + ControlChars.NewLine
            If next_date_in < date_in Then question = question + "Дата внесения больше чем дата внесения следующей записи" + ControlChars.NewLine
            If date_in < CDate(txtDatePaid.Text) Then question = question + "Дата погашения больше чем дата внесения записи" + ControlChars.NewLine

            If question.Length > 0 AndAlso Not Alert.OkCancel(Me, question + "Продолжить создание?") Then
                Me.DialogResult = DialogResult.None
                Exit Sub
            End If

            With _historyCreditorBuildingDS.CreditorClaimHistory
                ' txtNumberLineNext.Enabled follows the archive checkbox, so when archiving the
                ' new edition's number is stored.
                If txtNumberLineNext.Enabled Then
                    DBCommon.SetDbValue(creditorClaimHistoryRow, "number_line", txtNumberLineNext.Text, DBCommon.DBTypeEnum.Number)
                Else
                    DBCommon.SetDbValue(creditorClaimHistoryRow, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.Number)
                End If
                DBCommon.SetDbValue(creditorClaimHistoryRow, "date_paid", txtDatePaid.Text, DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(creditorClaimHistoryRow, "comment", txtComment.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(creditorClaimHistoryRow, "note", txtNote.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(creditorClaimHistoryRow, "date_in", txtDateIn.Text, DBCommon.DBTypeEnum.DateTime)

                If IsNew Then
                    ' Only a new entry is created here and gets an account transaction copying
                    ' sum_paid, comment and date_paid from the saved row.
                    BO.CreditorClaimHistoryBO.Create(_historyCreditorBuildingDS, Nothing)
                    Dim row As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(_AccountDS)
                    row.amount = creditorClaimHistoryRow.sum_paid
                    row.notes = creditorClaimHistoryRow.comment
                    row.payment_date = creditorClaimHistoryRow.date_paid
                    row.transaction_date = creditorClaimHistoryRow.date_paid
                    ' Stamps the current user as the transaction's author.
                    AccessInspector.SetRowAuthor(row, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
                    _AccountDS.AccountTransaction.AddAccountTransactionRow(row)
                Else
                    ' Passes the edited row, the unedited copy loaded in FillData and the archive
                    ' flag to Update.
                    BO.CreditorClaimHistoryBO.Update(creditorClaimHistoryRow, _historyCreditorBuildingDS_forCompare.CreditorClaimHistory(0), chkCreateArch.Checked, _historyCreditorBuildingDS)
                End If

            End With
        Catch ex As Exception
            ' Any save error keeps the dialog open and shows the error.
            Me.DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
