#Region "Imports"


#End Region

Namespace App.Summary
''' <summary>
''' Элемент для отображения поля "Сумма" (процент и т.д.)
''' </summary>
''' <remarks></remarks>
Partial Friend Class SumView

#Region "Support classes"

   ''' <summary>
   ''' A Nothing font leaves that group's current font unchanged.
   ''' </summary>
   Friend Class DisplaySettings

      Public Property SumTextFont As Font
      Public Property IsSumTextBold As Boolean
      Public Property PercentTextFont As Font
      Public Property IsPercentTextBold As Boolean
      Public Property IsShowPercent As Boolean

   End Class

#End Region

#Region "Private fields"

   ''' <summary>
   ''' Объект, управляющий параметрами элементов контрола
   ''' </summary>
   ''' <remarks></remarks>
   Private _ControlTroller As DisplaySettings
   ''' <summary>
   ''' Текст, изображающий размер суммы
   ''' </summary>
   ''' <remarks></remarks>
   Private _sText As String
   ''' <summary>
   ''' Сумма в рублях
   ''' </summary>
   ''' <remarks></remarks>
   Private _cSum As Decimal
   ''' <summary>
   ''' Процент суммы
   ''' </summary>
   ''' <remarks></remarks>
   Private _dPercent As Double

#End Region

#Region "Constructor"

   ''' <summary>
   ''' Конструктор
   ''' </summary>
   ''' <remarks></remarks>
   Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

   End Sub

#End Region

#Region "Public methods"

   ''' <summary>
   ''' Задает содержимое контрола для секции сумма
   ''' </summary>
   ''' <param name="Text">текст</param>
   ''' <param name="Sum">Мера величины суммы в рублях</param>
   ''' <param name="Percent">Процент</param>
   ''' <remarks></remarks>
   Public Sub SetContent(ByVal Text As String,
                         ByVal Sum As Decimal,
                         Optional ByVal Percent As Double = 0,
                         Optional ByVal viewSettings As DisplaySettings = Nothing)
      _sText = Text
      _cSum = Sum
      _dPercent = Percent
      ' Passing Nothing here does not clear fonts or visibility from an earlier call; see
      ' UpdateFont.
      _ControlTroller = viewSettings
      UpdateView()
   End Sub

#End Region

#Region "Private methods"

   ''' <summary>
   ''' Заполняет контрол значениями
   ''' </summary>
   ''' <remarks></remarks>
   Private Sub UpdateView()
      UpdateFont()
      'Заполняет текст
      lblSumText.Text = _sText
      'Заполняет значение
      lblSum.Text = Accounting.NumberFormatter.FormatAmount(_cSum)
      'Заполнение процента
      lblPercent.Text = Accounting.NumberFormatter.FormatPercent(_dPercent)
      ' The icon is fetched again on every refresh.
      pbCopy.Image = OBVEVO.UIBase.IconList.GetImage("copy_icon_red.png")
   End Sub

   ''' <summary>
   ''' Обновляет шрифты в элементах контрола
   ''' </summary>
   ''' <remarks></remarks>
   Private Sub UpdateFont()
      ' Without settings, the fonts and percent visibility keep whatever the designer or an
      ' earlier call left; nothing is reset.
      If _ControlTroller Is Nothing Then Exit Sub

      If Not _ControlTroller.SumTextFont Is Nothing Then
         lblSumText.Font = _ControlTroller.SumTextFont
         lblSum.Font = _ControlTroller.SumTextFont
         lblRubText.Font = _ControlTroller.SumTextFont
      End If

      ' Bold is built from each label's current font, so it follows a font set just above; with
      ' the flag off, an already bold font stays bold.
      If _ControlTroller.IsSumTextBold Then
         lblSumText.Font = New System.Drawing.Font(lblSumText.Font, FontStyle.Bold)
         lblSum.Font = New System.Drawing.Font(lblSum.Font, FontStyle.Bold)
         lblRubText.Font = New System.Drawing.Font(lblRubText.Font, FontStyle.Bold)
      End If

      tlpPercent.Visible = _ControlTroller.IsShowPercent

      If Not _ControlTroller.PercentTextFont Is Nothing Then
         lblBeginPercentText.Font = _ControlTroller.PercentTextFont
         lblPercent.Font = _ControlTroller.PercentTextFont
         lblEndPercentText.Font = _ControlTroller.PercentTextFont
      End If

      If _ControlTroller.IsPercentTextBold Then
         lblBeginPercentText.Font = New System.Drawing.Font(lblBeginPercentText.Font, FontStyle.Bold)
         lblPercent.Font = New System.Drawing.Font(lblPercent.Font, FontStyle.Bold)
         lblEndPercentText.Font = New System.Drawing.Font(lblEndPercentText.Font, FontStyle.Bold)
      End If
   End Sub

#End Region

#Region "Control events"

   Private Sub pbCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbCopy.Click
            ' Copies the bare number in current-culture "N2" format, e.g. 1234.5 gives "1,234.50"
            ' under en-US, without the ruble suffix.
            My.Computer.Clipboard.SetText(_cSum.ToString("N2"))
            SendStatistic()
        End Sub

   Private Shared Sub SendStatistic()
       ' CType throws InvalidCastException if the controller instance does not implement
       ' MainController.
       CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.CreditorClaimSumCopyToClipboard, Nothing)
   End Sub

#End Region

#Region "Public methods"

   Public Function FormatDisplayText() As String
      ' No settings means the percent is included, matching the designer default where the percent
      ' panel is visible.
      If _ControlTroller Is Nothing OrElse _ControlTroller.IsShowPercent Then
         Return String.Format("{0} {1} руб. ({2})", _sText, Accounting.NumberFormatter.FormatAmount(_cSum), Accounting.NumberFormatter.FormatPercent(_dPercent))
      Else
         Return String.Format("{0} {1} руб.", _sText, Accounting.NumberFormatter.FormatAmount(_cSum))
      End If
   End Function

#End Region

End Class
End Namespace
