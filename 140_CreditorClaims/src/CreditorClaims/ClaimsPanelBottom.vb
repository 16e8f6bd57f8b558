' Shows a summary of money amounts: a total, four breakdown sums with percentages, a planned
' amount and a hint text. Each property setter stores its value in a backing field and, for most
' properties, pushes it straight into a label or child sum control, so the display changes as soon
' as the host assigns it. Copy icons put one stored sum on the clipboard, and the copy-all link
' assembles the displayed texts into one block. Both copy paths raise SumCopied afterwards so the
' host can react.
Imports System.Text

Namespace CreditorClaims
Partial Public Class ClaimsPanelBottom

    Public Sub New()
        InitializeComponent()
        ' Icons are loaded only at run time, so the designer can open the control without the
        ' shared icon list.
        If DesignMode = False Then
            iconCopyConfirmedNotPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyConfirmedPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyNotConfirmedNotPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyNotConfirmedNotPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyNotConfirmedPayedSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
            iconCopyTotalSum.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
        End If

        ' HintsInfo starts as the label text set in the designer, so reading it before any
        ' assignment returns that text rather than Nothing.
        mHintsInfo = lblTableHints.Text
    End Sub

#Region "Свойства пользовательского элемента управления"

    Public Property TotalSum As Double
        Get
            Return mTotalSum
        End Get
        Set
            mTotalSum = Value
            ' N2 gives two decimals with group separators and a decimal mark taken from the
            ' current culture, so 1234.5 appears with the thousands grouped and ".50" or ",50" at
            ' the end.
            lblTotalSum.Text = $"Итого: {mTotalSum:N2} руб."
        End Set
    End Property
    Dim mTotalSum As Double

    Public Property ConfirmPayedSum As Double
        Get
            Return mConfirmPayedSum
        End Get
        Set
            mConfirmPayedSum = Value
            ' The child control receives the same value; the copy handlers later read this backing
            ' field, not the child.
            ucConfirmedPayedSum.SumValue = Value
        End Set
    End Property
    Dim mConfirmPayedSum As Double

    Public Property ConfirmPayedPercent As Double
        Get
            Return mConfirmPayedPercent
        End Get
        Set
            mConfirmPayedPercent = Value
            ' No range check is made here, so whatever value the caller passes is shown as the
            ' percentage by the child control.
            ucConfirmedPayedSum.PercentValue = Value
        End Set
    End Property
    Dim mConfirmPayedPercent As Double

    Public Property ConfirmNotPayedSum As Double
        Get
            Return mConfirmNotPayedSum
        End Get
        Set
            mConfirmNotPayedSum = Value
            ucConfirmedNotPayedSum.SumValue = Value
        End Set
    End Property
    Dim mConfirmNotPayedSum As Double

    Public Property ConfirmNotPayedPercent As Double
        Get
            Return mConfirmNotPayedPercent
        End Get
        Set
            mConfirmNotPayedPercent = Value
            ucConfirmedNotPayedSum.PercentValue = Value
        End Set
    End Property
    Dim mConfirmNotPayedPercent As Double

    Public Property NotConfirmPayedSum As Double
        Get
            Return mNotConfirmPayedSum
        End Get
        Set
            mNotConfirmPayedSum = Value
            ucNotConfirmedPayedSum.SumValue = Value
        End Set
    End Property
    Dim mNotConfirmPayedSum As Double

    Public Property NotConfirmPayedPercent As Double
        Get
            Return mNotConfirmPayedPercent
        End Get
        Set
            mNotConfirmPayedPercent = Value
            ucNotConfirmedPayedSum.PercentValue = Value
        End Set
    End Property
    Dim mNotConfirmPayedPercent As Double

    Public Property NotConfirmNotPayedSum As Double
        Get
            Return mNotConfirmNotPayedSum
        End Get
        Set
            mNotConfirmNotPayedSum = Value
            ucNotConfirmedNotPayedSum.SumValue = Value
        End Set
    End Property
    Dim mNotConfirmNotPayedSum As Double

    Public Property NotConfirmNotPayedPercent As Double
        Get
            Return mNotConfirmNotPayedPercent
        End Get
        Set
            mNotConfirmNotPayedPercent = Value
            ucNotConfirmedNotPayedSum.PercentValue = Value
        End Set
    End Property
    Dim mNotConfirmNotPayedPercent As Double

    Public Property PlannedSum As Double
        Get
            Return mPlannedSum
        End Get
        Set
            mPlannedSum = Value
            lblPlanningSum.Text = $"+ {mPlannedSum:N2} руб. запланировано"
        End Set
    End Property
    Dim mPlannedSum As Double

    Public Property QueueSumsInfo As String
        Get
            Return mQueueSumsInfo
        End Get
        Set
            ' Unlike the other setters, this one updates no control; the text only appears as the
            ' header of the copy-all output.
            mQueueSumsInfo = Value
        End Set
    End Property
    Dim mQueueSumsInfo As String

    Public Property HintsInfo As String
        Get
            Return mHintsInfo
        End Get
        Set
            mHintsInfo = Value
            lblTableHints.Text = mHintsInfo
        End Set
    End Property
    Dim mHintsInfo As String

    ''' <summary>
    ''' Raised after each clipboard write, by both the single-sum copy and the copy-all.
    ''' </summary>
    Public Event SumCopied As Action

#End Region

#Region "Обработчики"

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
    ''' Copies the bare number without caption or currency, formatted like the labels (two decimals,
    ''' culture separators). If Clipboard.SetText throws, the event is not raised.
    ''' </summary>
    Private Sub CopySum(amount As Double)
        Clipboard.SetText(amount.ToString("N2"))
        RaiseEvent SumCopied()
    End Sub

    Private Sub CopyAll()
        Dim sb As New StringBuilder()

        ' The header and a blank line are added only when queue info is set; Nothing or an empty
        ' string skips them.
        If Not String.IsNullOrEmpty(QueueSumsInfo) Then
            sb.AppendLine(QueueSumsInfo).AppendLine()
        End If

        ' The pieces are joined with no separators of their own except one line break after the
        ' confirmed pair, so other line breaks come only from the text that BuildSummaryText
        ' returns.
        sb.Append(lblTotalSum.Text)
        sb.Append(ucConfirmedPayedSum.BuildSummaryText())
        sb.Append(ucConfirmedNotPayedSum.BuildSummaryText()).AppendLine()

        sb.Append(ucNotConfirmedPayedSum.BuildSummaryText())
        sb.Append(ucNotConfirmedNotPayedSum.BuildSummaryText())

        ' The copied text matches what is displayed, including its formatting, rather than the raw
        ' stored numbers.
        Clipboard.SetText(sb.ToString())

        RaiseEvent SumCopied()
    End Sub

#End Region

End Class
End Namespace
