' Shows a dialog that computes interest on a creditor claim. On load it reads the claim and its
' total, either the referenced claim or its claim group. It subtracts the payments recorded in
' that total's history to get the outstanding balance, and fills in the rate and a default period.
' Each text edit re-runs validation, which enables or disables OK. OK turns the period and rate
' into a day count and an interest amount via CreditorClaimBO, stores them in public fields for
' the caller, and shows the calculation log.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Analytics
Imports sys = System
Imports st = System.Text

Namespace CreditorClaims
Public Class PercentCalculateForm
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(PercentCalculateForm))
    ''' <summary>
    ''' These results are set only in btnOK_Click and stay 0 if OK is never pressed.
    ''' </summary>
    Public InterestAmount As Double = 0
    Public PercentValue As Decimal = 0
    Public DayCount As Integer = 0
    Private _claim_id As Guid = Guid.Empty
    Private man_proc_id As Guid = Guid.Empty
    ''' <summary>
    ''' Shared between load and calculation: FillTextBox loads the claim and its history rows here,
    ''' and btnOK_Click passes the same dataset to PercentCalculate.
    ''' </summary>
    Private dsCreditorClaim As New CreditorRegistryDS

    Public Sub New()
        InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' FillTextBox reads both ids during Load, so the parameterless constructor leaves them as
    ''' Guid.Empty.
    ''' </summary>
    Public Sub New(ByVal one_claim_id As Guid, ByVal one_man_proc_id As Guid)
        Me.New()
        _claim_id = one_claim_id
        man_proc_id = one_man_proc_id
    End Sub

    Private Sub ValidateControls_SumOrPercentOrPeriod(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaim.TextChanged, txtPercRate.TextChanged, _
       txtDateBeginPeriod.TextChanged, txtDateEndPeriod.TextChanged
        Try
            ' Any exception from validation is logged and leaves the OK button in its current
            ' state.
            btnOK.Enabled = ValidateControls_SumOrPercentOrPeriod()
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub

    Private Function ValidateControls_SumOrPercentOrPeriod() As Boolean
        Dim context As New Validation.ValidationContext(tipValidation)

        context.ValidateRequired(txtPercRate, -1, False)
        context.ValidatePercent(txtPercRate)
        context.ValidateDate(txtDateBeginPeriod, False)
        context.ValidateRequired(txtDateBeginPeriod, -1, False)
        context.ValidateDate(txtDateEndPeriod, False)
        context.ValidateRequired(txtDateEndPeriod, -1, False)

        Dim dtDateBegin As Date

        ' The range check runs only when the begin date parses; ValidateDate above already flags a
        ' bad begin date.
        If Date.TryParse(txtDateBeginPeriod.Text, dtDateBegin) Then
            'датабег должна быть меньше датаэнд
            context.ValidateDateRangeGT(txtDateBeginPeriod, txtDateEndPeriod, "Дата начала периода начисления процентов не может быть больше даты конца периода.", "Дата конца периода начисления процентов не может быть меньше, чем дата начала периода.")
        End If

        Return context.Validated

    End Function

    Private Function FillTextBox() As Boolean
        CreditorClaimBO.GetById(_claim_id, dsCreditorClaim, Nothing)

        ' Indexing row 0 assumes GetById returned the claim; an empty table throws here.
        Dim CreditorClaim As CreditorRegistryDS.CreditorClaimRow = dsCreditorClaim.CreditorClaim(0)

        Dim dsItogCredClaim As New CreditorRegistryDS

        ' Both branches look up claim_ref_id; with no group id the referenced claim itself is the
        ' total, otherwise the group's total claim is fetched.
        If CreditorClaim.Isclaim_group_idNull Then
            CreditorClaimBO.GetById(CreditorClaim.claim_ref_id, dsItogCredClaim, Nothing)
        Else
            dsItogCredClaim = CreditorClaimBO.GetByClaimGroupId(CreditorClaim.claim_ref_id, Nothing)
        End If

        txtClaimSum.Text = Util.FormatCurrency(dsItogCredClaim.CreditorClaim(0).claim_sum)
        ' Clearing first keeps earlier history rows from being counted again; Date.MaxValue takes
        ' the whole history.
        dsCreditorClaim.CreditorClaimHistory.Clear()

        CreditorClaimHistoryBO.GetListByClaimID(dsItogCredClaim.CreditorClaim(0).claim_id, Date.MaxValue, dsCreditorClaim, Nothing)

        Dim Sum As Double = 0
        Dim Paid As Double = 0

        ' Example: claim sum 1000 with payments 200 and 300 gives txtClaim 1000, txtPaid 500 and a
        ' balance of 500 in txtClaimSum.
        If IsNumeric(txtClaimSum.Text) Then
            Sum = Util.ParseCurrency(txtClaimSum.Text)
        End If

        For Each row As CreditorRegistryDS.CreditorClaimHistoryRow In dsCreditorClaim.CreditorClaimHistory
            Paid += Convert.ToDouble(row.sum_paid)
        Next

        txtClaimSum.Text = Util.FormatCurrency(Sum - Paid)
        txtPaid.Text = Util.FormatCurrency(Paid)
        txtClaim.Text = Util.FormatCurrency(Sum)
        txtPercRate.Text = String.Format("{0:P}", CreditorClaim.perc_rate)

        Dim dsManagerTask As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(man_proc_id)
        Dim proc_date As Date

        ' proc_start_resolute wins over procedure_start when both are present.
        If dsManagerTask.ManagerProcedure.Count > 0 Then
            If Not dsManagerTask.ManagerProcedure(0).Isproc_start_resoluteNull Then
                proc_date = dsManagerTask.ManagerProcedure(0).proc_start_resolute
            ElseIf Not dsManagerTask.ManagerProcedure(0).Isprocedure_startNull Then
                proc_date = dsManagerTask.ManagerProcedure(0).procedure_start
            End If
        End If

        ' A claim with no registry inclusion date cannot accrue interest; returning False makes
        ' the Load handler close the form.
        If dsItogCredClaim.CreditorClaim(0).Isdate_inNull Then
            Alert.Warning(Me, "Проценты не будут начислены по требованию, не включенному в реестр требований кредиторов")
            Return False
        Else

            Dim redDateIN As Date = dsItogCredClaim.CreditorClaim(0).date_in

            ' The period starts at the earlier of the registry inclusion date and the procedure
            ' start. proc_date stays at Date's default if no procedure row or start date exists,
            ' and then the inclusion date is used.
            If proc_date = Date.MinValue OrElse redDateIN < proc_date Then
                txtDateBeginPeriod.Text = redDateIN.ToShortDateString
            Else
                txtDateBeginPeriod.Text = proc_date.ToShortDateString
            End If

            txtDateEndPeriod.Text = Date.Now.ToShortDateString
            Return True
        End If
    End Function


    Private Sub PercentCalculateForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Closing here means the dialog never shows for a claim outside the registry.
        If Not FillTextBox() Then Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim date_start As Date = Date.Parse(txtDateBeginPeriod.Text)
        Dim date_end As Date = Date.Parse(txtDateEndPeriod.Text)

        DayCount = CreditorClaimBO.DifferenceTwoDate(date_start, date_end)
        ' The rate is stored as a fraction: text "12.50%" becomes 12.50, then 0.125 after dividing
        ' by 100 and rounding to four places.
        PercentValue = Math.Round(Decimal.Divide(CDec(txtPercRate.Text.Replace("%", "")), 100), 4)
        Dim resStr As String = ""
        ' resStr receives the calculation's text log, which the viewer below displays.
        Me.InterestAmount = CreditorClaimBO.PercentCalculate(date_start, date_end, PercentValue, dsCreditorClaim, resStr)

        Dim view As New FormViewLog("Начисление процентов", resStr, True)

        view.ShowDialog()
    End Sub

End Class
End Namespace
