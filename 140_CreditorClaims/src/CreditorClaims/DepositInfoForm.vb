' Lets the user edit a deposit record (amount transferred, whether it goes in favor of the AU,
' whether and when it was received) and saves it as JSON through
' ManagerProcedureBO.UpdateInfoAboutDeposit. The constructor fills the controls from the passed
' InfoAboutDeposit, and the checkbox and text handlers keep dependent controls in step and re-run
' Validate to enable Save. Save writes the record and closes with OK. The petition button also
' saves first, then, if an action row exists, hides this form and shows an ActionDocumentForm over
' the owner window.
Imports OBVEVO.Domain
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports System.Text.RegularExpressions
Imports OBVEVO.UIBase
Imports OBVEVO.Data.BO
Imports Newtonsoft.Json

Namespace CreditorClaims
Public Class DepositInfoForm
    ''' <summary>
    ''' Replaced by the constructor argument. The save paths write the edited values into this same
    ''' object before serializing it.
    ''' </summary>
    Public _depositInfo As InfoAboutDeposit = New InfoAboutDeposit()
    Public _depositInfoId As Guid = Guid.Empty
    Public _documentTypeId As Guid = Guid.Empty
    Dim _owner As IWin32Window
    Public Sub New(depositInfo As InfoAboutDeposit, id As Guid, procedureId As Guid, ownerWindow As IWin32Window)
        InitializeComponent()
        _depositInfo = depositInfo

        _depositInfoId = id
        ' The procedure id is kept here and used both for picking the petition document and for
        ' the action lookup.
        _documentTypeId = procedureId
        _owner = ownerWindow
        ' A zero or negative stored amount shows 25000 as the default, so a new record starts with
        ' that sum.
        tbOnDeposit.Text = If(_depositInfo.TransferredToDeposit > 0, _
                              Util.FormatCurrency(_depositInfo.TransferredToDeposit), _
                              Util.FormatCurrency(25000D))

        tbExpected.Text = tbOnDeposit.Text
        tbReceived.Text = Util.FormatCurrency(_depositInfo.ReceivedSum)
        ' Setting Checked raises chbReceived_CheckedChanged when the state changes, which may
        ' rewrite tbReceived and mtbReceiveDate.
        chbReceived.Checked = _depositInfo.IsReceived
        mtbReceiveDate.Enabled = chbReceived.Checked
        btnOpenDoc.Enabled = chbTransferInFavorOfAU.Checked
        ' When this changes the state, its CheckedChanged handler runs and resets chbReceived and
        ' btnOpenDoc to match.
        chbTransferInFavorOfAU.Checked = _depositInfo.TransferInFavorOfAU
        ' Date.MinValue marks "no receive date", so the masked box is left empty for it.
        If _depositInfo.ReciveDate <> Date.MinValue Then mtbReceiveDate.Text = _depositInfo.ReciveDate.ToShortDateString()
        btnSave.Enabled = Validate()
        FormRep()
    End Sub


    ''' <summary>
    ''' Shrinks the form to the working area of the owner's screen, e.g. a 900-pixel-high form on a
    ''' 768-pixel area becomes 768 high. The owner must be a Control for the cast.
    ''' </summary>
    Private Sub FormRep()
        If Me._owner IsNot Nothing Then
            Dim oldSize As Object = Screen.FromControl(CType(_owner, Control)).WorkingArea
            Dim h As Integer = Size.Height
            Dim w As Integer = Size.Width
            If (h > oldSize.Height) Then h = oldSize.Height
            If (w > oldSize.Width) Then w = oldSize.Width
            Size = New System.Drawing.Size(w, h)
        End If
    End Sub
    ''' <summary>
    ''' The received sum must be at least 0.01 only while "received" is checked; otherwise any
    ''' non-negative amount passes.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim context As New ValidationContext(toolTipValidation)

        context.ValidateRequired(tbOnDeposit, -1, False)
        context.ValidateCurrency(tbOnDeposit, 0.0, Double.MaxValue)

        context.ValidateRequired(tbReceived, -1, False)
        If chbReceived.Checked Then
            context.ValidateCurrency(tbReceived, 0.01, Double.MaxValue)
        End If

        context.ValidateDate(mtbReceiveDate, False)

        Return context.Validated
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        _depositInfo.TransferredToDeposit = CDbl(tbOnDeposit.Text)
        ' A zero deposit clears all receipt data, and TransferInFavorOfAU keeps its earlier value.
        If _depositInfo.TransferredToDeposit = 0 Then
            _depositInfo.TransferredToDeposit = 0
            _depositInfo.IsReceived = False
            _depositInfo.ReceivedSum = 0
            _depositInfo.ReciveDate = Nothing
        Else
            _depositInfo.TransferInFavorOfAU = chbTransferInFavorOfAU.Checked
            _depositInfo.IsReceived = chbReceived.Checked
            _depositInfo.ReceivedSum = CDbl(tbReceived.Text)
            Dim date1 As Date
            If (Date.TryParse(mtbReceiveDate.Text, date1)) Then
                _depositInfo.ReciveDate = date1
            Else
                _depositInfo.ReciveDate = Date.MinValue
            End If
        End If
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SaveDeposit, Nothing)
        ' Serialized after the statistic call; the whole object is stored as one JSON string under
        ' _depositInfoId.
        ManagerProcedureBO.UpdateInfoAboutDeposit(_depositInfoId, JsonConvert.SerializeObject(_depositInfo), Nothing)
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub chbTransferInFavorOfAU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbTransferInFavorOfAU.CheckedChanged
        chbReceived.Enabled = chbTransferInFavorOfAU.Checked
        ' Receipt is only possible for a transfer in favor of the AU, so unchecking the transfer
        ' clears it, which in turn resets the sum and date.
        If chbReceived.Checked AndAlso Not chbReceived.Enabled Then
            chbReceived.Checked = False
        End If
        btnOpenDoc.Enabled = chbTransferInFavorOfAU.Checked
    End Sub

    Private Sub tbOnDeposit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbOnDeposit.MouseDown
        ' Selects the whole amount on click so typing replaces it.
        If Not String.IsNullOrEmpty(tbOnDeposit.Text) Then
            tbOnDeposit.SelectionStart = 0
            tbOnDeposit.SelectionLength = tbOnDeposit.Text.Length
        End If
    End Sub

    Private Sub tbReceived_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbReceived.MouseDown
        If Not String.IsNullOrEmpty(tbReceived.Text) Then
            tbReceived.SelectionStart = 0
            tbReceived.SelectionLength = tbReceived.Text.Length
        End If
    End Sub

    Private Sub chbReceived_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbReceived.CheckedChanged
        tbReceived.ReadOnly = Not chbReceived.Checked
        tbReceived.Enabled = chbReceived.Checked
        If Not chbReceived.Checked Then
            ' "0,00" is the cleared value, and the branch below tests for that exact text.
            tbReceived.Text = "0,00"
            mtbReceiveDate.Text = String.Empty
        Else
            If tbReceived.Text = "0,00" Then
                ' Checking "received" with a zero sum pre-fills the deposit amount, e.g. 25 000,00
                ' becomes the received sum.
                tbReceived.Text = tbOnDeposit.Text
            End If
        End If
        mtbReceiveDate.Enabled = chbReceived.Checked

        btnSave.Enabled = Validate()
    End Sub

    Private Sub tbOnDeposit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbOnDeposit.TextChanged
        ' \s also matches non-breaking spaces, so every whitespace character becomes a plain space
        ' before validation and mirroring into tbExpected.
        tbOnDeposit.Text = Regex.Replace(tbOnDeposit.Text, "\s", " ")
        tbExpected.Text = tbOnDeposit.Text
        btnSave.Enabled = Validate()
    End Sub

    Private Sub tbReceived_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbReceived.TextChanged
        tbReceived.Text = Regex.Replace(tbReceived.Text, "\s", " ")
        btnSave.Enabled = Validate()
    End Sub

    Private Sub mtbReceiveDate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtbReceiveDate.TextChanged
        btnSave.Enabled = Validate()
    End Sub

    Private Sub btnOpenDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenDoc.Click

        ' Invalid input stops here, before anything is saved.
        If Not Validate() Then Return
        ' The tooltip is switched off and disposed before the form hides for the petition dialog.
        toolTipForBtnDoc.Active = False
        toolTipForBtnDoc.Hide(Me)
        toolTipForBtnDoc.Dispose()
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SaveDeposit, Nothing)
        Dim DocId As Guid = New Guid("{0000297A-0000-0000-0000-000000000000}")
        ' The document id depends only on whether the procedure is debt restructuring.
        If Not Me._documentTypeId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then DocId = New Guid("{00002931-0000-0000-0000-000000000000}")

        ' With no row, the form closes with OK after the save, without the petition.
        Dim addition As ActionDocumentDS = ActionDocumentBO.GetByDocumentAndProcedure(Me._documentTypeId, DocId)

        ' The record is saved before the petition opens. ReciveDate is read from
        ' mtbReceiveDate as in btnSave_Click.
        _depositInfo.TransferredToDeposit = CDbl(tbOnDeposit.Text)
        _depositInfo.TransferInFavorOfAU = chbTransferInFavorOfAU.Checked
        _depositInfo.IsReceived = chbReceived.Checked
        _depositInfo.ReceivedSum = CDbl(tbReceived.Text)
        Dim date1 As Date
        If Date.TryParse(mtbReceiveDate.Text, date1) Then _depositInfo.ReciveDate = date1 Else _depositInfo.ReciveDate = Date.MinValue
        ManagerProcedureBO.UpdateInfoAboutDeposit(Me._depositInfoId, JsonConvert.SerializeObject(_depositInfo), Nothing)
        If addition.ActionDocument.Count = 0 Then
            DialogResult = Windows.Forms.DialogResult.OK
            Return
        End If

        ' The first matching action row supplies the action id for the petition form.
        Dim props As New ActionDocumentForm(Me._depositInfoId, _
                   addition.ActionDocument(0).action_id, _
                   DocId, _
                   _owner, True, Nothing, Nothing, "")
        ' DialogResult is set before hiding so the caller sees OK after the petition dialog and
        ' Close finish.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
        props.ShowDialog(Me._owner)
        props.Dispose()
        Close()


    End Sub

    Private Sub linkInstruction_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkInstruction.LinkClicked
        ' Process.Start opens the instruction URL with the system's default handler.
        Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.Info_about_deposit))
    End Sub

    Private Sub btnOpenDoc_MouseMove(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenDoc.MouseMove
        ' Re-set and re-activated on every mouse move over the button.
        toolTipForBtnDoc.SetToolTip(btnOpenDoc, "Ходатайство о выплате вознаграждения и расходов с депозита арбитражного суда")
        toolTipForBtnDoc.Active = True
        Me.DoubleBuffered = True
    End Sub

End Class
End Namespace
