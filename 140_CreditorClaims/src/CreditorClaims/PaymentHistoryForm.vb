' Provides a dialog that creates or edits one payment entry in the history of a creditor claim
' held in a shared CreditorRegistryDS. On load, InitDataFromDeal picks or creates the history row
' and computes the remaining claim amount. FillFormByHistory then copies the row into the
' controls, and ValidateForm gates the OK button. Text edits re-run validation. OK checks edit
' permission in enterprise mode and writes the controls back into the row, which the caller reads
' through HistRow and NeedAddOutcome.
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports OBVEVO.Common
Imports OBVEVO.Data

Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace CreditorClaims
Public Class PaymentHistoryForm
    Inherits Form

    Private Shared ReadOnly LOG As log4net.ILog = log4net.LogManager.GetLogger( _
        MethodInfo.GetCurrentMethod().DeclaringType)

    Private ReadOnly projectGroup As GARTARO.Domain.ProjectGroup

    Private ReadOnly manProcId As Guid
    Private ReadOnly _historyId As Guid

    ''' <summary>
    ''' Replaced by the caller's dataset in the public constructor, so edits land in the caller's
    ''' tables.
    ''' </summary>
    Private ReadOnly CreditorRegistryDS As CreditorRegistryDS = New CreditorRegistryDS

    ''' <summary>
    ''' Upper limit for the paid sum and the value shown as the remainder; set in InitDataFromDeal
    ''' and, for linked entries, by each paid-sum edit.
    ''' </summary>
    Private rest As Decimal

    Private historyRow As CreditorRegistryDS.CreditorClaimHistoryRow

    ''' <summary>
    ''' The first claim row of the dataset, or Nothing when the CreditorClaim table is empty.
    ''' </summary>
    Private ReadOnly Property ClaimRow() As CreditorRegistryDS.CreditorClaimRow
        Get
            Return Linq.Enumerable.FirstOrDefault(Of CreditorRegistryDS.CreditorClaimRow)(Me.CreditorRegistryDS.CreditorClaim)
        End Get
    End Property

    Private ReadOnly Property IsNew() As Boolean
        Get
            ' An omitted historyId defaults to Guid.Empty, which means a new entry.
            Return (Me._historyId = Guid.Empty)
        End Get
    End Property

    Public ReadOnly Property HistRow() As CreditorRegistryDS.CreditorClaimHistoryRow
        Get
            Return Me.historyRow
        End Get
    End Property

    Public ReadOnly Property NeedAddOutcome() As Boolean
        Get
            Return Me.chkAddOutcome.Checked
        End Get
    End Property

    ''' <summary>
    ''' True only when both rows exist, neither id is null, and the entry's non-empty outcome_id
    ''' equals the claim's transaction_id.
    ''' </summary>
    Private ReadOnly Property HistIsLinkedWithClaim() As Boolean
        Get
            Return ((((Not Me.HistRow Is Nothing) AndAlso (Not Me.ClaimRow Is Nothing)) AndAlso ((Not Me.HistRow.Isoutcome_idNull) AndAlso (Not Me.ClaimRow.Istransaction_idNull))) AndAlso ((Me.HistRow.outcome_id <> Guid.Empty) AndAlso Me.HistRow.outcome_id.Equals(Me.ClaimRow.transaction_id)))
        End Get
    End Property

    ''' <summary>
    ''' Shared by the public constructor so the designer controls exist before any field is set.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal registry As CreditorRegistryDS, ByVal manProcId As Guid, Optional ByVal historyId As Guid = Nothing)
        Me.New()
        Me.CreditorRegistryDS = registry
        Me._historyId = historyId
        Me.manProcId = manProcId

        ' The project group is loaded only in enterprise mode, and btnOk_Click checks permissions
        ' against it only then.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            Me.projectGroup = ProjectGroupController.Instance.GetByManProcId(Me.manProcId)
        End If
    End Sub

#Region "Form events"

    ''' <summary>
    ''' InitDataFromDeal must run first because it sets historyRow and rest, which FillFormByHistory
    ''' and ValidateForm read; any failure shows the error and closes the dialog.
    ''' </summary>
    Private Sub FormCreditorClaimHistoryProps_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Cursor = Cursors.WaitCursor
        If Me.IsNew Then
            ' The extra height makes room for the add-outcome checkbox, which is offered only for
            ' new entries.
            Me.Height = (Me.Height + 20)
            Me.chkAddOutcome.Visible = True
        End If
        Try
            Me.InitDataFromDeal()
            Me.FillFormByHistory()
            Me.ValidateForm()
        Catch exception As Exception
            Alert.ShowErrorBox(exception)
            Me.Close()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click

        ' проверка прав доступа для редактирования
        Try
            ' A denied permission or a failing check sets Cancel, so nothing from the controls is
            ' written into the row.
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.projectGroup, AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Return
            End If

        Catch ex As Exception
            LOG.Error(ex)
            Alert.ShowErrorBox(ex)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Return
        End Try

        Try
            DBCommon.SetDbValue(Me.HistRow, "date_paid", Me.mtbDatePaid.Text, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(Me.HistRow, "comment", Me.txtComment.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(Me.HistRow, "sum_paid", Me.txtSumPaid.Text, DBCommon.DBTypeEnum.Currency)
            DBCommon.SetDbValue(Me.HistRow, "sum_rest", Me.txtSumRest.Text, DBCommon.DBTypeEnum.Currency)
            ' Makes the entry its own root.
            Me.HistRow.root_id = Me.HistRow.hist_id
        Catch exception As Exception
            ' Resetting to None keeps the modal dialog open so the user can correct the input that
            ' failed to convert.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Alert.ShowErrorBox(exception)
        End Try
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDatePaid.TextChanged, txtSumPaid.TextChanged, txtSumRest.TextChanged
        Try
            If (sender Is Me.txtSumPaid) Then
                ' Turns every whitespace character, such as a non-breaking group separator, into a
                ' plain space before the value is parsed.
                Me.txtSumPaid.Text = Regex.Replace(Me.txtSumPaid.Text, "\s", " ")
                If Me.HistIsLinkedWithClaim Then
                    ' For an entry linked to the claim's transaction, the remainder follows the
                    ' paid sum, so the upper bound in ValidateForm never rejects it; a non-numeric
                    ' text throws here and is only logged.
                    Me.rest = CDec(Me.txtSumPaid.Text)
                    Me.txtSumRest.Text = Me.txtSumPaid.Text
                End If

            End If
            Me.ValidateForm()
        Catch exception As Exception
            LOG.Error("Error", exception)
            Me.ValidateForm()
        End Try
    End Sub

    Private Sub mtbDatePaid_Entered(ByVal sender As MaskedTextBox, ByVal e As EventArgs) Handles mtbDatePaid.Enter
        ' When the mask shows no digits, the caret is moved to the start after focus handling
        ' finishes, so typing begins at the first position.
        If (sender.Text = "  .  .") Then
            Me.BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub
#End Region

#Region "Methods"

    Private Sub FillFormByHistory()
        Me.mtbDatePaid.Text = DBCommon.StringDBValue(Me.HistRow, "date_paid", DBCommon.DBTypeEnum.Date)
        Me.txtSumPaid.Text = DBCommon.StringDBValue(Me.HistRow, "sum_paid", DBCommon.DBTypeEnum.Currency)
        ' Shows the computed remainder rather than the stored sum_rest.
        Me.txtSumRest.Text = Me.rest.ToString("#,0.00")
        Me.txtComment.Text = DBCommon.StringDBValue(Me.HistRow, "comment", DBCommon.DBTypeEnum.String)
    End Sub

    Private Sub InitDataFromDeal()
        ' Totals sum_paid over every history row in the dataset and counts null sums as zero.
        Dim sum As Decimal = Linq.Enumerable.Sum(Of CreditorRegistryDS.CreditorClaimHistoryRow)(Me.CreditorRegistryDS.CreditorClaimHistory, _
            Function(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Decimal
                If Not row.Issum_paidNull Then
                    Return row.sum_paid
                End If
                Return Decimal.Zero
            End Function)
        If Me.IsNew Then
            Me.historyRow = BO.CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(Me.CreditorRegistryDS)
            ' Only a positive line number is stored; otherwise number_line keeps the row's
            ' default.
            Dim line As Long = BO.CreditorClaimHistoryBO.GetNextNumberLineAndExclude(DateTime.Now.Date, Me.ClaimRow.claim_id, Nothing)
            If (line > 0) Then
                Me.HistRow.number_line = line
            End If
            Me.HistRow.claim_id = Me.ClaimRow.claim_id
            Me.HistRow.date_in = DateTime.Now
            Me.HistRow.date_paid = Me.HistRow.date_in
            Me.HistRow.sum_paid = Decimal.Zero
            ' Example: a claim of 1000 with existing payments of 300 and 200 leaves rest = 500,
            ' which caps the new payment.
            Me.rest = (Me.ClaimRow.claim_sum - sum)
            ' The row is added to the table as soon as the form loads, before OK is pressed.
            Me.CreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(Me.HistRow)
        Else
            Me.historyRow = Me.CreditorRegistryDS.CreditorClaimHistory.FindByhist_id(Me._historyId)
            ' This entry's own payment is already inside sum, so it is added back: editing the 200
            ' payment above gives 1000 - 500 + 200 = 700.
            Me.rest = ((Me.ClaimRow.claim_sum - sum) + Me.HistRow.sum_paid)
        End If
    End Sub

    Private Function ValidateForm() As Boolean
        Dim context As New Validation.ValidationContext(Me.tipValidation)
        context.ValidateRequired(Me.mtbDatePaid)
        context.ValidateDate(Me.mtbDatePaid, False)
        ' The date may not precede the claim date unless the entry is linked to the claim's
        ' transaction.
        If ((Not Me.ClaimRow Is Nothing) AndAlso ((Not Me.ClaimRow.Isclaim_dateNull) AndAlso (Not Me.HistIsLinkedWithClaim))) Then
            context.ValidateDateMin(Me.mtbDatePaid, Me.ClaimRow.claim_date, "Дата погашения не может быть раньше, чем дата возникновения требования")
        End If
        context.ValidateRequired(Me.txtSumPaid, -1, False)
        ' The paid sum must lie between 0.01 and the remainder, for example 0.01 to 500 for the
        ' new entry above.
        context.ValidateCurrency(Me.txtSumPaid, 0.01, CDbl(Me.rest))
        Me.btnOk.Enabled = context.Validated
        Return context.Validated
    End Function

#End Region

End Class
End Namespace
