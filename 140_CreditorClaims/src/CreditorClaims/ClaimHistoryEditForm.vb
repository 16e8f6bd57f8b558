' Creates or edits one repayment entry in a creditor claim's history. The constructor loads the
' claim row and keeps the totals calculator and account dataset. On Load, LoadDls builds the
' editable history row (a fresh one, or the stored row read twice so an untouched copy stays for
' Update) and the claim and history lists; LoadData then copies the row into controls and picks
' normal, archive-checkbox or archive-record mode. Text-change handlers recompute the remaining
' sum, link text, note tag and next line number, and rerun ValidateForm to enable OK. The OK
' handler checks permission, duplicate numbers and date order, writes the controls back to the row
' and creates or updates it.
Imports System.Text.RegularExpressions
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission

Namespace CreditorClaims
Public Class ClaimHistoryEditForm
#Region "variables"

    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ClaimHistoryEditForm))

    ''' <summary>
    ''' Holds the claim id passed to the constructor, not a history row id; it becomes claim_id of a
    ''' new row and is the key for the number-line and queue lookups.
    ''' </summary>
    Private _historyId As Guid = Guid.Empty
    ''' <summary>
    ''' Guid.Empty means a new entry (see IsNew); after a successful create it takes the new row's
    ''' id, which HistoryId then returns.
    ''' </summary>
    Private _historyRowId As Guid = Guid.Empty
    ''' <summary>
    ''' Guid.Empty unless a group id was passed; LoadDls and txtNumberLineNext_TextChanged compare
    ''' it with Nothing to choose claim-level or group-level queries.
    ''' </summary>
    Private _groupClaimsId As Guid = Guid.Empty
    Private _lstClaim As List(Of CreditorRegistryDS.CreditorClaimRow)
    ''' <summary>
    ''' Filled only by txtNumberLineNext_TextChanged, which appends without clearing, so it is
    ''' loaded once per form; for an existing row that is not its own root it stays empty.
    ''' </summary>
    Private _lstHist As New List(Of CreditorRegistryDS.CreditorClaimHistoryRow)
    Private _rowClaim As CreditorRegistryDS.CreditorClaimRow
    Private _ClaimTotalCalc As RegistryTotalsCalculator = Nothing
    ''' <summary>
    ''' Holds the single history row that the controls edit; every handler reads it through
    ''' CreditorClaimHistory(0), so the row must exist before LoadData runs.
    ''' </summary>
    Private _CreditorRegistryDSNew As New CreditorRegistryDS
    ''' <summary>
    ''' Receives a second, unedited read of the same row so Update gets the original values beside
    ''' the edited ones.
    ''' </summary>
    Private _CreditorRegistryDSOld As New CreditorRegistryDS
    ''' <summary>
    ''' True only for an existing row whose root_id differs from hist_id; it unlocks the rest and
    ''' percent fields and adds the date-limit check in ValidateForm.
    ''' </summary>
    Private _OldChange As Boolean = False
    ''' <summary>
    ''' The root row's date_in, used as the upper bound for the entry date in archive-record mode.
    ''' </summary>
    Private _DateOldChange As Date = Date.MaxValue
    ''' <summary>
    ''' Account dataset from the caller; OK only adds an outgoing transaction row to it and does not
    ''' save it here.
    ''' </summary>
    Private ds As AccountDS

    ''' <summary>
    ''' False until the first click after the percent box gains focus, so only that click selects
    ''' all of its text.
    ''' </summary>
    Private m_needCheckFirst As Boolean = False

#End Region

#Region "ctor"

    Public Sub New()
        Me.InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Loads the claim row with CreditorClaimBO.GetById and takes the first row, so the claim must
    ''' exist. A groupClaimsId left at its default equals Guid.Empty, so _groupClaimsId stays empty
    ''' and the single-claim queries are used.
    ''' </summary>
    Public Sub New(ByVal historyRowId As Guid, ByVal claimId As Guid, ByVal calculator As RegistryTotalsCalculator, _
                   ByVal ds As AccountDS, ByVal manProcId As Guid, Optional ByVal groupClaimsId As Guid = Nothing)
        Me.New()

        _historyRowId = historyRowId
        _historyId = claimId
        _ClaimTotalCalc = calculator
        Me.ds = ds

        If Not groupClaimsId = Nothing Then
            _groupClaimsId = groupClaimsId
        End If

        Dim claimDS As New CreditorRegistryDS
        CreditorClaimBO.GetById(claimId, claimDS, Nothing)
        _rowClaim = claimDS.CreditorClaim(0)


        ' The project group is fetched only in enterprise mode; otherwise it stays Nothing, and
        ' the OK handler reads it only under the same condition.
        If Common.g_IsEnterprise Then
            _projectGroup = Global.GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manProcId)
        End If

    End Sub

#End Region

#Region "properties"

    Public ReadOnly Property IsNew() As Boolean
        Get
            Return _historyRowId = Guid.Empty
        End Get
    End Property

    Public ReadOnly Property HistoryId() As Guid
        Get
            Return _historyRowId
        End Get
    End Property

    ''' <summary>
    ''' Reads the include flag of the first loaded claim; with no claims it is False, so the
    ''' number-line fields are not required.
    ''' </summary>
    Private ReadOnly Property IsClaimInclude() As Boolean
        Get
            Dim res As Boolean

            If _lstClaim IsNot Nothing AndAlso _lstClaim.Count > 0 Then
                res = _lstClaim(0).include
            Else
                res = False
            End If

            Return res
        End Get
    End Property
#End Region

#Region "cntrl event"

    ''' <summary>
    ''' LoadDls must run before LoadData, because LoadData and every handler read the row LoadDls
    ''' creates; any failure shows the error and closes the form.
    ''' </summary>
    Private Sub FormCreditorClaimHistoryProps_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Cursor = Cursors.WaitCursor

        Try
            If IsNew Then
                ' The extra 20 pixels make room for the add-outcome checkbox, which is shown only
                ' for new entries.
                Me.Height += 20
                Me.chkAddOutcomeOnClaimHistory.Visible = True
            End If

            LoadDls()
            LoadData()

            btnOk.Enabled = ValidateForm()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub LoadDls()

        Dim tempDS As New CreditorRegistryDS

        If _groupClaimsId = Nothing Then
            CreditorClaimBO.GetByRootId(_historyId, tempDS, Nothing)
        Else
            tempDS = CreditorClaimBO.GetByClaimGroupId(_groupClaimsId, Nothing)
        End If

        _lstClaim = New List(Of CreditorRegistryDS.CreditorClaimRow)
        For Each cc As CreditorRegistryDS.CreditorClaimRow In tempDS.CreditorClaim
            _lstClaim.Add(cc)
        Next

        If IsNew Then
            Dim hist As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(_CreditorRegistryDSNew)

            ' A new row gets the next line number for today when the lookup returns a positive
            ' value; otherwise number_line keeps the row's default.
            Dim nextNumberLine As Long = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(Date.Now.Date, _historyId, Nothing)
            If nextNumberLine > 0 Then
                hist.number_line = nextNumberLine
            End If

            hist.claim_id = _historyId

            hist.date_in = Date.Now
            ' Both dates start as now and the paid sum as zero, so GetSum can compute a remaining
            ' sum as soon as the controls are filled.
            hist.date_paid = hist.date_in
            hist.sum_paid = 0

            _CreditorRegistryDSNew.CreditorClaimHistory.AddCreditorClaimHistoryRow(hist)

            txtNumberLineNext_TextChanged()
        Else
            CreditorClaimHistoryBO.GetById(_historyRowId, _CreditorRegistryDSNew, Nothing)
            CreditorClaimHistoryBO.GetById(_historyRowId, _CreditorRegistryDSOld, Nothing)
            Dim itemHist As CreditorRegistryDS.CreditorClaimHistoryRow = _CreditorRegistryDSNew.CreditorClaimHistory(0)

            ' For an existing row the history list is loaded only when the row is its own root
            ' (root_id = hist_id).
            If itemHist.root_id = itemHist.hist_id Then txtNumberLineNext_TextChanged()
        End If

    End Sub

    ''' <summary>
    ''' Despite its name this is not an event handler: it appends every history row of the claim, or
    ''' of the claim group, to _lstHist, passing Date.MaxValue as the date bound.
    ''' </summary>
    Private Sub txtNumberLineNext_TextChanged()

        Dim queryDS As New CreditorRegistryDS

        If _groupClaimsId = Nothing Then
            CreditorClaimHistoryBO.GetListByClaimID(_historyId, Date.MaxValue, queryDS, Nothing)
        Else
            CreditorClaimHistoryBO.GetListHistoryForGroupClaimsByGroupId(_groupClaimsId, Date.MaxValue, queryDS, Nothing)
        End If

        For Each row As CreditorRegistryDS.CreditorClaimHistoryRow In queryDS.CreditorClaimHistory
            _lstHist.Add(row)
        Next

    End Sub


    Private Sub LoadData()

        Dim rowHist As CreditorRegistryDS.CreditorClaimHistoryRow
        rowHist = _CreditorRegistryDSNew.CreditorClaimHistory(0)

        ' Called first with no sender so the number and date controls match the archive checkbox
        ' before the row values are copied in.
        chkCreateArch_CheckedChanged(Nothing, Nothing)
        txtLinkToNext.ReadOnly = IsNew

        Me.txtNumberLine.Text = DBCommon.StringDBValue(rowHist, "number_line", DBCommon.DBTypeEnum.String)
        Me.mtbDateIn.Text = DBCommon.StringDBValue(rowHist, "date_in", DBCommon.DBTypeEnum.Date)
        Me.mtbDatePaid.Text = DBCommon.StringDBValue(rowHist, "date_paid", DBCommon.DBTypeEnum.Date)
        Me.txtSumPaid.Text = DBCommon.StringDBValue(rowHist, "sum_paid", DBCommon.DBTypeEnum.Currency)

        Dim percentRest As Decimal
        ' GetHistoryPercent returns a fraction. Below 0.01 percent it is shown with up to seven
        ' decimals without trailing zeros, e.g. 0.00005 gives 0.005; otherwise the "P" format is
        ' used with the percent sign stripped.
        percentRest = _ClaimTotalCalc.GetHistoryPercent(rowHist, _rowClaim._queue, _rowClaim._part)

        Dim OldPercent As String

        If (Convert.ToDouble(percentRest * 100) < 0.01) Then
            OldPercent = (percentRest * 100).ToString("F7").TrimEnd("0"c)
        Else
            OldPercent = percentRest.ToString("P").TrimEnd("%"c)
        End If
        Me.txtPercent.Text = OldPercent
        Me.txtSumRest.Text = GetNewSumRest()

        Me.txtComment.Text = DBCommon.StringDBValue(rowHist, "comment", DBCommon.DBTypeEnum.String)
        Me.txtNote.Text = DBCommon.StringDBValue(rowHist, "note", DBCommon.DBTypeEnum.String)
        Me.txtLinkToNext.Text = DBCommon.StringDBValue(rowHist, "link_to_next", DBCommon.DBTypeEnum.String)

        ' Marks a row that is its own root; only such existing rows show the archive checkbox.
        Dim oldData As Boolean = (Not rowHist.Isroot_idNull() AndAlso rowHist.hist_id = rowHist.root_id)

        Me.chkCreateArch.Visible = If(IsNew, False, oldData)
        Me.txtPercent.Visible = Not IsNew
        Me.lblPercent.Visible = Me.txtPercent.Visible
        Me.lblPercentUnit.Visible = Me.txtPercent.Visible


        ' An existing non-root row opens as an archive record: the title says so, the root's entry
        ' date becomes the upper limit, and rest and percent stay editable, while every other case
        ' makes them read-only.
        If Not IsNew AndAlso Not oldData Then
            Me.Text += " (архивная запись — отметка о внесении изменений)"

            _OldChange = True
            _DateOldChange = GetDateOld(rowHist.root_id)
        Else
            Me.txtSumRest.ReadOnly = True
            txtPercent.ReadOnly = True
        End If

        txtLinkToNext_GotFocus(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Returns the remaining sum before this payment, which ValidateForm uses as the upper bound of
    ''' the paid sum. New rows use the typed dates and give 0 until both are valid. Existing rows
    ''' use the stored dates and add back the stored sum_paid (DBNull counts as 0), so a calculated
    ''' rest of 750 with 250 paid gives 1000.
    ''' </summary>
    Private Function GetSum() As Decimal

        Dim res As Decimal
        Dim SumRest As Decimal = 0

        If Not _CreditorRegistryDSNew.CreditorClaimHistory.Any Then
            res = 0
        Else
            Dim item As CreditorRegistryDS.CreditorClaimHistoryRow = _CreditorRegistryDSNew.CreditorClaimHistory(0)
            If IsNew Then
                If Validation.ValidationContext.DateIsValid(Me.mtbDateIn, False) AndAlso _
                    Validation.ValidationContext.DateIsValid(Me.mtbDatePaid, False) Then
                    SumRest = _ClaimTotalCalc.GetHistorySumRest(item, _lstHist, _lstClaim _
                                                                    , Date.Parse(Me.mtbDateIn.Text), Date.Parse(Me.mtbDatePaid.Text), False)
                End If
            Else

                Dim decimalT As Decimal = 0
                If Not IsDBNull(item("sum_paid")) Then decimalT = DirectCast(item("sum_paid"), Decimal)

                SumRest = _ClaimTotalCalc.GetHistorySumRest(item, _lstHist, _lstClaim _
                                                               , item.date_in, item.date_paid, False) + decimalT

            End If
            res = SumRest
        End If

        Return res
    End Function

    Private Function GetNewSumRest() As String

        ' The pattern groups thousands and keeps two decimals, e.g. 1234567.5 becomes 1,234,567.50
        ' and 0 becomes 0.00.
        Return GetSum().ToString("#,###,###,###,##0.00")
    End Function

    ''' <summary>
    ''' Returns the date_in of the given row, or Date.MaxValue when it is null; the row must exist.
    ''' </summary>
    Private Function GetDateOld(ByVal historyRowId As Guid) As Date
        Dim res As Date

        Dim ds As New CreditorRegistryDS
        CreditorClaimHistoryBO.GetById(historyRowId, ds, Nothing)

        If ds.CreditorClaimHistory(0).Isdate_inNull Then
            res = Date.MaxValue
        Else
            res = ds.CreditorClaimHistory(0).date_in
        End If

        Return res
    End Function

    Private Function ValidateForm() As Boolean
        Dim v As New Validation.ValidationContext(tipValidation)

        v.ValidateDate(Me.mtbDateIn, False)
        v.ValidateRequired(Me.mtbDateIn)


        If _OldChange Then
            v.ValidateDateMax(mtbDateIn, _DateOldChange, String.Format("Дата внесения в реестр не может быть больше даты внесения в реестр итоговой записи о погашении ({0}).", _DateOldChange.ToShortDateString()))
        End If


        v.ValidateDate(Me.mtbDatePaid, False)
        v.ValidateRequired(Me.mtbDatePaid)
        v.ValidateRequired(Me.txtSumPaid, -1, False)
        ' Archive records need a paid sum of at least 0.01, a non-negative rest and a valid
        ' percent. Otherwise the paid sum must lie between 0.01 and GetSum, which recomputes the
        ' rest on every validation.
        If txtSumPaid.Visible AndAlso Me.txtSumRest.Visible Then
            If _OldChange Then
                v.ValidateCurrency(Me.txtSumPaid, 0.01, Double.MaxValue)
                v.ValidateRequired(Me.txtSumRest, -1, False)
                v.ValidateCurrency(Me.txtSumRest, 0, Double.MaxValue)
                v.ValidateRequired(Me.txtPercent, -1, False)
                v.ValidatePercent(txtPercent)
            ElseIf _rowClaim IsNot Nothing Then
                v.ValidateCurrency(Me.txtSumPaid, 0.01, GetSum)
            End If

        End If

        v.ValidateInteger(Me.txtNumberLine, Int32.MinValue, Int32.MaxValue)

        ' Безусловно убираем ошибку с txtNumberLineNext
        v.MarkValid(Me.txtNumberLineNext)
        If txtNumberLineNext.Enabled Then
            v.ValidateInteger(Me.txtNumberLineNext, Int32.MinValue, Int32.MaxValue)
        End If

        ' Line numbers are required only when the first claim is included; the next-number field
        ' also only while it is enabled.
        If IsClaimInclude Then
            v.ValidateRequired(Me.txtNumberLine, -1, False)
            If txtNumberLineNext.Enabled Then
                v.ValidateRequired(Me.txtNumberLineNext, -1, False)
            End If
        End If

        Return v.Validated
    End Function

    Private Sub CreditorClaimHistoryProps_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles txtSumPaid.TextChanged, txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged, mtbDateIn.TextChanged,
         txtNumberLineNext.TextChanged, txtSumRest.TextChanged, txtPercent.TextChanged
        Try
            If sender Is Me.txtSumPaid Then
                ' Turns every whitespace character, such as a non-breaking group separator, into a
                ' plain space. Errors here are only logged, so a failing check leaves OK in its
                ' last state.
                Me.txtSumPaid.Text = Regex.Replace(Me.txtSumPaid.Text, "\s", " ")
            End If

            btnOk.Enabled = ValidateForm()
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name this runs on text changes. For new entries with loaded history it builds
    ''' the link text "№&lt;number&gt; от &lt;entry date&gt;", taking the number from the
    ''' next-number field when it is visible and enabled, e.g. 15 gives "№15 от " followed by the
    ''' date text.
    ''' </summary>
    Private Sub txtLinkToNext_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumberLine.TextChanged, txtNumberLineNext.TextChanged, mtbDateIn.TextChanged
        If IsNew And _lstHist.Count > 0 Then
            Dim numberLine As String = IIf(Me.txtNumberLineNext.Visible AndAlso Me.txtNumberLineNext.Enabled, Me.txtNumberLineNext.Text, Me.txtNumberLine.Text)
            Me.txtLinkToNext.Text = String.Format("№{0} от {1}", numberLine, Me.mtbDateIn.Text)
        End If
    End Sub

    ''' <summary>
    ''' A paid-date change recomputes the rest for new entries and always revalidates.
    ''' </summary>
    Private Sub txtSumRest_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDatePaid.TextChanged
        If IsNew Then
            Me.txtSumRest.Text = GetNewSumRest()
        End If
        btnOk.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' An entry-date change recomputes the rest for new entries and, once the date is valid,
    ''' fetches the next line number for that date.
    ''' </summary>
    Private Sub txtSumRest_GotFocus1(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDateIn.TextChanged
        If IsNew Then
            Me.txtSumRest.Text = GetNewSumRest()
            If Validation.ValidationContext.DateIsValid(Me.mtbDateIn, False) Then
                GetNextNumberLine(CDate(Me.mtbDateIn.Text))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checking the box moves numbering to the next-number field, locks the current number, sets
    ''' the entry date to today and fetches today's next number. Unchecking restores the stored
    ''' entry date and clears the next number.
    ''' </summary>
    Private Sub chkCreateArch_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCreateArch.CheckedChanged
        Me.lblNumberLineNext.Enabled = chkCreateArch.Checked
        Me.txtNumberLineNext.Enabled = chkCreateArch.Checked
        Me.txtNumberLine.ReadOnly = chkCreateArch.Checked


        Dim rowHist As CreditorRegistryDS.CreditorClaimHistoryRow = _CreditorRegistryDSNew.CreditorClaimHistory(0)
        If chkCreateArch.Checked Then
            Me.mtbDateIn.Text = Date.Now.ToShortDateString
            GetNextNumberLine(Date.Now.Date)

            Me.txtNumberLine.Text = DBCommon.StringDBValue(rowHist, "number_line", DBCommon.DBTypeEnum.String)
        Else
            Me.mtbDateIn.Text = DBCommon.StringDBValue(rowHist, "date_in", DBCommon.DBTypeEnum.Date)

            Me.txtNumberLineNext.Clear()
        End If

    End Sub

    Private Sub txtNote_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumberLineNext.TextChanged
        ' The note is rewritten only when it is empty or ends in an auto-filled "№<digits>;". In
        ' that case only that tag is replaced; any text before it is kept.
        Dim pat As String = "№\d+;\s*$"

        ' E.g. note "Paid №12; " with next number 13 becomes "Paid №13; "; a non-numeric next
        ' number drops the tag.
        If Me.txtNote.Text.Trim.Length = 0 OrElse Regex.IsMatch(txtNote.Text, pat) Then
            Dim id As Long
            Dim userText As String = If(txtNote.Text.Trim.Length = 0, String.Empty, Regex.Replace(txtNote.Text, pat, ""))
            If Not Long.TryParse(txtNumberLineNext.Text, id) Then
                txtNote.Text = userText
            Else
                txtNote.Text = userText & String.Format("№{0}; ", id)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A non-positive result leaves both fields unchanged. Otherwise the number goes to the
    ''' next-number field while it is visible and enabled, and to the line-number field in every
    ''' other case.
    ''' </summary>
    Private Sub GetNextNumberLine(ByVal dateIn As Date)

        Dim nextNumberLine As Long = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(dateIn, _historyId, Nothing)

        If nextNumberLine > 0 Then
            If txtNumberLineNext.Visible AndAlso Me.txtNumberLineNext.Enabled = True Then
                txtNumberLineNext.Text = nextNumberLine.ToString()
            Else
                txtNumberLine.Text = nextNumberLine.ToString()
            End If
        End If
    End Sub

    Private Sub CreditorClaimHistoryProps_Closing(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            ' An exception during the permission check is only logged and saving continues; a
            ' denial sets Cancel and stops.
            If Common.g_IsEnterprise AndAlso Not _
                PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _
                                                       _projectGroup, _
                                                       AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Me.DialogResult = DialogResult.Cancel
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        Try
            Dim rowHist As CreditorRegistryDS.CreditorClaimHistoryRow = _CreditorRegistryDSNew.CreditorClaimHistory(0)

            Dim numberLine As Long
            Dim needCheckNumberLine As Boolean
            ' The number checked is the one that will be saved: the next number when archiving,
            ' otherwise the current one; text that does not parse as Long skips the duplicate
            ' check.
            If chkCreateArch.Checked Then
                needCheckNumberLine = Long.TryParse(txtNumberLineNext.Text, numberLine)
            Else
                needCheckNumberLine = Long.TryParse(txtNumberLine.Text, numberLine)
            End If

            If needCheckNumberLine Then
                Dim dublicateNumLine As Long = 0
                Dim querryDS_first As New CreditorRegistryDS
                CreditorClaimHistoryBO.GetListByQueue(_historyId, querryDS_first, Nothing)
                If chkCreateArch.Checked Then
                    ' When archiving, any row in the queue with that number counts; otherwise the
                    ' edited row itself is excluded by hist_id.
                    dublicateNumLine = querryDS_first.CreditorClaimHistory.Select(String.Format("number_line='{0}'", numberLine)).Length
                Else
                    dublicateNumLine = querryDS_first.CreditorClaimHistory.Select(String.Format("number_line='{0}' AND hist_id<>'{1}'", numberLine, rowHist.hist_id)).Length
                End If

                If dublicateNumLine > 0 Then
                    If Not Alert.OkCancel(Me, String.Format("В очереди уже существует погашение с таким номером записи{0}Продолжить создание?", ControlChars.NewLine)) Then
                        ' Setting DialogResult to None keeps the modal form open so the user can
                        ' correct the values.
                        Me.DialogResult = DialogResult.None
                        Return
                    End If
                End If
            End If

            Dim datesMessage As String = String.Empty
            ' All three date rules are collected into one message, so a single confirmation covers
            ' every conflict.
            Dim prevDate As Date = CreditorClaimHistoryBO.GetPrevDate(rowHist, chkCreateArch.Checked)
            Dim nextDate As Date = CreditorClaimHistoryBO.GetNextDate(rowHist)
            Dim currentDate As Date = CDate(mtbDateIn.Text)


            If (prevDate > currentDate) Then
                datesMessage += "Дата внесения меньше, чем дата внесения предыдущей архивной записи." & ControlChars.NewLine
            End If

            If (nextDate < currentDate) Then
                datesMessage += "Дата внесения больше, чем дата внесения следующей записи." & ControlChars.NewLine
            End If

            If (currentDate < CDate(mtbDatePaid.Text)) Then
                datesMessage += "Дата погашения больше, чем дата внесения записи." & ControlChars.NewLine
            End If

            If datesMessage.Length > 0 AndAlso Not Alert.OkCancel(Me, datesMessage + "Продолжить " + IIf(IsNew, "создание", "сохранение") + "?") Then
                Me.DialogResult = DialogResult.None
                Return
            End If


            If txtNumberLineNext.Enabled Then
                DBCommon.SetDbValue(rowHist, "number_line", txtNumberLineNext.Text, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(rowHist, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.String)
            End If
            DBCommon.SetDbValue(rowHist, "date_paid", mtbDatePaid.Text, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(rowHist, "comment", txtComment.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(rowHist, "note", txtNote.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(rowHist, "link_to_next", txtLinkToNext.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(rowHist, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(rowHist, "sum_paid", txtSumPaid.Text, DBCommon.DBTypeEnum.Currency)

            ' The displayed rest is the amount before this payment, so the stored rest subtracts
            ' the paid sum, e.g. 1,000.00 with 250 paid stores 750.
            Dim NewRest As Double = Double.Parse(txtSumRest.Text, System.Globalization.NumberStyles.Currency)
            DBCommon.SetDbValue(rowHist, "sum_rest", CStr(NewRest - rowHist.sum_paid), DBCommon.DBTypeEnum.Currency)

            ' The percent box holds a percentage, so 12.5 is stored as 0.125.
            rowHist.percent = Decimal.Parse(txtPercent.Text) / 100

            If IsNew Then
                ' Keeping the returned id makes IsNew false and lets HistoryId report the created
                ' row.
                _historyRowId = CreditorClaimHistoryBO.Create(_CreditorRegistryDSNew, Nothing)

                ' The optional outgoing transaction copies the amount, comment and paid date, and
                ' is linked to the claim.
                If chkAddOutcomeOnClaimHistory.Checked Then
                    Dim newPay As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(ds)
                    newPay.amount = rowHist.sum_paid
                    newPay.notes = rowHist.comment
                    newPay.payment_date = rowHist.date_paid
                    newPay.transaction_date = rowHist.date_paid
                    newPay.cur_claim_id = _historyId
                    AccessInspector.SetRowAuthor(newPay, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
                    ds.AccountTransaction.AddAccountTransactionRow(newPay)
                End If
            Else
                ' Passes the edited row, the unedited copy and the archive flag, so the business
                ' layer can tell what changed and whether to archive.
                CreditorClaimHistoryBO.Update(rowHist, _CreditorRegistryDSOld.CreditorClaimHistory(0), chkCreateArch.Checked, _CreditorRegistryDSNew)
            End If

        Catch ex As Exception
            Me.DialogResult = Windows.Forms.DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Handles Click, not focus: only the first click after gaining focus selects all the text, and
    ''' later clicks place the caret normally until LostFocus resets the flag.
    ''' </summary>
    Private Sub txtPercent_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPercent.Click
        If m_needCheckFirst = False Then Me.txtPercent.SelectAll()
        m_needCheckFirst = True
    End Sub
    Private Sub txtPercent_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPercent.LostFocus
        m_needCheckFirst = False
    End Sub

    ''' <summary>
    ''' Assigned only in the constructor and only in enterprise mode; it is Nothing otherwise.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
End Class
End Namespace
