' Implements a dialog that moves one creditor claim row into another registry under a chosen queue
' and variant, with a date and reason. The constructor stores the source row and user, and fills
' the fields only when a row is given. Each edit re-runs validation to enable OK. Clicking OK
' moves the claim and any claims sharing its group, then writes two log entries and saves them.
' Any exception is shown to the user and the dialog's result is reset.
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Domain
Imports OBVEVO.Data.BO
Imports OBVEVO.Common.Validation

Namespace CreditorClaims
Public Class MoveClaimForm2
    ''' <summary>
    ''' Выбранное требования кредитора в РЖП
    ''' </summary>
    Private _CreditorClaimRowBuilding As CreditorRegistryDS.CreditorClaimRow
    ''' <summary>
    ''' Новое требование кредитора в РТК
    ''' </summary>
    Private _CreditorClaimRowRegistry As CreditorRegistryDS.CreditorClaimRow
    ''' <summary>
    ''' Текущий пользователь
    ''' </summary>
    Private _UserId As Guid
    ''' <summary>
    ''' Дата переноса требования в РТК
    ''' </summary>
    Private _date As DateTime

    ''' <summary>
    ''' Инициализирует форму
    ''' </summary>
    ''' <param name="claimRow">Требование кредитора в РЖП</param>
    ''' <param name="userId">Текущий пользователь</param>
    Public Sub New(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow, ByVal userId As Guid)

        MyBase.New()

        InitializeComponent()

        _CreditorClaimRowBuilding = claimRow
        _UserId = userId

        ' With no row, Init is skipped, so the combo stays empty and the OK button keeps its
        ' designer state.
        If _CreditorClaimRowBuilding IsNot Nothing Then
            Init()
        End If
    End Sub

    ''' <summary>
    ''' Заполнение полей и подрузка данных
    ''' </summary>
    Private Sub Init()
        ' The combo offers exactly these four queue/variant pairs, and each item shows its
        ' nominative queue name.
        cbClaim.Items.Add(New ClaimQueueItem(10, 1, True))
        cbClaim.Items.Add(New ClaimQueueItem(10, 2, True))
        cbClaim.Items.Add(New ClaimQueueItem(3, 1, True))
        cbClaim.Items.Add(New ClaimQueueItem(3, 2, True))

        ' Whether the validation marker is shown depends only on the value that GetWindowsVersion
        ' returns.
        pvClaim.Visible = (WinVersion.GetWindowsVersion() = 9)

        txtDate.Text = DateTime.Now.ToShortDateString
        txtCreditor.Text = _CreditorClaimRowBuilding._name
        txtClaimSum.Text = Util.FormatCurrency(_CreditorClaimRowBuilding.building_sum)
        ' This is checked once here because the TextChanged handlers fire only on later edits.
        bOk.Enabled = CanBtnOkEnabled()
    End Sub

    ''' <summary>
    ''' A single handler covers date, reason, marker visibility and combo text, so OK reflects every
    ''' required input.
    ''' </summary>
    Private Sub txtChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.TextChanged, txtReason.TextChanged, pvClaim.VisibleChanged, cbClaim.TextChanged
        bOk.Enabled = CanBtnOkEnabled()
    End Sub

    Private Function CanBtnOkEnabled() As Boolean
        Dim context As New ValidationContext(tipValidation)
        ' The combo's required-check result is passed to the marker so it can flag the combo
        ' visually, and the same check still counts toward Validated.
        pvClaim.ControlValidate(context.ValidateRequired(cbClaim, -1, False))
        context.ValidateRequired(txtDate)
        context.ValidateDate(txtDate, False)
        context.ValidateRequired(txtReason, -1, False)
        Return context.Validated
    End Function

    ''' <summary>
    ''' Перенос требования из РЖП в РТК
    ''' </summary>
    Private Sub MoveClaim()
        Try
            'Получение даты переноса
            Dim queue As ClaimQueueItem = cbClaim.SelectedItem
            ' The date is parsed from the short-date text that CanBtnOkEnabled has already
            ' validated.
            _date = Util.ParseDate(txtDate.Text, Util.DateFormat.DateShort)
            Dim reason As String = txtReason.Text

            'Запись происходит в таблице требований созданной записи требования в РЖП
            Dim leadId, claimId As Long
            Dim claimGuid As Guid = Guid.Empty
            ' The returned row is kept for logging, and the leadId, claimId and claimGuid
            ' variables are passed again unchanged for every grouped claim below.
            _CreditorClaimRowRegistry = CreditorClaimBO.MoveToRegistryFromBuilding(_CreditorClaimRowBuilding, queue.QueueCode, queue.Variant, _date, reason, leadId, claimId, claimGuid)

            'Требования, включенного в очередь в ходе объединения
            If Not _CreditorClaimRowBuilding.Isclaim_group_idNull Then
                Dim cc As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupId(_CreditorClaimRowBuilding.claim_group_id, Nothing)
                For Each c As CreditorRegistryDS.CreditorClaimRow In cc.CreditorClaim
                    ' The selected claim was already moved above, so it is skipped here to avoid
                    ' moving it twice.
                    If c.claim_id <> _CreditorClaimRowBuilding.claim_id Then
                        CreditorClaimBO.MoveToRegistryFromBuilding(c, queue.QueueCode, queue.Variant, _date, reason, leadId, claimId, claimGuid)
                    End If
                Next c
            End If

            'Журналирование
            AddLogs(queue)
        Catch ex As Exception
            ' Setting the result to None keeps the form open after a failure, so the user can
            ' correct the inputs and retry.
            DialogResult = Windows.Forms.DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    Private Sub AddLogs(ByVal queue As ClaimQueueItem)
        Dim leadLogsCtrl As New OBVEVO.Data.LogsController
        ' The first entry is attached to the source row and records its exclusion on the move
        ' date.
        Dim message As String = "Изменена запись Требование по " & _CreditorClaimRowBuilding._building_name
        Dim extMessage As String = String.Format("Требование кредитора {0} исключено из РЖП, дата исключения: {1}", _CreditorClaimRowBuilding._name, _date.ToShortDateString)
        leadLogsCtrl.AddLogsToRow(_CreditorClaimRowBuilding, message, extMessage, WorkspaceState.CurrentUser.Id, _UserId, False, False)

        message = "Создана запись Требование "
        ' Here the queue name is in the genitive case to fit the log sentence, unlike the
        ' nominative name shown in the combo.
        message += StringUtils.CreditorQueueName2(queue.QueueCode, queue.Variant, True, OBVEVO.Domain.Declension.Padezh.Genitive)
        extMessage = String.Format("Требование кредитора {0}, дата включения: {1}, размер: {2}", _CreditorClaimRowBuilding._name, _date.ToShortDateString, txtClaimSum.Text)
        ' The second entry goes on the newly created row and quotes the sum text that Init
        ' formatted.
        leadLogsCtrl.AddLogsToRow(_CreditorClaimRowRegistry, message, extMessage, WorkspaceState.CurrentUser.Id, _UserId, False, False)

        ' Nothing is persisted until this call, which saves both queued entries together.
        leadLogsCtrl.SaveLogsToDB(Nothing)
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bOk.Click
        MoveClaim()
    End Sub

End Class

''' <summary>
''' Holds one queue code and variant pair for the combo box, and ToString supplies the display name
''' that the combo shows.
''' </summary>
Friend NotInheritable Class ClaimQueueItem
    Friend QueueCode As Byte
    Friend [Variant] As Byte
    Friend DisplayName As String

    Public Sub New(ByVal code As Byte, ByVal variantValue As Byte, ByVal nameFlag As Boolean)
        Me.QueueCode = code
        Me.Variant = variantValue
        DisplayName = StringUtils.CreditorQueueName2(code, variantValue, nameFlag, OBVEVO.Domain.Declension.Padezh.Nominative)
    End Sub

    Public Overrides Function ToString() As String
        Return DisplayName
    End Function

End Class

End Namespace
