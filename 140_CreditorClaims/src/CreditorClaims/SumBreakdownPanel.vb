' Shows a total sum split into four parts (confirmed or not, paid or not), each part shown by a
' child control that takes a sum and a percent. Each property setter stores the value in its
' backing field and at once pushes it to the matching label or child control, so the display
' always reflects the last value set and nothing is recalculated here. The copy icons put one
' stored sum on the clipboard, and the copy-all link builds a multi-line summary from label and
' child texts. Both kinds of copy raise SumCopied after writing to the clipboard.
Namespace CreditorClaims
Public Class SumBreakdownPanel
    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие конструкции после вызова InitializeComponent().
        If Not Me.DesignMode Then
            iconCopyConfirmedNotPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyConfirmedPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyNotConfirmedNotPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyNotConfirmedNotPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyNotConfirmedPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyTotalSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
        End If
    End Sub
    Private _totalSum As Double
    Public Property TotalSum As Double
        Get
            Return _totalSum
        End Get
        Set(value As Double)
            _totalSum = value
            ' The label text is built from the stored value with N2, so 1234.5 shows as "Итого:
            ' 1,234.50 руб." under an English culture. The current culture decides the separators,
            ' and CopyAll reuses this label text rather than the number.
            lblTotalSum.Text = String.Format("Итого: {0:N2} руб.", _totalSum)
        End Set
    End Property
    Private _confirmPayedSum As Double
    Public Property ConfirmPayedSum As Double
        Get
            Return _confirmPayedSum
        End Get
        Set(value As Double)
            _confirmPayedSum = value
            ' Sum and percent for one part are set through separate properties, so the child
            ' control shows both only after both setters have run. Nothing here checks that the
            ' percents add up to 100.
            ucConfirmedPayedSum.SumValue = value
        End Set
    End Property
    Private _confirmPayedPercent As Double
    Public Property ConfirmPayedPercent As Double
        Get
            Return _confirmPayedPercent
        End Get
        Set(value As Double)
            _confirmPayedPercent = value
            ucConfirmedPayedSum.PercentValue = value
        End Set
    End Property
    Private _confirmNotPayedSum As Double
    Public Property ConfirmNotPayedSum As Double
        Get
            Return _confirmNotPayedSum
        End Get
        Set(value As Double)
            _confirmNotPayedSum = value
            ucConfirmedNotPayedSum.SumValue = value
        End Set
    End Property
    Private _confirmNotPayedPercent As Double
    Public Property ConfirmNotPayedPercent As Double
        Get
            Return _confirmNotPayedPercent
        End Get
        Set(value As Double)
            _confirmNotPayedPercent = value
            ucConfirmedNotPayedSum.PercentValue = value
        End Set
    End Property
    Private _notConfirmPayedSum As Double
    Public Property NotConfirmPayedSum As Double
        Get
            Return _notConfirmPayedSum
        End Get
        Set(value As Double)
            _notConfirmPayedSum = value
            ucNotConfirmedPayedSum.SumValue = value
        End Set
    End Property
    Private _notConfirmPayedPercent As Double
    Public Property NotConfirmPayedPercent As Double
        Get
            Return _notConfirmPayedPercent
        End Get
        Set(value As Double)
            _notConfirmPayedPercent = value
            ucNotConfirmedPayedSum.PercentValue = value
        End Set
    End Property
    Private _notConfirmNotPayedSum As Double
    Public Property NotConfirmNotPayedSum As Double
        Get
            Return _notConfirmNotPayedSum
        End Get
        Set(value As Double)
            _notConfirmNotPayedSum = value
            ucNotConfirmedNotPayedSum.SumValue = value
        End Set
    End Property
    Private _notConfirmNotPayedPercent As Double
    Public Property NotConfirmNotPayedPercent As Double
        Get
            Return _notConfirmNotPayedPercent
        End Get
        Set(value As Double)
            _notConfirmNotPayedPercent = value
            ucNotConfirmedNotPayedSum.PercentValue = value
        End Set
    End Property
    Private _plannedSum As Double
    Public Property PlannedSum As Double
        Get
            Return _plannedSum
        End Get
        Set(value As Double)
            _plannedSum = value
            ' As with the total, the label is rewritten on every set, and the culture-formatted
            ' value is what the user sees.
            lblPlanningSum.Text = String.Format("+ {0:N2} руб. запланировано", _plannedSum)
        End Set
    End Property
    ''' <summary>
    ''' The value is only stored and is not shown on the panel. It is used only as the opening block
    ''' of the copy-all text.
    ''' </summary>
    Private _queueSumsInfo As String
    Public Property QueueSumsInfo As String
        Get
            Return _queueSumsInfo
        End Get
        Set(value As String)
            _queueSumsInfo = value
        End Set
    End Property

    ''' <summary>
    ''' The event is raised after every clipboard write, from single-sum copies and from copy-all
    ''' alike, so a host can react to any copy.
    ''' </summary>
    Public Event SumCopied As System.Action
    Private Sub iconCopyTotalSum_Click(sender As Object, e As EventArgs) Handles iconCopyTotalSum.Click
        CopySum(TotalSum)
    End Sub
    Private Sub iconCopyConfirmedPayedSum_Click(sender As Object, e As EventArgs) Handles iconCopyConfirmedPayedSum.Click
        CopySum(ConfirmPayedSum)
    End Sub
    Private Sub iconCopyConfirmedNotPayedSum_Click(sender As Object, e As EventArgs) Handles iconCopyConfirmedNotPayedSum.Click
        CopySum(ConfirmNotPayedSum)
    End Sub
    Private Sub iconCopyNotConfirmedPayedSum_Click(sender As Object, e As EventArgs) Handles iconCopyNotConfirmedPayedSum.Click
        CopySum(NotConfirmPayedSum)
    End Sub
    Private Sub iconCopyNotConfirmedNotPayedSum_Click(sender As Object, e As EventArgs) Handles iconCopyNotConfirmedNotPayedSum.Click
        CopySum(NotConfirmNotPayedSum)
    End Sub
    Private Sub linkCopyAll_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkCopyAll.LinkClicked
        CopyAll()
    End Sub

    ''' <summary>
    ''' The clipboard gets the number formatted with N2, so 1500 becomes "1,500.00" under an English
    ''' culture, with group separators included in the copied text.
    ''' </summary>
    Private Sub CopySum(Sum As Double)
        Clipboard.SetText(Sum.ToString("N2"))
        RaiseEvent SumCopied()
    End Sub

    ''' <summary>
    ''' The text is laid out as optional queue info plus a blank line, then the total label, the two
    ''' confirmed parts, one line break, then the two not-confirmed parts. Only these breaks are
    ''' added here; other spacing depends on what each child's summary text contains.
    ''' </summary>
    Private Sub CopyAll()
        Dim sb As New Text.StringBuilder
        ' Null and empty queue info are treated the same: nothing is written and no blank line is
        ' added.
        If Not String.IsNullOrEmpty(QueueSumsInfo) Then
            sb.AppendLine(QueueSumsInfo).AppendLine()
        End If
        sb.Append(lblTotalSum.Text)
        sb.Append(ucConfirmedPayedSum.BuildSummaryText()).
           Append(ucConfirmedNotPayedSum.BuildSummaryText()).AppendLine()
        sb.Append(ucNotConfirmedPayedSum.BuildSummaryText()).
           Append(ucNotConfirmedNotPayedSum.BuildSummaryText())
        ' SumCopied is raised only after SetText returns, so if the clipboard write throws, no
        ' event is raised.
        Clipboard.SetText(sb.ToString)
        RaiseEvent SumCopied()
    End Sub
End Class
End Namespace
