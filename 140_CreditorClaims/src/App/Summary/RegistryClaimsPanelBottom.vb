' Shows a registry's claim totals, split into confirmed and unconfirmed amounts and into paid and
' unpaid amounts with percentages, and lets the user copy them as text. Callers pass every figure
' through SetSums, which stores them and redraws the sum views at once. Icons are filled
' separately when the control loads. The copy link builds its text from what the sum views
' currently display, so the text reflects the last SetSums call. A click copies and also sends a
' statistic, while the double-click handler only copies.
Imports OBVEVO.UIBase

Namespace App.Summary
Partial Class RegistryClaimsPanelBottom
    ''' <summary>
    ''' Optional heading. It becomes the first line of the copied text only when it is not null or
    ''' empty.
    ''' </summary>
    Private mHeadText As String
    Private mTotalSum As Decimal
    Private mConfirmedPaidSum As Decimal
    Private mConfirmedPaidPercent As Double
    Private mConfirmedUnpaidSum As Decimal
    Private mConfirmedUnpaidPercent As Double
    Private mUnconfirmedPaidSum As Decimal
    Private mUnconfirmedPaidPercent As Double
    Private mUnconfirmedUnpaidSum As Decimal
    Private mUnconfirmedUnpaidPercent As Double

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' All values are stored before ShowSums runs, so the views and later clipboard text use the
    ''' same figures. Calling it again replaces every value and redraws. Percentages are passed to
    ''' the views unchanged, with no check that they match the sums.
    ''' </summary>
    Public Sub SetSums(ByVal pHeadText As String, ByVal pTotalSum As Decimal, ByVal pConfirmedPaidSum As Decimal,
                    ByVal pConfirmedPaidPercent As Double, ByVal pConfirmedUnpaidSum As Decimal, ByVal pConfirmedUnpaidPercent As Double,
                    ByVal pUnconfirmedPaidSum As Decimal, ByVal pUnconfirmedPaidPercent As Double, ByVal pUnconfirmedUnpaidSum As Decimal, ByVal pUnconfirmedUnpaidPercent As Double)
        mHeadText = pHeadText
        mTotalSum = pTotalSum
        mConfirmedPaidSum = pConfirmedPaidSum
        mConfirmedPaidPercent = pConfirmedPaidPercent
        mConfirmedUnpaidSum = pConfirmedUnpaidSum
        mConfirmedUnpaidPercent = pConfirmedUnpaidPercent
        mUnconfirmedPaidSum = pUnconfirmedPaidSum
        mUnconfirmedPaidPercent = pUnconfirmedPaidPercent
        mUnconfirmedUnpaidSum = pUnconfirmedUnpaidSum
        mUnconfirmedUnpaidPercent = pUnconfirmedUnpaidPercent

        ShowSums()
    End Sub

    Private Sub ShowSums()
        ' The total gets 0 as its percent and settings without IsShowPercent, so presumably only
        ' the amount appears, in a larger bold font than the details.
        ucTotalSum.SetContent("Итого:", mTotalSum, 0, New SumView.DisplaySettings() With
                         {
                             .SumTextFont = New Font("Segoe UI", 13.25F, FontStyle.Bold)
                         }
                    )

        Dim SumDetailsFont = New Font("Segoe UI", 11.0F)
        ' One settings instance is shared by all four detail views, so they share fonts and
        ' percent display.
        Dim details = New SumView.DisplaySettings() With
                     {
                         .SumTextFont = SumDetailsFont,
                         .IsShowPercent = True,
                         .PercentTextFont = New Font("Segoe UI", 11.0F, FontStyle.Bold)
                     }

        ucConfirmedPaidSum.SetContent(", погашено", mConfirmedPaidSum, mConfirmedPaidPercent, details)

        ucConfirmedUnpaidSum.SetContent(", не погашено", mConfirmedUnpaidSum, mConfirmedUnpaidPercent, details)

        ucUnconfirmedPaidSum.SetContent("погашено с учётом неподтверждённых расходов", mUnconfirmedPaidSum, mUnconfirmedPaidPercent, details)

        ucUnconfirmedUnpaidSum.SetContent(", не погашено с учётом неподтвержденных расходов", mUnconfirmedUnpaidSum, mUnconfirmedUnpaidPercent, details)

        tlpIconsText.Font = New Font("Segoe UI", 9.0F)
        tlpIconsText.ForeColor = Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(138, Byte), Integer))

        ' The link reuses the same font object as the detail sums, keeping their text size equal.
        linkCopyAll.Font = SumDetailsFont
    End Sub

    ''' <summary>
    ''' Icons are set on Load rather than in SetSums, so they appear even before any sums are
    ''' supplied.
    ''' </summary>
    Private Sub RegistryClaimsPanelBottom_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadIcons()
    End Sub

    Private Sub LoadIcons()
        pbJoint.Image = IconList.GetImage("linked.png")
        pbArchival.Image = IconList.GetImage("archive.png")
        pbNotIncluded.Image = IconList.GetImage("stoped.png")
        pbExcluded.Image = IconList.GetImage("deleted.png")
        pbTransferred.Image = IconList.GetImage("moved.png")
        pbRefused.Image = IconList.GetImage("otkaz.png")
    End Sub

    Private Sub linkCopyAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles linkCopyAll.Click
        CopyToClipboard()

        SendStatistic()
    End Sub

    Private Sub linkCopyAll_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles linkCopyAll.DoubleClick
        CopyToClipboard()
    End Sub

    ''' <summary>
    ''' The layout is the optional heading line, then total, confirmed paid and confirmed unpaid on
    ''' one line, a line break, then both unconfirmed figures. No separators are added beyond what
    ''' FormatDisplayText returns.
    ''' </summary>
    Private Sub CopyToClipboard()
        Dim sb As New System.Text.StringBuilder()

        If Not String.IsNullOrEmpty(mHeadText) Then
            sb.AppendLine(mHeadText)
        End If

        sb.Append(ucTotalSum.FormatDisplayText())
        sb.Append(ucConfirmedPaidSum.FormatDisplayText())
        sb.Append(ucConfirmedUnpaidSum.FormatDisplayText()).AppendLine()

        sb.Append(ucUnconfirmedPaidSum.FormatDisplayText())
        sb.Append(ucUnconfirmedUnpaidSum.FormatDisplayText())

        My.Computer.Clipboard.SetText(sb.ToString())
    End Sub


    ''' <summary>
    ''' Declared Shared because it touches only the global controller instance. It sends one fixed
    ''' section with Nothing as the second argument.
    ''' </summary>
    Private Shared Sub SendStatistic()
        ' DirectCast throws InvalidCastException if the controller instance does not implement
        ' MainController.
        DirectCast(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.DMAMAStat330UC, Nothing)
    End Sub

End Class
End Namespace
