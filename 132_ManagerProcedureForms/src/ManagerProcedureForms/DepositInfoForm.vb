' Shows a dialog for viewing and editing the deposit details of a manager procedure, and writes
' the edits back into the InfoAboutDeposit object passed to the constructor. The constructor fills
' the controls from that object. The change handlers keep dependent controls in step and re-run
' CheckInputs to enable Save. Both save buttons validate first, then copy the controls into the
' object with InitObject, then send one or two statistics sections. _docRequested tells the caller
' that the save-and-open button closed the form.
Imports OBVEVO.Common
Imports OBVEVO.Domain
Imports Interop.Datamart
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase.Controls
Imports OBVEVO.UIBase

Imports Interop.Instruction

Namespace ManagerProcedureForms
Public Class DepositInfoForm

    ''' <summary>
    ''' Holds the caller's object after construction, so every edit made by InitObject is visible to
    ''' the caller.
    ''' </summary>
    Public _infoAboutDeposit As New ManagerProcedure.InfoAboutDeposit
    Public _docRequested As Boolean

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    Public Sub New(ByVal depositInfo As ManagerProcedure.InfoAboutDeposit)

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me._infoAboutDeposit = depositInfo

        ' A stored amount of zero or less is shown as the default 25000. Setting Text here also
        ' raises CleanCurrencyOnDeposit.
        tbOnDeposit.Text = If(Me._infoAboutDeposit.TransferredToDeposit > 0, Util.FormatCurrency(Me._infoAboutDeposit.TransferredToDeposit), Util.FormatCurrency(25000D))
        tbExpected.Text = tbOnDeposit.Text
        tbReceived.Text = Util.FormatCurrency(Me._infoAboutDeposit.ReceivedSum)
        chbReceived.Checked = Me._infoAboutDeposit.IsReceived
        ' Setting chbReceived above runs chbReceivedClick, which copies its state into this box.
        ' Assigning the stored value afterwards makes the saved flag win over that copy.
        chkIsDepositActionsFinished.Checked = Me._infoAboutDeposit.IsDepositActionsFinished
        mtbReceiveDate.Enabled = chbReceived.Checked
        btnSaveAndOpenDoc.Enabled = chbTransferInFavorOfAU.Checked
        chbTransferInFavorOfAU.Checked = Me._infoAboutDeposit.TransferInFavorOfAU
        ' Date.MinValue stands for "no receive date", so the masked box is left empty in that
        ' case.
        If Me._infoAboutDeposit.ReciveDate <> Date.MinValue Then
            mtbReceiveDate.Text = Me._infoAboutDeposit.ReciveDate.ToShortDateString()
        End If
        ' Runs the validation once so Save starts enabled or disabled to match the loaded values.
        btnSave.Enabled = CheckInputs()
        SetFormSize()
    End Sub
    ''' <summary>
    ''' Shrinks the form so it fits the working area of its screen. For example, a height of 900 on
    ''' a 768-pixel working area becomes 768, and a width that already fits is kept.
    ''' </summary>
    Private Sub SetFormSize()
        Dim area = Windows.Forms.Screen.FromControl(Me).WorkingArea

        Dim h As Integer = Me.Size.Height
        Dim w As Integer = Me.Size.Width
        If h > area.Height Then h = area.Height
        If w > area.Width Then w = area.Width

        Me.Size = New Size(w, h)
    End Sub
    ''' <summary>
    ''' Checks the deposit amount and the received amount through the shared tooltip context and
    ''' returns the combined result. A received amount of at least 0.01 is required only when
    ''' chbReceived is ticked, so 0,00 passes while it is unticked.
    ''' </summary>
    Private Function CheckInputs() As Boolean
        Dim context As New ValidationContext(toolTipValidation)

        context.ValidateRequired(tbOnDeposit, -1, False)
        context.ValidateCurrency(tbOnDeposit, 0, Double.MaxValue)
        context.ValidateRequired(tbReceived, -1, False)
        If chbReceived.Checked Then
            context.ValidateCurrency(tbReceived, 0.01, Double.MaxValue)
        End If
        context.ValidateDate(mtbReceiveDate, False)

        Return context.Validated
    End Function

    ''' <summary>
    ''' Сохранение
    ''' </summary>
    Private Sub Save(ByVal send As Object, ByVal e As EventArgs) Handles btnSave.Click
        ' Setting DialogResult back to None keeps the modal dialog open after failed validation.
        If Not CheckInputs() Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If
        ' The object must be filled before the statistics call, and DialogResult is set only after
        ' the data has been sent.
        InitObject()
        SendToDataMart(DMStatisticSections.SaveDeposit)
        CheckIsDepositActionsFinished()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Сохранение сведений и открытие плагина
    ''' </summary>
    Private Sub Save_And_OpenDoc(ByVal send As Object, ByVal e As EventArgs) Handles btnSaveAndOpenDoc.Click
        If Not CheckInputs() Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If
        InitObject()
        ' The tooltip is shut and disposed before the form closes, so it cannot stay on screen
        ' after the close.
        _docRequested = True
        toolTipForBtnDoc.Active = False
        toolTipForBtnDoc.Hide(Me)
        toolTipForBtnDoc.Dispose()
        SendToDataMart(DMStatisticSections.SaveDeposit)
        CheckIsDepositActionsFinished()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Sends the extra "actions finished" section only when that box is ticked, always after the
    ''' SaveDeposit section.
    ''' </summary>
    Private Sub CheckIsDepositActionsFinished()
        If chkIsDepositActionsFinished.Checked Then SendToDataMart(DMStatisticSections.SaveDepositPropsWithActionsDepositFinished)
    End Sub
    ''' <summary>
    ''' Отправка сведений в статистику
    ''' </summary>
    Private Sub SendToDataMart(ByVal section As Interop.Datamart.DMStatisticSections)
        ' When the current controller is not a MainController, nothing is sent and no error is
        ' raised.
        Dim controller = TryCast(AMABaseController.Instance, MainController)
        If controller IsNot Nothing Then
            controller.DoSendStatisticToDatamart(section, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Инициализация объекта
    ''' </summary>
    Private Sub InitObject()
        ' CDbl parses the text with the current culture.
        _infoAboutDeposit.TransferredToDeposit = CDbl(tbOnDeposit.Text)
        ' A zero amount clears the received state and returns early. TransferInFavorOfAU keeps its
        ' previous value on this path.
        If _infoAboutDeposit.TransferredToDeposit = 0 Then
            _infoAboutDeposit.TransferredToDeposit = 0
            _infoAboutDeposit.IsReceived = False
            _infoAboutDeposit.ReceivedSum = 0
            _infoAboutDeposit.ReciveDate = Date.MinValue
            _infoAboutDeposit.IsDepositActionsFinished = False
            Return
        End If
        _infoAboutDeposit.TransferInFavorOfAU = chbTransferInFavorOfAU.Checked
        _infoAboutDeposit.IsReceived = chbReceived.Checked
        _infoAboutDeposit.IsDepositActionsFinished = chkIsDepositActionsFinished.Checked
        _infoAboutDeposit.ReceivedSum = CDbl(tbReceived.Text)
        Dim d As DateTime
        ' A date that cannot be parsed is stored as Date.MinValue, the same marker the constructor
        ' treats as empty.
        If DateTime.TryParse(mtbReceiveDate.Text, d) Then
            _infoAboutDeposit.ReciveDate = d
        Else
            _infoAboutDeposit.ReciveDate = Date.MinValue
        End If


    End Sub
    ''' <summary>
    ''' При изменении чекбокса "денежные средства подлежат перечислению в пользу АУ"
    ''' </summary>
    Private Sub TransferInFavorOfAU(ByVal send As Object, ByVal e As EventArgs) Handles chbTransferInFavorOfAU.CheckedChanged
        ' Unticking the transfer box disables and clears chbReceived. That in turn runs
        ' chbReceivedClick, which resets the received sum and the date.
        chbReceived.Enabled = chbTransferInFavorOfAU.Checked
        If chbReceived.Checked AndAlso Not chbReceived.Enabled Then chbReceived.Checked = False

        btnSaveAndOpenDoc.Enabled = chbTransferInFavorOfAU.Checked
    End Sub
    Private Sub cbOnDepositGotFocus(ByVal send As Object, ByVal e As EventArgs) Handles tbOnDeposit.MouseDown
        ' Selects the whole amount on mouse down so typing replaces it.
        If Not String.IsNullOrEmpty(tbOnDeposit.Text) Then
            tbOnDeposit.SelectionStart = 0
            tbOnDeposit.SelectionLength = tbOnDeposit.Text.Length
        End If
    End Sub
    Private Sub tbReceivedGotFoscus(ByVal send As Object, ByVal e As EventArgs) Handles tbReceived.MouseDown
        If Not String.IsNullOrEmpty(tbReceived.Text) Then
            tbReceived.SelectionStart = 0
            tbReceived.SelectionLength = tbReceived.Text.Length
        End If
    End Sub
    ''' <summary>
    ''' При нажатии на чекбокс "получили" включаем соответствующее текстовое поле
    ''' </summary>
    Private Sub chbReceivedClick(ByVal send As Object, ByVal e As EventArgs) Handles chbReceived.CheckedChanged
        tbReceived.ReadOnly = Not chbReceived.Checked
        tbReceived.Enabled = chbReceived.Checked
        If Not chbReceived.Checked Then
            ' "0,00" acts as the zero placeholder. Unticking also clears the date.
            tbReceived.Text = "0,00"
            mtbReceiveDate.Text = String.Empty
        Else
            ' When the box is ticked while the sum is still the placeholder, the sum is pre-filled
            ' with the deposit amount.
            If tbReceived.Text = "0,00" Then
                tbReceived.Text = tbOnDeposit.Text
            End If

        End If
        chkIsDepositActionsFinished.Checked = chbReceived.Checked
        mtbReceiveDate.Enabled = chbReceived.Checked
        btnSave.Enabled = CheckInputs()
    End Sub
    ''' <summary>
    ''' Заменяем пробельные символы обычными пробелами в сумме, перечисленной на депозит
    ''' </summary>
    Private Sub CleanCurrencyOnDeposit(ByVal send As Object, ByVal e As EventArgs) Handles tbOnDeposit.TextChanged
        ' \s matches any whitespace, including non-breaking spaces, and turns it into an ordinary
        ' space. Assigning Text re-raises TextChanged only when the text actually changed, so the
        ' second pass stops. The expected amount always mirrors the deposit amount.
        tbOnDeposit.Text = System.Text.RegularExpressions.Regex.Replace(tbOnDeposit.Text, "\s", " ")
        tbExpected.Text = tbOnDeposit.Text
        btnSave.Enabled = CheckInputs()
    End Sub

    ''' <summary>
    ''' Заменяем пробельные символы обычными пробелами в полученной сумме
    ''' </summary>
    Private Sub CleanCurrencyReceived(ByVal send As Object, ByVal e As EventArgs) Handles tbReceived.TextChanged

        tbReceived.Text = System.Text.RegularExpressions.Regex.Replace(tbReceived.Text, "\s", " ")
        btnSave.Enabled = CheckInputs()
    End Sub

    Private Sub mtbReceiveDateValid(ByVal send As Object, ByVal e As EventArgs) Handles mtbReceiveDate.TextChanged
        btnSave.Enabled = CheckInputs()
    End Sub

    Private Sub linkInstruction_LinkClicked(ByVal send As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkInstruction.LinkClicked
        ' Opens the instruction address with the system's default handler.
        Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.BankrDeposit))
    End Sub


    Private Sub btnSaveAndOpenDoc_OnMouseMove(ByVal send As Object, ByVal e As EventArgs) Handles btnSaveAndOpenDoc.MouseMove
        ' The tooltip is set and re-activated on every mouse move, because Save_And_OpenDoc
        ' deactivates it.
        toolTipForBtnDoc.SetToolTip(btnSaveAndOpenDoc, "Ходатайство о выплате вознаграждения и расходов с депозита арбитражного суда")
        toolTipForBtnDoc.Active = True
        Me.DoubleBuffered = True
    End Sub


End Class
End Namespace
