' Dialog that lets the user pick the queue and claim kind to move a claim, or its drafts, into,
' then returns them as two byte codes. The radio buttons' tags carry a queue digit and a kind
' digit, and the registry-type combo adds an offset to the queue: +40 for out of register, or a
' fixed 50 for prior to the liquidation quota. The constructor maps the incoming codes back to a
' starting radio and combo index. It then runs the combo handler once by hand before attaching it.
' Later combo changes re-enable or clear the radios and the current selection.
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class SelectQueueForm2

    ''' <summary>
    ''' Output codes, filled only when OK is pressed; the caller reads them after DialogResult.OK.
    ''' </summary>
    Public ResultQueue As Byte
    Public ResultKind As Byte
    Private _isDrafts As Boolean
    Private _selectedRadio As RadioButton
    ''' <summary>
    ''' Registry type the dialog opened with; the combo handler compares against it to decide
    ''' whether the starting radio may be chosen.
    ''' </summary>
    Private ReadOnly _prevType As RegistryType
    Private _initialRadio As RadioButton
    Private _thirdQueueRadios As RadioButton()

    Private ReadOnly Property SelectedTag As String
        Get
            If _selectedRadio IsNot Nothing Then
                ' Tags are read as a queue digit followed by a kind digit, e.g. "31".
                Return _selectedRadio.Tag.ToString
            End If

            Return String.Empty
        End Get
    End Property

    Public Sub New(queue As Byte, claimKind As Byte, showFourthQueue As Boolean, isDrafts As Boolean)
        InitializeComponent()
        SuspendLayout()
        pnlFourthQueue.SuspendLayout()

        Me._isDrafts = isDrafts

        Text = If(_isDrafts, "Перенос черновиков требований", "Перенос требования")
        lblInfo.Text = If(_isDrafts, "Выберите очередь, в которую хотите перенести черновики требований:", "Выберите очередь, в которую хотите включить требование:")

        ' DpiX / 96, so 144 DPI gives 1.5; at 96 DPI nothing is rescaled.
        Dim scaleFactor = GetScaleFactor()
        If scaleFactor > 1 Then
            Scale(New SizeF(scaleFactor, scaleFactor))
            ApplyScale(scaleFactor)
        End If

        cmbRegistryType.SelectedIndex = 0

        If showFourthQueue = False Then
            pnlFourthQueue.Visible = False
            pnlFourthQueue.Enabled = False

            ' Closes the gap left by the hidden panel so the combo and form shrink by its height.
            cmbRegistryType.Top -= pnlFourthQueue.Height
            Height -= pnlFourthQueue.Height
        Else
            pnlFourthQueue.Visible = True
            pnlFourthQueue.Enabled = True
        End If

        ' Codes 41–44 are out-of-register queues and 50 is the prior-liquidation-quota slot; kinds
        ' 1, 2 and 4 pick the matching radio.
        Select Case queue
            Case 1, 41
                _initialRadio = rbFirstQueue

            Case 2, 42
                _initialRadio = rbSecondQueue

            Case 3, 44
                If showFourthQueue Then
                    If claimKind = 1 Then _initialRadio = rbFourthQueuePawn
                    If claimKind = 2 Then _initialRadio = rbFourthQueueUnPawn
                    If claimKind = 4 Then _initialRadio = rbFourthQueuePenalty
                Else
                    If claimKind = 1 Then _initialRadio = rbThirdQueuePawn
                    If claimKind = 2 Then _initialRadio = rbThirdQueueUnPawn
                    If claimKind = 4 Then _initialRadio = rbThirdQueuePenalty
                End If

            Case 10, 43, 50
                If claimKind = 1 Then _initialRadio = rbThirdQueuePawn
                If claimKind = 2 Then _initialRadio = rbThirdQueueUnPawn
                If claimKind = 4 Then _initialRadio = rbThirdQueuePenalty

        End Select

        ' Set before the handler is attached, so this does not fire the combo handler; _prevType
        ' is read from it next.
        If queue >= 41 AndAlso queue <= 44 Then
            cmbRegistryType.SelectedIndex = 1
        ElseIf queue = 50 Then
            cmbRegistryType.SelectedIndex = 2
        End If

        _prevType = GetRegistryLocationType()

        _thirdQueueRadios = {rbThirdQueuePawn, rbThirdQueuePenalty, rbThirdQueueUnPawn}

        ' Manual call applies the starting type's enabling rules, which the earlier index
        ' assignments did not trigger.
        cmbRegistryType_SelectedIndexChanged(Me, EventArgs.Empty)

        AddHandler cmbRegistryType.SelectedIndexChanged, AddressOf cmbRegistryType_SelectedIndexChanged

        ' For a single claim the current queue cannot be picked again; for drafts it is
        ' pre-checked, which fires rbQueue_CheckedChanged and sets the selection.
        If Not _isDrafts Then
            _initialRadio.Enabled = False
        Else
            _initialRadio.Checked = True
        End If

        GoogleAnalytics.Instance().SendScreen(Text)
        pnlFourthQueue.ResumeLayout()
        ResumeLayout()
    End Sub

#Region "Scale"
    Private Sub ApplyScale(factor As Single)
        If factor = 1 Then Return

        ' Regrows the label to the measured height of its text and pushes every control below it
        ' down by the difference. The bottom-anchored buttons follow the form as it grows.
        Dim measure = GetClientLabelSize()
        ' Extra height the wrapped text needs after Scale; e.g. a 40-pixel label measuring 58
        ' gives delta 18, and every control below moves down 18.
        Dim delta As Integer = measure.Height - lblInfo.Height

        lblInfo.Size = measure
        rbFirstQueue.Top += delta
        rbSecondQueue.Top += delta
        lblThirdQueue.Top += delta
        rbThirdQueuePawn.Top += delta
        rbThirdQueuePenalty.Top += delta
        rbThirdQueueUnPawn.Top += delta
        pnlFourthQueue.Top += delta
        cmbRegistryType.Top += delta
        ClientSize = New Size(ClientSize.Width, ClientSize.Height + delta)
    End Sub

    Private Function GetClientLabelSize() As Size
        ' Wraps the text at 93% of the form width; the height bound is the form height.
        Dim labelWidth = CInt(Me.Width * 0.93)
        Dim labelSize = TextRenderer.MeasureText(lblInfo.Text, lblInfo.Font, New Size(labelWidth, Me.Height), TextFormatFlags.WordBreak)

        Return labelSize
    End Function

    Private Function GetScaleFactor() As Single
        Dim scaleFactor As Single

        Using g = Me.CreateGraphics()
            scaleFactor = g.DpiX / 96.0F
        End Using

        Return scaleFactor
    End Function
#End Region

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' OK is only enabled with a checked radio, so the tag is present; its first digit is the
        ' base queue 1–3 or 4.
        Dim queue = Byte.Parse(SelectedTag.Substring(0, 1))

        Select Case GetRegistryLocationType()
            Case RegistryType.OutOfRegister
                ' Out of register adds 40, so tag "31" becomes queue 43 with kind 1; prior
                ' liquidation quota ignores the digit and always yields 50.
                queue = CByte(queue + 40)

            Case RegistryType.PriorLiquidationQuota
                queue = 50

        End Select

        ResultQueue = queue
        ResultKind = CByte(SelectedTag.Substring(1, 1))

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub rbQueue_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbFirstQueue.CheckedChanged, rbSecondQueue.CheckedChanged, rbThirdQueuePawn.CheckedChanged, rbThirdQueuePenalty.CheckedChanged, rbThirdQueueUnPawn.CheckedChanged, rbFourthQueuePawn.CheckedChanged, rbFourthQueuePenalty.CheckedChanged, rbFourthQueueUnPawn.CheckedChanged
        Dim rb = TryCast(sender, RadioButton)
        If rb IsNot Nothing Then
            Me._selectedRadio = rb
            btnOk.Enabled = True
        End If
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' A single claim starts with OK disabled until a radio is checked; drafts already have one
        ' checked.
        btnOk.Enabled = _isDrafts
    End Sub

    Private Sub cmbRegistryType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Ignores the transient -1 index that occurs while the combo's selection is being cleared.
        If cmbRegistryType.SelectedIndex = -1 Then Return

        Dim selectedType = GetRegistryLocationType()

        If selectedType = RegistryType.PriorLiquidationQuota Then
            cmbRegistryTypePriorLiquidationQuotaSelected()
        Else
            cmbRegistryTypeRegularSelected()
        End If

        If _initialRadio IsNot Nothing Then
            ' An enabled starting radio stays selectable only when the type differs from the
            ' opening type. Under prior liquidation quota it must also be one of the third-queue
            ' radios. A radio disabled here is also unchecked.
            _initialRadio.Enabled = (selectedType <> _prevType OrElse Not _initialRadio.Enabled) AndAlso (selectedType <> RegistryType.PriorLiquidationQuota OrElse _thirdQueueRadios.Contains(_initialRadio))

            If Not _initialRadio.Enabled Then
                _initialRadio.Checked = False
            End If
        End If

        ' If switching type unchecked the chosen radio, the selection is dropped so OK cannot
        ' submit a queue the type no longer allows.
        If _selectedRadio IsNot Nothing AndAlso Not _selectedRadio.Checked Then
            _selectedRadio = Nothing
            btnOk.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only the third-queue radios remain usable, relabelled as the slot before the liquidation
    ''' quota; first, second and fourth-queue choices are cleared.
    ''' </summary>
    Private Sub cmbRegistryTypePriorLiquidationQuotaSelected()
        rbFirstQueue.Enabled = False
        rbFirstQueue.Checked = False

        rbSecondQueue.Enabled = False
        rbSecondQueue.Checked = False

        rbThirdQueuePawn.Enabled = True
        rbThirdQueuePenalty.Enabled = True
        rbThirdQueueUnPawn.Enabled = True

        pnlFourthQueue.Enabled = False
        rbFourthQueuePawn.Checked = False
        rbFourthQueuePenalty.Checked = False
        rbFourthQueueUnPawn.Checked = False

        lblThirdQueue.Text = "Перед ликвидационной квотой"
    End Sub

    Private Sub cmbRegistryTypeRegularSelected()
        rbFirstQueue.Enabled = True
        rbSecondQueue.Enabled = True

        rbThirdQueuePawn.Enabled = True
        rbThirdQueuePenalty.Enabled = True
        rbThirdQueueUnPawn.Enabled = True

        ' The fourth-queue panel comes back only when the constructor left it visible.
        If pnlFourthQueue.Visible Then
            pnlFourthQueue.Enabled = True
        End If

        lblThirdQueue.Text = "Третья очередь"
    End Sub

    Private Function GetRegistryLocationType() As RegistryType
        If cmbRegistryType.SelectedIndex = -1 Then Return RegistryType.Regular
        ' Combo item order matches the enum values directly, so index 1 is OutOfRegister.
        Return CType(cmbRegistryType.SelectedIndex, RegistryType)
    End Function

    Private Enum RegistryType As Integer
        Regular = 0
        OutOfRegister = 1
        PriorLiquidationQuota = 2
    End Enum
End Class
End Namespace
