' Windows Forms dialog that edits an AccountSummarySettings object for the account summary. The
' constructor copies the settings into the controls and builds the link text listing the accounts.
' The checkbox and radio handlers keep related controls consistent while the user edits. On OK,
' the date fields are validated first, an analytics event may be sent, and only then are the
' control values written back into the same settings object, which callers read through
' FilterSettings.
Imports GARTARO.Domain
Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Data.AccountDS
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Public Class AccountSummaryFilterForm

  ''' <summary>
  ''' The {0} placeholder receives the comma-separated account names built by
  ''' GetVisibleAccountsText.
  ''' </summary>
  Private Const VisibleAccountsTextFormat As String = "Показывать движения средств в учетных группах: {0}"
  Private ReadOnly badValueColor As Color
  ''' <summary>
  ''' Taken from mtbDateBegin after InitializeComponent, so DateFilterIsValid can restore either
  ''' date box to its original colour once a bad value is corrected.
  ''' </summary>
  Private ReadOnly normalBackColor As Color

  ''' <summary>
  ''' Stays Nothing until the user toggles cbShowFirst50Rows, so btnOk_Click can tell a real user
  ''' change from the initial load.
  ''' </summary>
  Private showFirst50RowsState As Boolean?
  ''' <summary>
  ''' The instance passed to the constructor is kept and changed in place by InitFilter;
  ''' FilterSettings returns this same object.
  ''' </summary>
  Private currentSettings As AccountSummarySettings

  ''' <summary>
  ''' Loaded lazily by GetAccountDS and replaced after the account list dialog closes.
  ''' </summary>
  Private accountData As AccountDS
  Sub New(ByVal accountSummarySettings As AccountSummarySettings)

    ' Этот вызов является обязательным для конструктора форм Windows Forms.
    InitializeComponent()

    ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    currentSettings = accountSummarySettings
    InitFilterData()

    badValueColor = OBVEVO.Common.CS.ValidationContext.GetBadValueColor()
    normalBackColor = mtbDateBegin.BackColor

    InitLink()
  End Sub

  Public ReadOnly Property FilterSettings() As AccountSummarySettings
    Get
      Return currentSettings
    End Get
  End Property

  Public ReadOnly Property GetAccountDS() As AccountDS
    Get
      If accountData Is Nothing Then
        accountData = OBVEVO.Data.BO.AccountBO.GetAccountsByManProcIdAndShowInAccountingSummary(FilterSettings.ManProcId, True, Nothing)
      End If
      Return accountData
    End Get
  End Property

  Private Sub InitFilterData()
    SuspendLayout()

    cbShowForAllTime.Checked = currentSettings.ShowForAllTime
    ' A missing DateBegin leaves the masked box empty, which DateFilterIsValid treats as an open
    ' start; DateEnd is not nullable and is always shown.
    If currentSettings.DateBegin.HasValue Then
      mtbDateBegin.Text = currentSettings.DateBegin.Value.Date.ToString("dd.MM.yyyy")
    End If
    mtbDateEnd.Text = currentSettings.DateEnd.Date.ToString("dd.MM.yyyy")

    cbShowIncomes.Checked = currentSettings.ShowIncomes
    cbShowOutcomes.Checked = currentSettings.ShowOutcomes
    cbShowUnacceptedOutcomes.Checked = currentSettings.ShowUnacceptedOutcomes
    cbShowFirst50Rows.Checked = currentSettings.ShowFirst50Rows
    ' Setting the checkbox above raises its CheckedChanged handler when the value changes, so the
    ' state is cleared here to discard that programmatic change.
    showFirst50RowsState = Nothing

    If currentSettings.UseShowAllSettings Then
      radShowAll.Checked = True
      ' Called directly because a RadioButton raises CheckedChanged only on a real change, so the
      ' control states might otherwise never be applied.
      radShowAll_CheckedChanged(Me, EventArgs.Empty)
    Else
      radSettings.Checked = True
      radSettings_CheckedChanged(Me, EventArgs.Empty)
    End If

    ' Setting cbShowForAllTime above ran CheckDateEvent, which ignores the radio mode, so the date
    ' controls are recomputed with both conditions.
    mtbDateBegin.Enabled = (Not cbShowForAllTime.Checked) AndAlso radSettings.Checked
    mtbDateEnd.Enabled = (Not cbShowForAllTime.Checked) AndAlso radSettings.Checked
    datePickerBegin.Enabled = (Not cbShowForAllTime.Checked) AndAlso radSettings.Checked
    datePickerEnd.Enabled = (Not cbShowForAllTime.Checked) AndAlso radSettings.Checked

    ResumeLayout()
  End Sub

  Private Function DateFilterIsValid() As Boolean
    Dim result As Boolean = True

    ' In all-time or show-all mode the dates are ignored and the result stays True.
    If Not cbShowForAllTime.Checked AndAlso Not radShowAll.Checked Then

      Dim beginDateIsvalid As Boolean = OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbDateBegin, False)
      Dim endDateIsValid As Boolean = OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbDateEnd, False)

      ' This is the mask's empty display for dd.MM.yyyy; a blank begin date is allowed, so only
      ' the end date is checked.
      If mtbDateBegin.Text = "  .  ." Then
        If endDateIsValid Then
          mtbDateEnd.BackColor = normalBackColor
        Else
          mtbDateEnd.BackColor = badValueColor
          result = False
        End If
      Else
        If beginDateIsvalid Then
          mtbDateBegin.BackColor = normalBackColor
        Else
          mtbDateBegin.BackColor = badValueColor
          result = False
        End If

        If endDateIsValid Then
          mtbDateEnd.BackColor = normalBackColor
        Else
          mtbDateEnd.BackColor = badValueColor
          result = False
        End If

        ' For example, a begin day of the 10th and an end day of the 1st of the same month both
        ' parse, but begin > end, so both boxes turn red and the result is False.
        If beginDateIsvalid AndAlso endDateIsValid Then
          If Date.Parse(mtbDateBegin.Text) > Date.Parse(mtbDateEnd.Text) Then
            mtbDateBegin.BackColor = badValueColor
            mtbDateEnd.BackColor = badValueColor
            result = False
          End If
        End If
      End If

    End If
    Return result
  End Function

  ''' <summary>
  ''' Must run only after DateFilterIsValid returned True, because the end date is parsed without a
  ''' further check.
  ''' </summary>
  Private Sub InitFilter()
    currentSettings.ShowIncomes = cbShowIncomes.Checked
    currentSettings.ShowOutcomes = cbShowOutcomes.Checked
    currentSettings.ShowUnacceptedOutcomes = cbShowUnacceptedOutcomes.Checked
    ' Both bank commission flags are set to True whatever the controls show.
    currentSettings.ShowPaymentsWithoutBankCommision = True
    currentSettings.ShowOutcomesOnBankCommision = True
    currentSettings.ShowFirst50Rows = cbShowFirst50Rows.Checked

    currentSettings.ShowForAllTime = cbShowForAllTime.Checked
    currentSettings.UseShowAllSettings = radShowAll.Checked

    If Not currentSettings.UseShowAllSettings Then
      If Not currentSettings.ShowForAllTime Then

        Dim isValid As Boolean = OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbDateBegin, False)
        If isValid Then
          currentSettings.DateBegin = Date.Parse(mtbDateBegin.Text).Date
        Else
          ' A blank or invalid begin date clears DateBegin, giving an open start.
          currentSettings.DateBegin = Nothing
        End If

        currentSettings.DateEnd = Date.Parse(mtbDateEnd.Text).Date

      Else
        currentSettings.DateBegin = Nothing
      End If
    Else
      ' Show-all mode forces ShowForAllTime to True even if the checkbox is unchecked, and the
      ' stored dates are left as they were.
      currentSettings.ShowForAllTime = True
    End If
  End Sub

  Private Sub CheckDateEvent(sender As Object, e As EventArgs) Handles cbShowForAllTime.CheckedChanged
    datePickerBegin.Enabled = Not cbShowForAllTime.Checked
    datePickerEnd.Enabled = Not cbShowForAllTime.Checked

    mtbDateBegin.Enabled = Not cbShowForAllTime.Checked
    mtbDateEnd.Enabled = Not cbShowForAllTime.Checked
  End Sub

  ''' <summary>
  ''' If validation fails, DialogResult is not set, so the dialog stays open with the bad fields
  ''' highlighted.
  ''' </summary>
  Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
    If DateFilterIsValid() Then

      ' showFirst50RowsState gets a value only when the user toggles the checkbox. Analytics is
      ' therefore sent only after that event has fired, and only in custom settings mode.
      If showFirst50RowsState.HasValue AndAlso Not radShowAll.Checked Then
        SendGoogleAnalyticEvent()
      End If

      InitFilter()
      DialogResult = DialogResult.OK
    End If
  End Sub

  Private Sub SendGoogleAnalyticEvent()
    Dim eventName As String = String.Empty
    ' Reading Value is valid here because the only caller checks HasValue first.
    If showFirst50RowsState.Value Then
      eventName = "Последние 50 записей поставить галку"
    Else
      eventName = "Последние 50 записей снять галку"
    End If

    OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction(
      "Денежные операции", "Показывать последние 50 записей", eventName)
  End Sub

  ''' <summary>
  ''' Together with the next handler, this keeps the rule that unaccepted outcomes are shown only
  ''' when outcomes are shown; each change raises the other handler, whose condition is then already
  ''' false, so the calls stop.
  ''' </summary>
  Private Sub cbShowOutcomes_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowOutcomes.CheckedChanged
    If Not cbShowOutcomes.Checked Then
      cbShowUnacceptedOutcomes.Checked = False
    End If
  End Sub

  Private Sub cbShowUnacceptedOutcomes_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowUnacceptedOutcomes.CheckedChanged
    If cbShowUnacceptedOutcomes.Checked AndAlso Not cbShowOutcomes.Checked Then
      cbShowOutcomes.Checked = True
    End If
  End Sub

  Private Sub cbShowFirst50Rows_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowFirst50Rows.CheckedChanged
    showFirst50RowsState = cbShowFirst50Rows.Checked
  End Sub

  Private Sub radSettings_CheckedChanged(sender As Object, e As EventArgs) Handles radSettings.CheckedChanged
    Dim checked As Boolean = True
    SetControlsStatus(checked)
  End Sub

  Private Sub radShowAll_CheckedChanged(sender As Object, e As EventArgs) Handles radShowAll.CheckedChanged
    Dim checked As Boolean = False
    SetControlsStatus(checked)
  End Sub

  ''' <summary>
  ''' Show-all mode passes False and disables every filter control. Custom mode passes True, and the
  ''' date controls then also follow the all-time checkbox.
  ''' </summary>
  Private Sub SetControlsStatus(ByVal enabled As Boolean)
    cbShowFirst50Rows.Enabled = enabled

    mtbDateBegin.Enabled = enabled AndAlso (Not cbShowForAllTime.Checked)
    datePickerBegin.Enabled = enabled AndAlso (Not cbShowForAllTime.Checked)
    mtbDateEnd.Enabled = enabled AndAlso (Not cbShowForAllTime.Checked)
    datePickerEnd.Enabled = enabled AndAlso (Not cbShowForAllTime.Checked)

    cbShowForAllTime.Enabled = enabled
    pnlShowPayments.Enabled = enabled
  End Sub

  Private Function GetVisibleAccountsText() As String
    Dim sb As New StringBuilder()
    ' Rows whose show-in-summary flag is false and rows whose account name is empty are skipped,
    ' and names are joined with ", ".
    For Each r As AccountDS.AccountRow In GetAccountDS.Account
      If r.is_show_in_accounting_summary Then
        Dim text As String = AccountingAllController2.GetAccountName(r)
        If Not String.IsNullOrEmpty(text) Then
          If sb.Length > 0 Then
            sb.Append(", ")
          End If
          sb.Append(text)
        End If
      End If
    Next
    Return String.Format(VisibleAccountsTextFormat, sb.ToString())
  End Function

  Private Sub InitLink()
    linkVisibleAccounts.Text = GetVisibleAccountsText()
  End Sub

  Private Sub LinkLabel_Clicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkVisibleAccounts.LinkClicked
    Dim form As AccountListForm = New AccountListForm(FilterSettings.ManProcId)
    form.ShowDialog(Me)
    ' The cache field is assigned directly instead of going through GetAccountDS, because the
    ' property would return the old cached data, and the link text is then rebuilt from the new
    ' rows.
    accountData = OBVEVO.Data.BO.AccountBO.GetAccountsByManProcIdAndShowInAccountingSummary(FilterSettings.ManProcId, True, Nothing)
    InitLink()

    Interop.Datamart.DMStatisticSender.Instance.SendStatistic(
          String.Empty, String.Empty, String.Empty,
          Interop.Datamart.DMStatisticSections.ClickByLinkOnFormAccountSummaryGridFilter)
  End Sub

End Class
End Namespace
