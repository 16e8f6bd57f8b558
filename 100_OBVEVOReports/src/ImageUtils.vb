Option Explicit On

Imports System
Imports Xceed.Chart
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text


''' =========================================================================================
''' <summary>
''' Утилиты для рисования изображений, используемых в отчетах.
''' Метод CreateGraphImage выбирает, как строить графики - с использованием библиотеки построения 
''' Xceed или на основе собственных методов
''' </summary>
''' 
Public NotInheritable Class ImageUtils

    'Параметр, по которому выбирается библиотека построения графиков.
    'Значение его сохраняется в настройках
    Private Shared b_mXceedGraph As Boolean = True
    ' * Переменные для использования собственных методов построения графиков
    Private Shared GridColor As Color = Color.FromArgb(102, 102, 102)
    ''' <summary>
    ''' Shared drawing objects used by every call. They are never disposed here and must outlive
    ''' all callers.
    ''' </summary>
    Private Shared LightGray As Color = Color.FromArgb(153, 153, 153)
    Private Shared DarkGray As Color = Color.FromArgb(51, 51, 51)
    Private Shared LightGray02 As Color = Color.FromArgb(204, 204, 204)
    Private Shared PaleIndigo As Color = Color.FromArgb(102, 102, 255)
    Private Shared BrightRed As Color = Color.FromArgb(204, 51, 51)
    ''' <summary>
    ''' Black at alpha 40 of 255, so grid lines stay faint over the filled areas.
    ''' </summary>
    Private Shared Transparent40 As Color = Color.FromArgb(40, Color.Black)
    Private Shared pn_GridPen As New Pen(LightGray)
    Private Shared br_GridLegendBrush As Brush = New SolidBrush(GridColor)
    ''' <summary>
    ''' Pens.Black and Brushes.Black are system objects and must not be modified or disposed.
    ''' </summary>
    Private Shared pn_LinePen As Pen = Pens.Black
    Private Shared br_AreaBrush As Brush = New SolidBrush(LightGray02)
    Private Shared br_CrossButton As Brush = New SolidBrush(PaleIndigo)
    Private Shared pn_Cross As New Pen(BrightRed)
    Private Shared pn_Grid2Pen As New Pen(Transparent40)
    Private Shared pn_MarkerPen As Pen = Pens.Black
    Private Shared br_TextBrush As Brush = Brushes.Black

    'Переменные для цветной пирог-диаграммы
    Private Shared aad_GreyColor() As Color = {Color.White, Color.Gray}
    ''' <summary>
    ''' 14 colours, indexes 0 to 13. This matches 13 separate pie slices plus the grouped slice.
    ''' </summary>
    Private Shared aad_BWColor() As Color = {Color.OrangeRed, Color.Orange, Color.Yellow, _
    Color.LimeGreen, Color.PaleTurquoise, Color.DodgerBlue, _
    Color.MediumOrchid, Color.Firebrick, Color.SandyBrown, _
    Color.Moccasin, Color.DarkKhaki, Color.ForestGreen, _
    Color.Teal, Color.Blue}


    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Построение обычного графика в зависимости от вида отображения графика,
    ''' выбранного в персональных настройках
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Title">Заголовок графика</param>
    ''' <param name="TitleFont">Шрифт заголовка графика</param>
    ''' <param name="Data">Ряд точек</param>
    ''' <param name="LabelFormatString">Формат отображения точек по осям</param>
    ''' 
    Public Shared Function CreateGraphImage(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, _
        ByVal Title As String, ByVal TitleFont As Font, _
        ByVal Data As DateValueSeries, Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") _
        As Bitmap

        ' AAdvGraphicView is read from the shared settings on every call. The Xceed branch
        ' receives neither Title nor TitleFont, so its image carries no title.
        If Global.OBVEVO.Common.Settings.Instance.AAdvGraphicView Then
            Return XceedGraph(ImageWidth, ImageHeight, Data, LabelFormatString)
        Else
            Return CommonGraph(ImageWidth, ImageHeight, Title, TitleFont, Data, LabelFormatString)
        End If
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Построение круговой диаграммы в зависимости от вида отображения графика,
    ''' выбранного в персональных настройках
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Title">Заголовок графика</param>
    ''' <param name="TitleFont">Шрифт заголовка графика</param>
    ''' <param name="Data">Ряд точек</param>
    ''' <param name="LabelFormatString">Формат отображения точек по осям</param>
    ''' <param name="IsColor">true - цветная заливка, false - черно-белая</param>
    ''' 
    Public Shared Function CreatePieImage(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, _
        ByVal Title As String, ByVal TitleFont As Font, _
        ByVal Data As NameValueSeries, Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}", Optional ByVal IsColor As Boolean = True) As Bitmap

        ' IsColor reaches only the Xceed branch. Both branches may return Nothing for empty
        ' input.
        If Global.OBVEVO.Common.Settings.Instance.AAdvGraphicView Then
            Return XCeedPie(ImageWidth, ImageHeight, Data, IsColor)
        Else
            Return CommonPie(ImageWidth, ImageHeight, Title, TitleFont, Data, LabelFormatString)
        End If
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Построение графика точки пересечения в зависимости от вида отображения графика,
    ''' выбранного в персональных настройках
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Title">Заголовок графика</param>
    ''' <param name="TitleFont">Шрифт заголовка графика</param>
    ''' <param name="Data">структура с издержеками, выручкой и единицей измерения</param>
    Public Shared Function CreateCrossGraphImage(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal Title As String, _
        ByVal TitleFont As Font, _
        ByVal Data As CrossValue) As Bitmap

        ' Both branches check the same amounts and draw a message image rather than returning
        ' Nothing when the data cannot be plotted.
        If Global.OBVEVO.Common.Settings.Instance.AAdvGraphicView Then
            Return XceedCrossGraph(ImageWidth, ImageHeight, Data)
        Else
            Return CommonCrossGraph(ImageWidth, ImageHeight, Title, TitleFont, Data)
        End If
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Создание обычного графика с помощью Xceed
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Data">Ряд точек</param>
    ''' <param name="LabelFormatString">Формат отображения точек по осям</param>
    ''' 
    Public Shared Function XceedGraph(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal Data As DateValueSeries, _
        Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") As Bitmap


        ' A line needs two points. Fewer, or no series, gives Nothing, which callers must
        ' handle.
        If (Data Is Nothing) OrElse (Data.Count < 2) Then
            Return Nothing
        End If

        'Делаем проверку данных на NaN или Infinity. Если такие данные есть, то заменяем на 0.
        For i As Integer = 0 To Data.Count - 1
            ' NaN and Infinity are set to 0 before any drawing, so axis scaling and labels get
            ' finite numbers.
            If Double.IsNaN(Data.Item(i).Value) OrElse Double.IsInfinity(Data.Item(i).Value) Then
                Data.Item(i).Value = 0
            End If
        Next i
        Const a_YMargin As Single = 10

        'Определение координат точек
        Dim m_ChartControl As New ChartControl
        m_ChartControl.Width = ImageWidth
        m_ChartControl.Height = ImageHeight
        'Задаем белый фон
        m_ChartControl.Background.FillEffect.SetSolidColor(Color.White)
        m_ChartControl.Background.StandardFrame.BevelWidth = 0
        'отключаем сглаживание
        m_ChartControl.Settings.EnableAntialiasing = False

        Dim m_Font As New Font("Arial", 7.5!)
        Dim m_Chart As Xceed.Chart.Core.Chart = m_ChartControl.Charts(0)
        m_Chart.MarginMode = GraphicsCore.MarginMode.TopLeft
        ' With a_YMargin 10 the top margin is 5.
        m_Chart.Margins = New RectangleF(6, a_YMargin / 2, 88, 84)

        'Настройка осей графика
        'Ось Y, Величины
        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryY).Text.Font = m_Font
        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryY).SetMajorShowAtWall(Xceed.Chart.Core.ChartWallType.Left, True)

        'Ось X, Даты
        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).Text.Font = m_Font
        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).SetMajorShowAtWall(Xceed.Chart.Core.ChartWallType.Left, True)
        ' Automatic labels are off, so the dates added below are the only X labels.
        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).DimensionScale.AutoLabels = False
        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).SetPredefinedTextLayout(Xceed.Chart.Core.PredefinedTextLayout.Angle90)
        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).DimensionScale.DisplayDataPointsBetweenTicks = False

        m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryZ).Visible = False

        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Right).Visible = False
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Right).Width = 0
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Right).Border.Width = 0

        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Back).Visible = False
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Back).Width = 0
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Back).Border.Width = 0

        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Left).Visible = False
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Left).Width = 0
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Left).Border.Width = 0

        m_Chart.View.SetPredefinedProjection(GraphicsCore.PredefinedProjection.Projection0)

        'Создание Обычного графика
        Dim m_Series As Xceed.Chart.Core.AreaSeries = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Area), Xceed.Chart.Core.AreaSeries)

        m_Series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None

        m_Series.AreaFillEffect.SetGradient(GraphicsCore.GradientStyle.Horizontal, GraphicsCore.GradientVariant.Variant1, Color.LightGray, Color.White)
        m_Series.AreaFillEffect.SetTransparencyPercent(50.0F)

        m_Series.DataLabels.Mode = Xceed.Chart.Core.DataLabelsMode.Every
        m_Series.DataLabels.ArrowLength = 2

        m_Series.DataLabels.Text.Font = m_Font
        m_Series.Markers.Visible = True
        m_Series.Markers.Style = Xceed.Chart.Core.PointStyle.Donut
        m_Series.Markers.Height = 0.6F
        m_Series.Markers.Width = 0.6F
        m_Series.Markers.FillEffect.SetSolidColor(Color.LightGray)
        m_Series.AreaBorder.Width = 2
        ' Example: 5 points give 0, raised to 1 on the next line. 25 points give 2, lowered to
        ' 1. 30 points give 3, lowered to 2. 45 points give 4, lowered to 3. Below 30 points
        ' every point gets a label.
        Dim DrawEvery As Integer = Data.Count \ 10
        If DrawEvery < 1 Then DrawEvery += 1
        If DrawEvery >= 2 Then DrawEvery -= 1
        m_Series.DataLabels.DrawEvery = DrawEvery
        m_Series.DataLabels.Text.TextOverlapsImage = True

        m_Series.DataLabels.Text.Backplane.Visible = True
        m_Series.DataLabels.Text.Backplane.FillEffect.SetSolidColor(Color.White)

        Dim PointIndex As Integer = 0
        Dim ValueMultiplier As Integer
        ' Only the exact string "{0:P}" is treated as a percentage. Values are then multiplied
        ' by 100 and " %" is appended. Any other format string leaves values as they are;
        ' apart from this test, the Xceed chart does not use LabelFormatString.
        If LabelFormatString = "{0:P}" Then
            m_Series.DataLabels.Format = "<value> %"
            ValueMultiplier = 100
        Else
            m_Series.DataLabels.Format = "<value>"
            ValueMultiplier = 1
        End If

        For PointIndex = 0 To Data.Count - 1
            m_Series.Add(Data.Item(PointIndex).Value * ValueMultiplier)
            m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).Labels.Add(Data.Item(PointIndex).Date.ToString("MM.yyyy"))
        Next PointIndex

        ' The bitmap is 24 bpp with no alpha channel, so everything off the chart shows the
        ' white background. The caller owns the returned bitmap.
        Dim Bmp As New Bitmap(m_ChartControl.Width, m_ChartControl.Height, PixelFormat.Format24bppRgb)
        m_ChartControl.ImageExport.RenderToBitmap(Bmp)
        Return Bmp

    End Function

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Создание круговой диаграммы с помощью Xceed
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Data">Ряд точек</param>
    ''' <param name="IsColor">true - цветная заливка, false - черно-белая</param>
    ''' 
    Public Shared Function XCeedPie(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, ByVal Data As NameValueSeries, Optional ByVal IsColor As Boolean = True) As Bitmap


        ' An empty series or a zero total gives Nothing. Percent shares would need a division
        ' by the sum.
        If (Data Is Nothing) OrElse (Data.Count < 1) Then
            Return Nothing
        End If
        If Data.SumValue = 0 Then
            Return Nothing
        End If


        For i As Integer = 0 To Data.Count - 1
            If Double.IsNaN(Data.Item(i).Value) OrElse Double.IsInfinity(Data.Item(i).Value) Then
                Data.Item(i).Value = 0
            End If
        Next i

        'Определение координат точек
        Dim m_ChartControl As New ChartControl
        m_ChartControl.Width = ImageWidth
        m_ChartControl.Height = ImageHeight
        'Задаем белый фон
        m_ChartControl.Background.FillEffect.SetSolidColor(Color.White)
        m_ChartControl.Background.StandardFrame.BevelWidth = 0

        Dim m_Font As New Font("Arial", 7.5!)

        'Устанавливаем отриовку и вывод легенды
        Dim m_Legend As New Xceed.Chart.Core.Legend
        ' The legend that takes effect is the one Legends.Add returns. Its settings are
        ' applied below.
        m_Legend = m_ChartControl.Legends.Add()
        m_Legend.SetPredefinedLegendStyle(Xceed.Chart.Core.PredefinedLegendStyle.LabelPercent)
        m_Legend.Data.TextProps.Font = m_Font
        m_Legend.Mode = Xceed.Chart.Core.LegendMode.DataPoints

        Dim m_Chart As New Xceed.Chart.Core.Chart
        m_Chart = m_ChartControl.Charts(0)
        m_Chart.Margins = New RectangleF(27, 18, 50, 65)

        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Right).Visible = False
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Right).Width = 0
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Right).Border.Width = 0

        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Back).Visible = False
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Back).Width = 0
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Back).Border.Width = 0

        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Left).Visible = False
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Left).Width = 0
        m_Chart.Walls.GetWall(Xceed.Chart.Core.ChartWallType.Left).Border.Width = 0

        m_Chart.View.SetPredefinedProjection(GraphicsCore.PredefinedProjection.Projection0)


        Dim m_Series As Xceed.Chart.Core.PieSeries
        m_Series = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Pie), Xceed.Chart.Core.PieSeries)
        m_Series.PieBorder.Color = Color.Black
        m_Series.PieBorder.Width = 1
        ' Rotates the first, largest slice away from the 0 degree start.
        m_Series.BeginAngle = 50
        m_Series.Appearance.FillMode = Xceed.Chart.Core.AppearanceFillMode.DataPoint
        m_Series.Legend.Format = "<percent> <label>"
        m_Series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
        m_Series.LabelMode = Xceed.Chart.Core.PieLabelMode.DataPointLabel
        m_Series.DataLabels.Mode = Xceed.Chart.Core.DataLabelsMode.Every
        m_Series.DataLabels.Format = "<percent> <label>"
        m_Series.DataLabels.Text.Font = m_Font
        m_Series.DataLabels.ArrowPointerLength = 2
        m_Series.DataLabels.ArrowLength = 2


        Dim Data_Index() As Double = New Double(Data.Count - 1) {}

        Dim Data_Name() As String = New String(Data.Count - 1) {}
        For j As Integer = 0 To Data.Count - 1
            Data_Index(j) = Data.Item(j).Value
            Data_Name(j) = Data.Item(j).Name
        Next j
        ' Sorts the values ascending and moves each name with its value, so the largest share
        ' ends up at index Count - 1. Array.Sort is not stable, so names of equal values may
        ' come out in any order.
        Array.Sort(Data_Index, Data_Name)


        ' Используем накопительную переменную, чтобы хранить сумму, которую необходимо показывать как "Другое".
        Dim AccumulativeOther As Double = 0
        ' Индекс, до которого включительно все точки складываются, чтобы показать их в виде "Другое". Значение -1 означает, что ничего не складывается.
        Dim IndexToAccumulateOtherAfter As Integer = -1
        ' Количество секторов, которые хотим показывать.
        Dim MaxSectorsToDisplay As Integer = 13

        ' Проверяем, есть ли у нас больше секторов, чем необходимо отображать. Если это так, группируем все более мелкие точки в сегменте "Другое".
        If Data.Count > MaxSectorsToDisplay Then
            ' Все значения с индексом до заданного включительно не показываются как отдельная доля; они будут показаны в сегменте "Другое".
            IndexToAccumulateOtherAfter = Data.Count - 1 - MaxSectorsToDisplay

            For j As Integer = 0 To IndexToAccumulateOtherAfter
                AccumulativeOther += Data_Index(j)
            Next j
        End If

        ' Любая доля не более этого процента не будет отображаться отдельно, а объединится в доле "Другое".
        Dim PieThresholdPercent As Double = 2
        ' Процент, который каждое значение добавляет к итоговой сумме
        Dim PercentPerOneSum As Double = 100 / CDbl(Data.SumValue)

        ' Walks from the largest value down and stops above the pre-grouped part, so slices
        ' are added in decreasing size. The sort is ascending, so once one value falls to the
        ' threshold every later value is at most as large and also falls to it.
        For i As Integer = Data.Count - 1 To IndexToAccumulateOtherAfter + 1 Step -1
            If (Data_Index(i) * PercentPerOneSum) > PieThresholdPercent Then
                'Добавляем круг, помеченный меткой и заполненный
                m_Series.AddPie(Data_Index(i), 3, TrimedString(Data_Name(i), 30), Fill(Data.Count - 1 - i, IsColor))
            Else
                ' Суммируем мелкие доли в категорию "Другое".
                AccumulativeOther += Data_Index(i)
            End If
        Next i

        ' Добавляем категорию "Другое", если в нее входит хотя бы одно значение.
        If AccumulativeOther > 0 Then
            ' The slice label is built from PieThresholdPercent, so changing the threshold
            ' also changes the label.
            m_Series.AddPie(AccumulativeOther, 3, "Менее " + Convert.ToString(PieThresholdPercent) + "%", New Xceed.Chart.Standard.FillEffect(Color.LightGray))
        End If

        Dim Bmp As New Bitmap(m_ChartControl.Width, m_ChartControl.Height, PixelFormat.Format24bppRgb)
        m_ChartControl.ImageExport.RenderToBitmap(Bmp)
        Return Bmp
    End Function

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Построение графика точки пересечения с помощью библиотеки Xceed
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Data">структура с издержеками, выручкой и единицей измерения</param>
    ''' 
    Public Shared Function XceedCrossGraph(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal Data As CrossValue) As Bitmap


        ' * Определение координат точек
        Dim m_ChartControl As New ChartControl
        m_ChartControl.Width = ImageWidth
        m_ChartControl.Height = ImageHeight

        ' * Задаем белый фон
        m_ChartControl.Background.FillEffect.SetSolidColor(Color.White)
        m_ChartControl.Background.StandardFrame.BevelWidth = 0

        'отключаем сглаживание
        m_ChartControl.Settings.EnableAntialiasing = False

        Dim m_Chart As Xceed.Chart.Core.Chart = m_ChartControl.Charts(0)

        ' All three amounts must be positive, and Receipts must differ from VariableCost
        ' because PointK divides by their difference. Otherwise the chart is hidden and only a
        ' centered message is rendered. A bitmap of the requested size is still returned,
        ' never Nothing.
        If (Data.Receipts <= 0) OrElse (Data.ConstantCost <= 0) OrElse (Data.VariableCost <= 0) OrElse (Data.Receipts - Data.VariableCost = 0) Then
            m_Chart.Visible = False
            Dim DefaultLabel As New Xceed.Chart.Standard.ChartLabel
            DefaultLabel.Text = "НЕТ ДАННЫХ ДЛЯ ПОСТРОЕНИЯ ГРАФИКА"
            DefaultLabel.TextProps.VertAlign = GraphicsCore.VertAlign.Center
            DefaultLabel.TextProps.HorzAlign = GraphicsCore.HorzAlign.Center
            DefaultLabel.TextProps.Font = New Font("Arial", 12)
            DefaultLabel.TextProps.Backplane.Visible = False

            m_ChartControl.Labels.Add(DefaultLabel)
        Else
            Dim m_Font As New Font("Arial", 7.5!)

            m_Chart.MarginMode = GraphicsCore.MarginMode.TopLeft
            m_Chart.Margins = New RectangleF(10, 2, 88, 84)

            ' * Настройка осей графика
            Dim PointK As Double = Math.Round((Data.Receipts * Data.ConstantCost) / (Data.Receipts - Data.VariableCost), 2)
            ' Adds 10% headroom and rounds to a multiple of 1000. Example: Receipts 12345
            ' gives 13.5795, rounded to 14, so 14000. Math.Round sends halves to even, so 2.5
            ' becomes 2. Any R·1.1 up to 500 gives 0. When K is above Receipts, the axis is
            ' sized from K instead.
            Dim MaxAxis As Double = Math.Round((Data.Receipts * 1.1) / 1000) * 1000
            If PointK > Data.Receipts Then
                MaxAxis = Math.Round((PointK * 1.1) / 1000) * 1000
            End If
            ' * Ось от выручки
            SetValueAxis(m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX), m_Font, PointK, MaxAxis)

            ' * Ось для Издержек
            SetValueAxis(m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryY), m_Font, PointK, MaxAxis)


            m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryZ).Visible = False

            m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).SetPredefinedTextLayout(Xceed.Chart.Core.PredefinedTextLayout.Angle90)
            m_Chart.Axis(Xceed.Chart.Core.StandardAxis.PrimaryX).ScaleMode = Xceed.Chart.Core.AxisScaleMode.Linear


            'Рисование точки К
            Dim m_PointSeries As Xceed.Chart.Core.PointSeries = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Point), Xceed.Chart.Core.PointSeries)
            m_PointSeries.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
            m_PointSeries.PointStyle = Xceed.Chart.Core.PointStyle.Diamond
            m_PointSeries.PointFillEffect.SetSolidColor(Color.Black)
            m_PointSeries.Size = 1
            ' Both axes share the same range, so K sits on the revenue diagonal at (K, K).
            m_PointSeries.AddPoint(PointK, PointK, 0, "K")
            m_PointSeries.UseXValues = True
            m_PointSeries.DataLabels.Format = "<label>"

            m_PointSeries.DataLabels.Text.Backplane.Visible = False
            m_PointSeries.DataLabels.ArrowLength = 1
            m_PointSeries.DataLabels.ArrowPointerLength = 0

            'Подписи осей

            'выручка
            Dim SubLabel As New Xceed.Chart.Standard.ChartLabel
            SubLabel.Text = String.Format("Выручка от реализации, {0}", Data.Unit)
            SubLabel.HorizontalMargin = 50
            SubLabel.VerticalMargin = 100
            SubLabel.TextProps.VertAlign = GraphicsCore.VertAlign.Top
            SubLabel.TextProps.Font = New Font("Arial", 10)
            SubLabel.TextProps.Backplane.Visible = False
            m_ChartControl.Labels.Add(SubLabel)

            'издержки
            SubLabel = New Xceed.Chart.Standard.ChartLabel
            SubLabel.Text = String.Format("Затраты, доходы, {0}", Data.Unit)
            SubLabel.HorizontalMargin = 4
            SubLabel.VerticalMargin = 70
            SubLabel.TextProps.VertAlign = GraphicsCore.VertAlign.Top
            SubLabel.TextProps.HorzAlign = GraphicsCore.HorzAlign.Right
            SubLabel.TextProps.Font = New Font("Arial", 10)
            SubLabel.TextProps.Backplane.Visible = False
            SubLabel.TextProps.Orientation = 90
            'Подписываем ось ординат ("Рубли")
            m_ChartControl.Labels.Add(SubLabel)

            DrawXceedNote(m_Chart, MaxAxis, PointK, Data)

            ' * Заполнение области убытка
            ' * 1 аргумент (x, y) - координаты верхнего конца гипотенузы треугольника
            ' * 2 аргумент (x, y) - координаты нижнего конца катета треугольника
            ' * 3 аргумент (x, y) - координаты конечной точки катета треугольника
            HatchedArea(m_Chart, 0, 0, PointK, PointK, Data.ConstantCost, 0, 0, PointK)

            ' * Заполнение области прибыли
            HatchedArea(m_Chart, PointK, PointK, CrossFunction(Data, MaxAxis, True), MaxAxis, _
                0, PointK, MaxAxis - CrossFunction(Data, MaxAxis, True), MaxAxis)

            ' Points go to the chart as value first and X-value second, so this is a vertical
            ' segment at X 0 running from 0 to MaxAxis. No line series is added for revenue
            ' (value equals X). That line is traced by the hatched areas instead: the loss
            ' base runs from (0, 0) to (K, K), and the profit band tops out at MaxAxis when X
            ' is MaxAxis.
            DrawXceedLine(m_Chart, 0, 0, MaxAxis, 0)

            ' Total cost runs from ConstantCost at X 0 to its value at MaxAxis. Example: FC
            ' 200, VC 600, Receipts 1000, MaxAxis 1000 give a line from 200 to 800.
            DrawXceedLine(m_Chart, Data.ConstantCost, 0, CrossFunction(Data, MaxAxis, True), MaxAxis)

            DrawXceedLine(m_Chart, 0, 0, CrossFunction(Data, MaxAxis, False), MaxAxis)

            Dim m_LineSeries As Xceed.Chart.Core.LineSeries
            m_LineSeries = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Line), Xceed.Chart.Core.LineSeries)
            m_LineSeries.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
            ' * сетка
            m_LineSeries.AddXYZ(PointK, 0, 0)
            ' Together with the points around it, this draws a guide from K on the cost axis
            ' across to K and down to the revenue axis.
            m_LineSeries.AddXYZ(PointK, PointK, 0)
            m_LineSeries.AddXYZ(0, PointK, 0)
            m_LineSeries.UseXValues = True
            m_LineSeries.DataLabels.Format = String.Empty
        End If

        Dim m_Bmp As New Bitmap(m_ChartControl.Width, m_ChartControl.Height, PixelFormat.Format24bppRgb)
        m_ChartControl.ImageExport.RenderToBitmap(m_Bmp)
        Return m_Bmp

    End Function

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Рисует примечание на листе диаграммы
    ''' </summary>
    ''' <param name="pointK">Точка К пересечения прямых издержек и выручки</param>
    ''' <param name="maxAxis">Макс. значение выручки</param>
    ''' <param name="Data">структура с издержеками, выручкой и единицей измерения</param>
    Public Shared Sub DrawXceedNote(ByVal m_Chart As Xceed.Chart.Core.Chart, _
        ByVal maxAxis As Double, _
        ByVal pointK As Double, _
        ByVal Data As CrossValue)
        ' In this method axisY holds a position along the revenue (X) axis and axisX holds a
        ' cost level. DrawXceedLine takes the value first. DrawXceedArrow and
        ' DrawXceedNoteText take the X position first. The callers below pass their arguments
        ' in those two orders. NoteSize scales with the axis: MaxAxis 1000 gives 13.8.
        Dim NoteSize As Double = maxAxis * 0.0138

        Dim axisY As Double = pointK / 2
        Dim axisX As Double = CrossFunction(Data, axisY, False)
        'Переменные издержки
        DrawXceedLine(m_Chart, axisX, axisY, 0, axisY)
        DrawXceedArrow(m_Chart, axisY, axisX, NoteSize, True)
        DrawXceedArrow(m_Chart, axisY, 0, NoteSize, False)
        DrawXceedNoteText(m_Chart, axisY + NoteSize, axisX / 2, GraphicsCore.HorzAlign.Right, "Переменные издержки")

        axisY = pointK + (maxAxis - pointK) / 3
        axisX = CrossFunction(Data, axisY, False)
        Dim axisX2 As Double = CrossFunction(Data, axisY, True)
        'Постоянные издержки
        DrawXceedLine(m_Chart, axisX, axisY, axisX2, axisY)
        DrawXceedArrow(m_Chart, axisY, axisX2, NoteSize, True)
        DrawXceedArrow(m_Chart, axisY, axisX, NoteSize, False)
        DrawXceedNoteText(m_Chart, axisY + NoteSize, axisX + (axisX2 - axisX) / 2, GraphicsCore.HorzAlign.Right, _
            String.Format("Постоянные{0}издержки", vbNewLine))

        axisY = pointK + (maxAxis - pointK) * 5 / 12
        axisX = axisY
        axisX2 = axisX + NoteSize * 4
        'Объем продаж
        DrawXceedLine(m_Chart, axisX, axisY, axisX2, axisY)
        DrawXceedArrow(m_Chart, axisY, axisX, NoteSize, False)
        DrawXceedNoteText(m_Chart, axisY, axisX2, GraphicsCore.HorzAlign.Left, _
            "Объем продаж")

        'Область чистой прибыли
        axisY = pointK + (maxAxis - pointK) * 2 / 3

        ' The leader starts at the middle of the profit band. Example: K 500 and MaxAxis 1000
        ' give X 833.33, total cost 700 and revenue 833, so the midpoint is 766.5.
        Dim axis_Y As Long = Math.Round(CrossFunction(Data, axisY, True))
        Dim axis_Y2 As Long = Math.Round(axisY)

        axisX = axis_Y + (axis_Y2 - axis_Y) / 2
        axisX2 = axis_Y2 + NoteSize * 4
        DrawXceedLine(m_Chart, axisX, axisY, axisX2, axisY)
        DrawXceedArrow(m_Chart, axisY, axisX, NoteSize, False)
        DrawXceedNoteText(m_Chart, axisY, axisX2, GraphicsCore.HorzAlign.Left, _
            "Область чистой прибыли")


        'Область чистых убытков
        axisY = pointK / 2


        axis_Y = Math.Round(axisY)
        axis_Y2 = Math.Round(CrossFunction(Data, axisY, True))
        axisX = axis_Y + (axis_Y2 - axis_Y) / 2
        axisX2 = axis_Y2 + NoteSize * 4
        DrawXceedLine(m_Chart, axisX, axisY, axisX2, axisY)
        DrawXceedArrow(m_Chart, axisY, axisX, NoteSize, False)
        DrawXceedNoteText(m_Chart, axisY, axisX2, GraphicsCore.HorzAlign.Left, _
            "Область чистых убытков")

        'Валовые издержки
        axisY = pointK * 2.0 / 3.0
        axisX = CrossFunction(Data, axisY, True)
        ' If total cost at X = 2K/3 is within 6 NoteSize of K, the leader ends 3 NoteSize
        ' above K; otherwise it runs 5 NoteSize up from the cost line. Example: K 500, cost
        ' 400 and NoteSize 13.8 give 100 > 82.8, so it runs from 400 to 469.
        If (CLng(pointK - axisX) <= (NoteSize * 6)) Then axisX2 = pointK + NoteSize * 3 Else axisX2 = axisX + NoteSize * 5
        DrawXceedLine(m_Chart, axisX, axisY, axisX2, axisY)

        DrawXceedArrow(m_Chart, axisY, axisX, NoteSize, False)
        DrawXceedNoteText(m_Chart, axisY, axisX2, GraphicsCore.HorzAlign.Left, _
    String.Format("Валовые издержки,{0}валовая стоимость", vbNewLine))
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Добавляет линию на график.
    ''' </summary>
    ''' <param name="m_Chart">Лист диаграммы, на который наносится линия.</param>
    ''' <param name="x">Координата X начала линии.</param>
    ''' <param name="y">Координата Y начала линии.</param>
    ''' <param name="x2">Координата X конца линии.</param>
    ''' <param name="y2">Координата Y конца линии.</param>
    Public Shared Sub DrawXceedLine(ByVal m_Chart As Xceed.Chart.Core.Chart, _
        ByVal y As Double, _
        ByVal x As Double, _
        ByVal y2 As Double, _
        ByVal x2 As Double)

        Dim m_LineSeries As Xceed.Chart.Core.LineSeries
        m_LineSeries = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Line), Xceed.Chart.Core.LineSeries)
        ' The first argument of each AddXYZ is the value (vertical) and the second is the
        ' X-value. UseXValues makes the chart place points by that X-value rather than by
        ' point index.
        m_LineSeries.AddXYZ(y, x, 0)
        m_LineSeries.AddXYZ(y2, x2, 0)
        m_LineSeries.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
        m_LineSeries.UseXValues = True
        m_LineSeries.DataLabels.Format = String.Empty
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Добавляет текст примечания.
    ''' </summary>
    ''' <param name="m_Chart">Лист диаграммы, на который наносится текст.</param>
    ''' <param name="x">Координата X начала линии.</param>
    ''' <param name="y">Координата Y начала линии.</param>
    ''' <param name="textAlign">Выравнивание по горизонтали.</param>
    ''' <param name="text">Текст, который нужно добавить.</param>
    Public Shared Sub DrawXceedNoteText(ByVal m_Chart As Xceed.Chart.Core.Chart, _
        ByVal x As Double, _
        ByVal y As Double, _
        ByVal textAlign As GraphicsCore.HorzAlign, _
        ByVal text As String)
        Dim m_PointSeries As Xceed.Chart.Core.PointSeries = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Point), Xceed.Chart.Core.PointSeries)
        m_PointSeries.AddPoint(y, x, 0, text)
        m_PointSeries.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
        m_PointSeries.PointStyle = Xceed.Chart.Core.PointStyle.Diamond
        m_PointSeries.PointFillEffect.SetSolidColor(Color.Black)
        m_PointSeries.Size = 0
        m_PointSeries.UseXValues = True
        m_PointSeries.DataLabels.Format = "<label>"

        m_PointSeries.DataLabels.Text.Backplane.Visible = False
        m_PointSeries.DataLabels.Text.HorzAlign = textAlign
        m_PointSeries.DataLabels.ArrowLength = 0
        m_PointSeries.DataLabels.ArrowPointerLength = 0
        m_PointSeries.DataLabels.Text.Font = New Font("Arial", 8.0F)
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Добавляет стрелки на график.
    ''' </summary>
    ''' <param name="m_Chart">Лист диаграммы, на который наносится текст.</param>
    ''' <param name="x">Координата X начала линии.</param>
    ''' <param name="y">Координата Y начала линии.</param>
    ''' <param name="sizeArrow">Размер стрелки.</param>
    ''' <param name="isUpArrow">True, если стрелка должна указывать вверх.</param>
    Public Shared Sub DrawXceedArrow(ByVal m_Chart As Xceed.Chart.Core.Chart, _
        ByVal x As Double, _
        ByVal y As Double, _
        ByVal sizeArrow As Double, _
        ByVal isUpArrow As Boolean)
        Dim m_ShapeSeries As Xceed.Chart.Core.ShapeSeries = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Shape), Xceed.Chart.Core.ShapeSeries)
        m_ShapeSeries.UseXValues = True

        ' Moves the shape half its size away from the point: down for an up arrow, up for a
        ' down arrow. The head then meets the end of the line.
        y += IIf(isUpArrow, -sizeArrow / 2, sizeArrow / 2)

        m_ShapeSeries.AddShape(y, x, 0, sizeArrow, sizeArrow, 0)
        m_ShapeSeries.ShapeStyle = CType(IIf(isUpArrow, Xceed.Chart.Core.BarStyle.UpArrow, Xceed.Chart.Core.BarStyle.DownArrow), Xceed.Chart.Core.BarStyle)
        m_ShapeSeries.ShapeFillEffect.SetSolidColor(Color.Black)
        m_ShapeSeries.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
        m_ShapeSeries.DataLabels.Format = String.Empty
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Функция: значение издержек для заданной выручки
    ''' </summary>
    ''' <param name="Data">структура с издержеками, выручкой и единицей измерения</param>
    ''' <param name="x">точка по оси X</param>
    ''' <param name="isAddConstCost">true - возвращает сумму постоянных и переменных издержек false - только переменных</param>
    Public Shared Function CrossFunction(ByVal Data As CrossValue, ByVal x As Double, ByVal isAddConstCost As Boolean) As Double
        ' Costs grow linearly with revenue. Example: Receipts 1000, VariableCost 600, x 500
        ' gives 300, or 500 with ConstantCost 200. The chart builders here call it only after
        ' checking Receipts > 0.
        Return Data.VariableCost * x / Data.Receipts + IIf(isAddConstCost, Data.ConstantCost, 0)
    End Function

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Выделяет области прибыли и убытков по графику
    ''' </summary>
    ''' <param name="m_Chart">Лист диаграммы, на который наносится текст.</param>
    ''' <param name="areaBottomBeginValue">Нижняя точка по уровню выручки начала заполняемой области.</param>
    ''' <param name="areaBottomBeginX">Нижняя точка по оси X начала заполняемой области.</param>
    ''' <param name="areaBottomEndValue">Нижняя точка по уровню выручки конца заполняемой области.</param>
    ''' <param name="areaBottomEndX">Нижняя точка по оси X конца заполняемой области.</param>
    ''' <param name="areaTopBeginValue">Верхняя точка по уровню выручки начала заполняемой области.</param>
    ''' <param name="areaTopBeginX">Верхняя точка по оси X начала заполняемой области.</param>
    ''' <param name="areaTopEndValue">Верхняя точка по уровню выручки конца заполняемой области.</param>
    ''' <param name="areaTopEndX">Верхняя точка по оси X конца заполняемой области.</param>
    Public Shared Sub HatchedArea(ByVal m_Chart As Xceed.Chart.Core.Chart, _
        ByVal areaBottomBeginValue As Double, _
        ByVal areaBottomBeginX As Double, _
        ByVal areaBottomEndValue As Double, _
        ByVal areaBottomEndX As Double, _
        ByVal areaTopBeginValue As Double, _
        ByVal areaTopBeginX As Double, _
        ByVal areaTopEndValue As Double, _
        ByVal areaTopEndX As Double)

        Dim m_AreaSeries As Xceed.Chart.Core.AreaSeries
        m_AreaSeries = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Area), Xceed.Chart.Core.AreaSeries)
        m_AreaSeries.MultiAreaMode = Xceed.Chart.Core.MultiAreaMode.Overlapped
        m_AreaSeries.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
        m_AreaSeries.AreaFillEffect.SetTransparencyPercent(100)
        m_AreaSeries.DataLabels.Format = String.Empty
        m_AreaSeries.UseXValues = True
        m_AreaSeries.AddXY(areaBottomBeginValue, areaBottomBeginX)
        m_AreaSeries.AddXY(areaBottomEndValue, areaBottomEndX)

        Dim m_AreaSeries2 As Xceed.Chart.Core.AreaSeries
        m_AreaSeries2 = DirectCast(m_Chart.Series.Add(Xceed.Chart.Core.SeriesType.Area), Xceed.Chart.Core.AreaSeries)
        ' In Stacked mode the values of this series are heights above the Overlapped series
        ' added just before it, not absolute levels. The base must therefore be added first
        ' and the band second. For the loss area, the band is ConstantCost high at X 0 and 0
        ' high at X = K. Its top edge then follows the total cost line from FC up to K.
        m_AreaSeries2.MultiAreaMode = Xceed.Chart.Core.MultiAreaMode.Stacked
        m_AreaSeries2.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None
        m_AreaSeries2.AreaFillEffect.SetPattern(HatchStyle.DarkUpwardDiagonal, Color.White, Color.Black)
        m_AreaSeries2.DataLabels.Format = String.Empty
        m_AreaSeries2.UseXValues = True
        m_AreaSeries2.AddXY(areaTopBeginValue, areaTopBeginX)
        m_AreaSeries2.AddXY(areaTopEndValue, areaTopEndX)
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Производит настройку оси
    ''' </summary>
    ''' <param name="m_Axis">Ось</param>
    ''' <param name="LabelFont">Шрифт надписи на оси</param>
    ''' <param name="pointK">Точка К пересечения прямых издержек и выручки</param>
    ''' <param name="maxAxis">Макс. значение выручки</param>
    Public Shared Sub SetValueAxis(ByVal m_Axis As Xceed.Chart.Core.Axis, _
        ByVal LabelFont As Font, _
        ByVal pointK As Double, _
        ByVal maxAxis As Double)
        m_Axis.Text.Font = LabelFont
        m_Axis.SetMajorShowAtWall(Xceed.Chart.Core.ChartWallType.Left, True)

        ' * Очищаем все деления
        m_Axis.NumericScale.MajorTickMode = Xceed.Chart.Core.MajorTickModeNumeric.ExplicitValues
        m_Axis.MajorTicks.Clear()

        ' * Рисуется 5 делений оси
        Dim AxisStep As Integer = 5
        Dim AxisCount As Integer
        Dim AxisTick1 As Double = 0
        Dim AxisTick2 As Double = 0
        ' Five explicit ticks at multiples of the rounded step. Example: MaxAxis 1000 gives a
        ' step of 200 and ticks 200, 400, 600, 800, 1000. No explicit tick is added at 0.
        Dim AxisPointStep As Double = Math.Round(maxAxis / AxisStep)
        For AxisCount = 1 To AxisStep
            AxisTick1 = AxisCount * AxisPointStep
            ' At the fourth tick the upper bound is MaxAxis itself. This catches K when
            ' rounding the step left the fifth multiple away from MaxAxis.
            If AxisCount + 1 <> AxisStep Then
                AxisTick2 = (AxisCount + 1) * AxisPointStep
            Else
                AxisTick2 = maxAxis
            End If
            ' K gets its own tick when it lies in [tick, next tick). In the example, K = 500
            ' falls in [400, 600) and is added. A K below the first step, such as 150, gets no
            ' tick.
            If (pointK >= AxisTick1) AndAlso (pointK < AxisTick2) Then
                m_Axis.MajorTicks.Add(pointK)
            End If

            m_Axis.MajorTicks.Add(AxisTick1)
        Next AxisCount
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Функция создания кисти заливки
    ''' </summary>
    ''' <param name="index">индекс цвета кисти</param>
    ''' <param name="IsColor">true - цветная заливка (по умолчанию) false - черно-белая</param>
    Public Shared Function Fill(ByVal index As Integer, Optional ByVal IsColor As Boolean = True) As Xceed.Chart.Standard.FillEffect
        Dim newFill As New Xceed.Chart.Standard.FillEffect()
        If IsColor = True Then
            ' Indexes past the 14-colour palette reuse the last colour.
            If index > UBound(aad_BWColor, 1) Then index = UBound(aad_BWColor, 1)
            newFill.SetSolidColor(aad_BWColor(index))
        Else
            ' Black-and-white mode alternates the two shades by even and odd index.
            newFill.SetSolidColor(aad_GreyColor(CInt((index Mod 2))))
        End If
        Return newFill
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Функция: обрезка длинной строки и добавление "..." в ее конце
    ''' </summary>
    ''' <param name="StringToTrim">строка которую надо обрезать</param>
    ''' <param name="Treshold">Длинна строки после преобразования</param>
    ''' <returns>Возвращает обрезанную строку + "...", если строка StringToTrim длиннее Treshold и
    ''' ее саму, если она менее </returns>
    Public Shared Function TrimedString(ByVal StringToTrim As String, ByVal Treshold As Integer) As String
        ' Keeps the first Treshold characters and appends "...", so the result is Treshold + 3
        ' long: a 35-character name with 30 gives 33 characters. StringToTrim must not be
        ' Nothing.
        If StringToTrim.Length > Treshold Then
            Return StringToTrim.Remove(Treshold, StringToTrim.Length - Treshold).Insert(Treshold, "...")
        Else
            Return StringToTrim
        End If
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Создание обычного графика при помощи собственных методов построения
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Title">Заголовок графика</param>
    ''' <param name="TitleFont">Шрифт заголовка графика</param>
    ''' <param name="Data">ряд точек</param>
    ''' <param name="LabelFormatString">Формат вывода числовых данных</param>
    ''' 
    Public Shared Function CommonGraph(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal Title As String, _
        ByVal TitleFont As Font, _
        ByVal Data As DateValueSeries, Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") As Bitmap

        If (Data Is Nothing) OrElse (Data.Count < 2) Then
            Return Nothing
        End If

        'Делаем проверку данных на NaN или Infinity. Если такие данные есть, то заменяем на 0.
        For i As Integer = 0 To Data.Count - 1
            If Double.IsNaN(Data.Item(i).Value) OrElse Double.IsInfinity(Data.Item(i).Value) Then
                Data.Item(i).Value = 0
            End If
        Next i

        ' The bitmap is 10 px wider than ImageWidth, while the layout below is computed from
        ' ImageWidth. The frame covers the full bitmap width.
        Dim bmp As New Bitmap(ImageWidth + 10, ImageHeight, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(bmp)

        'Очищаем фон
        g.Clear(Color.White)

        'Получаем шрифт заголовка оптимального размер
        Dim FontSize As Integer = 16
        ' The parameter is replaced by a new 16pt font of the same family, which then shrinks
        ' by 1pt until the title fits ImageWidth. A title too wide even at 1pt reaches size 0,
        ' which the Font constructor rejects with an ArgumentException.
        TitleFont = New Font(TitleFont.FontFamily, FontSize, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Dim TitleSize As SizeF = g.MeasureString(Title, TitleFont)
        While TitleSize.Width > ImageWidth
            ' Only fonts created in this method are disposed here. The caller's font was
            ' replaced before the loop and stays untouched.
            TitleFont.Dispose()
            FontSize -= 1
            TitleFont = New Font(TitleFont.FontFamily, FontSize, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
            TitleSize = g.MeasureString(Title, TitleFont)
        End While

        Try
            'Шрифт для подписей к точкам
            Dim LabelFont As New Font(TitleFont.FontFamily, 8, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
            'Рассчитываем размеры точек для различных вариантов отображения данных,
            'чтобы оценить нужный отступ слева
            Dim item_xCoordSize As SizeF = g.MeasureString("12.2005", LabelFont)

            Dim DataLastYCoordSize As SizeF = g.MeasureString(String.Format(LabelFormatString, Data(Data.Count - 1).Value), LabelFont)

            Dim MaxYCoordSize As SizeF = g.MeasureString(String.Format(LabelFormatString, Data.MaxValue), LabelFont)

            'Утанавливаем левый и нижний отступы
            Dim BottomMargin As Integer = CInt(Math.Ceiling(TitleSize.Height * 1.6))
            Dim LeftMargin As Integer = CInt(Math.Ceiling(item_xCoordSize.Height * 3))
            Dim RightMargin As Integer = CInt(Math.Ceiling(MaxYCoordSize.Width)) + 8
            Dim LeftData2Margin As Integer = CInt(Math.Ceiling(DataLastYCoordSize.Width)) + 8
            Dim WorkAreaWidth As Integer = ImageWidth - RightMargin - LeftData2Margin
            Dim WorkAreaHeight As Integer = ImageHeight - BottomMargin - LeftMargin

            'Рисуем рамку изображения
            g.DrawRectangle( _
            pn_GridPen, 1, 1, ImageWidth + 10 - 2, ImageHeight - 2)

            'Рисуем заголовок
            Dim TitleX As Integer
            If TitleSize.Width > ImageWidth Then TitleX = 0 _
            Else TitleX = CInt(Math.Ceiling((ImageWidth - TitleSize.Width) / 2))

            Dim TitleY As Integer
            If TitleSize.Height > BottomMargin Then TitleY = 0 _
            Else TitleY = CInt(Math.Ceiling((BottomMargin - TitleSize.Height) / 2))

            g.DrawString(Title, TitleFont, br_GridLegendBrush, TitleX, TitleY)

            'Масштабирование
            Dim MinYValue As Double = Data.MinValue
            ' Positive data still starts the axis at 0. Zero or negative minima get 10% room
            ' below, rounded down: -50 gives -55, and -0.3 gives -1.
            If MinYValue > 0 Then
                MinYValue = 0
            Else
                MinYValue = CInt(Math.Floor(MinYValue * 1.1))
            End If

            Dim MaxYValue As Double = Data.MaxValue
            ' With all values 0 the range would be empty, so the top is set to 1.
            If (MinYValue = 0) AndAlso (MaxYValue = 0) Then MaxYValue = 1
            ' The upper bound is 10% above MaxValue, rounded up: 1234 gives 1358.
            Dim s As AxisScale = New AxisScale(BottomMargin + WorkAreaHeight, WorkAreaHeight, MinYValue, Math.Ceiling(MaxYValue * 1.1))

            'Интервал между точками по оси X
            Dim StepX As Integer = CInt(Math.Ceiling(WorkAreaWidth / (Data.Count - 1)))
            'Пересчитываем ширину области, занимаемой сеткой графика, чтобы учесть округление StepX
            WorkAreaWidth = StepX * (Data.Count - 1)
            'Создаем коллекцию абсолютных координат точек
            Dim ptColl As New ArrayList
            For i As Integer = 0 To Data.Count - 1
                ptColl.Add(New Point(RightMargin + i * StepX, s.Translate(Data.Item(i).Value)))
            Next i

            'Заполняем фон графика основным цветом и областью минимального значения
            Dim PolyColl As ArrayList = New ArrayList(ptColl)
            ' The two corners close the polygon at the plot's top edge, so this fill covers
            ' the part above the data line.
            PolyColl.Add(New Point(CType(PolyColl.Item(PolyColl.Count - 1), Point).X, BottomMargin))
            PolyColl.Add(New Point(CType(PolyColl.Item(0), Point).X, BottomMargin))
            g.FillPolygon(br_AreaBrush, DirectCast(PolyColl.ToArray(GetType(Point)), Point()))

            'Заполняем область от минимального значения до нуля (для случаев, если все данные меньше 0)
            PolyColl = New ArrayList(ptColl)
            ' This polygon closes at the plot's bottom edge, so it covers the part below the
            ' data line. Both fills come before the line and markers so those are drawn on
            ' top.
            PolyColl.Add(New Point(CType(PolyColl.Item(PolyColl.Count - 1), Point).X, BottomMargin + WorkAreaHeight))
            PolyColl.Add(New Point(CType(PolyColl.Item(0), Point).X, BottomMargin + WorkAreaHeight))
            g.FillPolygon(br_CrossButton, DirectCast(PolyColl.ToArray(GetType(Point)), Point()))

            'Рисуем график
            g.DrawLines(pn_Cross, DirectCast(ptColl.ToArray(GetType(Point)), Point()))

            Dim pt As Point
            For i As Integer = 0 To ptColl.Count - 1
                pt = CType(ptColl.Item(i), Point)
                'Рисуем линию сетки
                g.DrawLine(pn_Grid2Pen, pt.X, BottomMargin, pt.X, BottomMargin + WorkAreaHeight)
                'Рисуем точку графика
                g.DrawRectangle(pn_MarkerPen, pt.X - 2, pt.Y - 2, 5, 5)
                'Выводим значение точки графика
                g.DrawString(String.Format(LabelFormatString, Data.Item(i).Value), LabelFont, br_TextBrush, pt.X + 4, pt.Y - LabelFont.Height \ 2)
            Next i
            'Рисуем базовую линию графика
            g.DrawLine(pn_LinePen, RightMargin, BottomMargin + WorkAreaHeight, RightMargin + WorkAreaWidth, BottomMargin + WorkAreaHeight)

            'Выводим маркеры и надписи по оси X
            Dim DateStr As String
            For i As Integer = 0 To ptColl.Count - 1
                pt = CType(ptColl.Item(i), Point)
                g.DrawLine(pn_LinePen, pt.X, BottomMargin + WorkAreaHeight, pt.X, BottomMargin + WorkAreaHeight + 3)
                DateStr = Data.Item(i).Date.ToString("MM.yyyy")
                Dim StringSize As SizeF = g.MeasureString(DateStr, LabelFont)
                g.DrawString(DateStr, LabelFont, br_TextBrush, pt.X - StringSize.Width / 2, _
                BottomMargin + WorkAreaHeight + 8)
            Next i

            'Базовая линия по оси Y
            g.DrawLine(pn_LinePen, RightMargin, BottomMargin, RightMargin, BottomMargin + WorkAreaHeight)

            'Маркеры и надписи по оси Y
            Dim IsTopLabelLost As Boolean = False
            ' Y labels go upward from the baseline in value steps until they leave the plot.
            ' When StepY is not positive, only one label at the minimum is drawn before y is
            ' forced past the top.
            Dim StepY As Double = s.GetGridStep(CInt(Math.Ceiling(item_xCoordSize.Height * 2)))
            Dim YAxisValue As Double = MinYValue
            Dim UpperY As Integer = 2000
            Dim y As Integer = BottomMargin + WorkAreaHeight
            While y >= BottomMargin
                g.DrawLine(pn_LinePen, RightMargin - 3, y, RightMargin, y)
                g.DrawString(String.Format(LabelFormatString, YAxisValue), LabelFont, br_TextBrush, 2, y - item_xCoordSize.Height / 2)
                If StepY > 0 Then
                    YAxisValue += StepY
                    UpperY = y
                    y = s.Translate(YAxisValue)
                Else
                    UpperY = y
                    y = BottomMargin - 1
                End If
                ' The first step past the top is pulled back to the top edge so one label can
                ' still show there. If that label would sit within 1.5 text heights of the
                ' previous one, the loop stops instead. IsTopLabelLost allows this only once.
                If y < BottomMargin AndAlso Not IsTopLabelLost Then
                    'Подстановка верхнего отступа
                    y = BottomMargin
                    IsTopLabelLost = True
                    If (UpperY - y) < (item_xCoordSize.Height * 1.5) Then Exit While
                End If
            End While

        Finally
            TitleFont.Dispose()
        End Try

        Return bmp

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Строит круговую диаграмму с помощью собственных методов
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Title">Заголовок графика</param>
    ''' <param name="TitleFont">Шрифт заголовка графика</param>
    ''' <param name="Data">ряд точек</param>
    ''' 
    Public Shared Function CommonPie(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal Title As String, _
        ByVal TitleFont As Font, _
        ByVal Data As NameValueSeries, Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") As Bitmap

        If (Data Is Nothing) OrElse (Data.Count < 1) Then
            Return Nothing
        End If

        'Делаем проверку данных на NaN или Infinity. Если такие данные есть, то заменяем на 0.
        For i As Integer = 0 To Data.Count - 1
            If Double.IsNaN(Data.Item(i).Value) OrElse Double.IsInfinity(Data.Item(i).Value) Then
                Data.Item(i).Value = 0
            End If
        Next i

        Dim bmp As New Bitmap(ImageWidth, ImageHeight, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(bmp)

        'Очищаем фон
        g.Clear(Color.White)

        'Получаем шрифт заголовка оптимального размер
        Dim FontSize As Integer = 10
        TitleFont = New Font(TitleFont.FontFamily, FontSize, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Dim TitleSize As SizeF = g.MeasureString(Title, TitleFont)
        While TitleSize.Width > ImageWidth
            TitleFont.Dispose()
            FontSize -= 1
            TitleFont = New Font(TitleFont.FontFamily, FontSize, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
            TitleSize = g.MeasureString(Title, TitleFont)
        End While

        'Определяем максимальную длину строки
        Dim NameFont As New Font(TitleFont.FontFamily, 7, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Dim xNameWidth As Integer
        Dim BlackBrush As Brush = New SolidBrush(Color.Black)
        Dim BlackPen As New Pen(Color.Black)
        ' Only the height of this measurement is used, as the bottom margin of the pie.
        Dim PieBorderSize As SizeF = g.MeasureString(Title, NameFont)
        'Отступ диаграммы от левого края
        Dim LeftMargin As Integer = 8
        'Отступ диаграммы сверху
        Dim TopMargin As Integer = CInt(8 + TitleSize.Height * 2)
        'Отступ непосредственно от диаграммы до нижнего края
        Dim BottomMargin As Integer = CInt(PieBorderSize.Height + 8)
        'Если Title пустой, то начальная позиция диаграммы сдвигается выше
        If Title.Trim().Length = 0 Then TopMargin = 8
        'Рассчитываем размеры точек для различных вариантов отображения данных,
        'чтобы оценить нужный отступ справа
        For i As Integer = 0 To Data.Count - 1
            Dim PointNameSize As SizeF = g.MeasureString(String.Format("{0}", Data.Item(i).Name), NameFont)
            If xNameWidth < PointNameSize.Width Then xNameWidth = CInt(PointNameSize.Width)
        Next i
        'Устанавливаем отступ справа, который равен максимальной длине текста плюс 30 (под цвет точки) плюс 4
        Dim RightMargin As Integer = xNameWidth + 4 + 30


        Try
            'Рисуем заголовок
            If Title.Trim.Length > 0 Then
                Dim TitleX As Integer
                If TitleSize.Width > ImageWidth Then TitleX = 0 _
                Else TitleX = CInt(Math.Ceiling((ImageWidth - TitleSize.Width) / 2))

                Dim TitleY As Integer = 4
                g.DrawString(Title, TitleFont, br_GridLegendBrush, TitleX, TitleY)
            End If

            'Определяем диаметр диаграммы и ее центр
            Dim PieDiameter As Integer = ImageHeight - TopMargin - BottomMargin
            ' The pie is a square of the smaller free height or width, anchored at the left
            ' margin.
            If (ImageWidth - LeftMargin - RightMargin) < PieDiameter Then PieDiameter = ImageWidth - LeftMargin - RightMargin
            'Определяем прямоугольник
            Dim PieRect As New Rectangle(LeftMargin, TopMargin, PieDiameter, PieDiameter)
            Dim PieCenter As New Point(LeftMargin + PieRect.Width \ 2, TopMargin + PieRect.Height \ 2)
            'Радиус диаграммы
            Dim PieRadius As Integer = CInt(PieDiameter / 2)
            'Стартовая позиция
            Dim StartPoint As Single = 0
            'Общая сумма
            Dim sumValue As Double = Data.SumValue
            'Переменная для накопления процентного значения, которое будет использоваться вместо округления суммы. 
            'Это необходимо, если мы должны финализировать сумму в 100% при использовании больших дробных значений.
            Dim sumPercent As Double = 0
            'Если сумма значений больше 0, то диаграмму рисуем

            If sumValue > 0 Then
                'Кисть заливки сегмента
                Dim br_FillBrush As Brush
                'Рисуем сегменты диаграммы
                For i As Integer = 0 To Data.Count - 1
                    ' The palette has 14 colours. Items from index 14 on all reuse the last
                    ' colour.
                    If i > UBound(aad_BWColor, 1) Then
                        br_FillBrush = New SolidBrush(aad_BWColor(UBound(aad_BWColor, 1)))
                    Else
                        br_FillBrush = New SolidBrush(aad_BWColor(i))
                    End If
                    ' FillPie angles are in degrees, clockwise from the 3 o'clock position.
                    ' Example: a value of 25 out of a total of 100 sweeps 90 degrees.
                    Dim SweepAngle As Single = CSng(360 * Data.Item(i).Value / sumValue)
                    g.FillPie(br_FillBrush, PieRect, StartPoint, SweepAngle)
                    StartPoint += SweepAngle

                    'Рисуем путеводитель
                    g.DrawString(String.Format("{0}", Data.Item(i).Name), NameFont, BlackBrush, ImageWidth - RightMargin + 10, _
                    TopMargin + i * 15 + 2)
                    ' Legend rows are 15 px apart from TopMargin. Rows below the image height
                    ' are clipped, for example items past the 20th in a 300 px free height.
                    g.FillRectangle(br_FillBrush, New Rectangle(ImageWidth - RightMargin, _
                        TopMargin + i * 15, _
                        10, _
                        15))
                Next i

                If StartPoint < 0.0001 Then
                    g.Clear(Color.White)
                    Return Nothing
                End If

                'Выводим группы
                For i As Integer = 0 To Data.Count - 1
                    Dim SweepAngle As Single = CSng(360 * Data.Item(i).Value / sumValue)
                    ' StartPoint is not reset before this loop. After the first loop it holds
                    ' the total sweep, about 360, which has the same cosine and sine as 0.
                    ' Each label therefore lands at the middle angle of its own slice.
                    Dim ArcAngle As Double = (StartPoint + SweepAngle / 2) / 180 * Math.PI
                    'при определении доли устанавливаем точность до 4 знаков после запятой
                    Dim Percent As Double = Data.Item(i).Value / sumValue
                    'округляем полученное значение
                    Percent = Math.Round(Percent, 4)
                    'добавляем процент, который мы отбросили при округлении, к последнему элементу
                    sumPercent += Percent
                    ' The last item absorbs the rounding remainder, so the printed shares sum
                    ' to 100%. Example: three equal values round to 0.3333 each, the sum
                    ' reaches 0.9999, and the last one becomes 0.3334. The labels then read
                    ' 33.33%, 33.33% and 33.34%.
                    If i = (Data.Count - 1) AndAlso sumPercent <> 1 Then Percent += 1 - sumPercent
                    g.DrawString(String.Format("{0:P} ({1:#,###,###,###,##0})", Percent, Data.Item(i).Value), NameFont, BlackBrush, _
                     CSng(PieCenter.X + 0.8 * PieRadius * Math.Cos(ArcAngle)), _
                     CSng(PieCenter.Y + 0.8 * PieRadius * Math.Sin(ArcAngle)))

                    StartPoint += SweepAngle
                Next i
            End If

        Finally
            TitleFont.Dispose()
        End Try

        Return bmp

    End Function

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Создание графика точки пересечения собственными методами
    ''' </summary>
    ''' <param name="ImageWidth">Ширина изображения</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="Title">Заголовок графика</param>
    ''' <param name="TitleFont">Шрифт заголовка графика</param>
    ''' <param name="Data">структура с издержеками, выручкой и единицей измерения</param>
    ''' 
    Public Shared Function CommonCrossGraph(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal Title As String, _
        ByVal TitleFont As Font, _
        ByVal Data As CrossValue) As Bitmap

        Dim bmp As New Bitmap(ImageWidth, ImageHeight, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(bmp)

        'Очищаем фон
        g.Clear(Color.White)

        ' * Рисуем рамку изображения
        g.DrawRectangle( _
            pn_GridPen, 1, 1, ImageWidth - 2, ImageHeight - 2)

        ' Same input rule as XceedCrossGraph. When it fails, the framed bitmap with a centered
        ' message is returned instead of Nothing.
        If (Data.Receipts <= 0) OrElse (Data.ConstantCost <= 0) OrElse (Data.VariableCost <= 0) _
            OrElse (Data.Receipts - Data.VariableCost = 0) Then
            Dim message As String = "НЕТ ДАННЫХ ДЛЯ ПОСТРОЕНИЯ ГРАФИКА"
            Dim m_Font As New Font("Arial", 12)
            Dim m_size As SizeF = g.MeasureString(message, m_Font)
            g.DrawString(message, m_Font, _
                br_TextBrush, CSng(Math.Round((ImageWidth - m_size.Width) / 2)), _
                CSng(Math.Round((ImageHeight - m_size.Height) / 2)))
            Return bmp
        End If

        Dim PointK As Double = Math.Round((Data.Receipts * Data.ConstantCost) / (Data.Receipts - Data.VariableCost), 2)
        ' * MaxAxis вычисляется исходя из PointK, но не должно быть меньше, чем выручка.
        Dim MaxAxis As Double = Math.Round((Data.Receipts * 1.1) / 1000) * 1000
        If PointK > Data.Receipts Then
            MaxAxis = Math.Round((PointK * 1.1) / 1000) * 1000
        End If

        Dim FontSize As Integer = 16
        TitleFont = New Font(TitleFont.FontFamily, FontSize, FontStyle.Regular, GraphicsUnit.Point, CByte(0))

        ' * Текст заголовка
        Dim TitleSize As SizeF = g.MeasureString(Title, TitleFont)
        While TitleSize.Width > ImageWidth
            TitleFont.Dispose()
            FontSize -= 1
            TitleFont = New Font(TitleFont.FontFamily, FontSize, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
            TitleSize = g.MeasureString(Title, TitleFont)
        End While

        'Шрифт для подписей к точкам
        Dim LabelFont As New Font(TitleFont.FontFamily, 8, FontStyle.Regular, GraphicsUnit.Point, CByte(0))

        ' MaxAxis is the widest number the axes print. Its size sets the label bands on both
        ' sides.
        Dim TextSize As SizeF = g.MeasureString(MaxAxis.ToString(), LabelFont)

        ' * Устанавливаем левый и нижний отступы
        Dim BottomMargin As Integer = CInt(Math.Ceiling(TitleSize.Height * 1.6))
        g.DrawString(Title, TitleFont, br_GridLegendBrush, CSng(Math.Ceiling((ImageWidth - TitleSize.Width) / 2)), CSng(Math.Ceiling((BottomMargin - TitleSize.Height) / 2)))
        Dim LeftMargin As Integer = CInt(Math.Ceiling(TextSize.Height * 3))
        Dim RightMargin As Integer = CInt(Math.Ceiling(TextSize.Width)) + 8
        Dim LeftData2Margin As Integer = CInt(Math.Ceiling(TextSize.Width)) + 8
        Dim WorkAreaWidth As Integer = ImageWidth - RightMargin - LeftData2Margin
        Dim WorkAreaHeight As Integer = ImageHeight - BottomMargin - LeftMargin

        ' * Масштаб по оси X
        Dim ScaleX As Double = WorkAreaWidth / MaxAxis
        ' * Масштаб по оси Y
        Dim ScaleY As Double = WorkAreaHeight / MaxAxis

        ' Areas and lines are drawn first, then axes and grid, then the letter and notes. This
        ' order keeps text and the semi-transparent grid on top of the hatching.
        DrawCommonCrossLine(g, RightMargin, BottomMargin, WorkAreaHeight, WorkAreaWidth, Data, _
            MaxAxis, PointK, ScaleX, ScaleY)

        DrawCommonAxes(MaxAxis, PointK, ScaleX, ScaleY, RightMargin, BottomMargin, _
            WorkAreaHeight, WorkAreaWidth, ImageHeight, g, LabelFont, TextSize, Data.Unit)

        ' * Буква К
        Dim LabelKFont As Font = New Font(TitleFont.FontFamily, 12, FontStyle.Regular, GraphicsUnit.Point)
        Dim KSize As SizeF = g.MeasureString("K", LabelKFont)
        ' The letter is offset by its own size so its bottom-right corner touches point K.
        g.DrawString("K", LabelKFont, br_TextBrush, _
            RightMargin + GetScaledValue(PointK, ScaleX) - KSize.Width, _
            (BottomMargin + WorkAreaHeight) - GetScaledValue(PointK, ScaleY) - KSize.Height)

        ' * Примечания к линиям издержек и выручки
        DrawCommonNote(g, PointK, MaxAxis, RightMargin, BottomMargin, WorkAreaHeight, ScaleX, ScaleY, _
            Data, LabelFont, WorkAreaWidth)

        Return bmp

    End Function


    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Возвращает значение PointK в координатах абсолютного отображения клиентской части
    ''' </summary>
    ''' <param name="value">Значение, которое надо перевести в координаты</param>
    ''' <param name="scale">масштаб</param>
    ''' 
    Public Shared Function GetScaledValue(ByVal value As Double, _
        ByVal scale As Double) As Integer

        ' CInt rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4. Results outside the
        ' Integer range throw OverflowException. Calls with scale 1 use it only to round.
        Return CInt(value * scale)
    End Function

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Рисуем на графике с помощью собственных функций оси с делениями и подписями
    ''' </summary>
    ''' <param name="maxAxis">Макс. значение выручки</param>
    ''' <param name="pointK">Точка К пересечения прямых издержек и выручки</param>
    ''' <param name="scaleX">Масштаб по оси X</param>
    ''' <param name="scaleY">Масштаб по оси Y</param>
    ''' <param name="IndentLeft">Отступ слева</param>
    ''' <param name="IndentTop">Отступ дерху</param>
    ''' <param name="WorkAreaHeight">Высота области графика</param>
    ''' <param name="WorkAreaWidth">Ширина рабочей области</param>
    ''' <param name="ImageHeight">Высота изображения</param>
    ''' <param name="g">Свойство объекта Bitmap</param>
    ''' <param name="LabelFont">Шрифт для подписей к точкам</param>
    ''' <param name="LabelSize">Размер подписей к точкам</param>
    ''' <param name="unit">Единица измерения данных</param>
    Public Shared Sub DrawCommonAxes(ByVal maxAxis As Double, _
        ByVal pointK As Double, _
        ByVal scaleX As Double, _
        ByVal scaleY As Double, _
        ByVal IndentLeft As Integer, _
        ByVal IndentTop As Integer, _
        ByVal WorkAreaHeight As Integer, _
        ByVal WorkAreaWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal g As Graphics, _
        ByRef LabelFont As Font, _
        ByVal LabelSize As SizeF, _
        ByVal unit As String)

        Dim ptColl As New ArrayList
        Dim AxisStep As Integer = 5
        Dim AxisCount As Integer
        Dim AxisTick1 As Double = 0
        Dim AxisTick2 As Double = 0
        Dim AxisPointStep As Double = Math.Round(maxAxis / AxisStep)
        Dim pt As Point
        For AxisCount = 1 To AxisStep
            AxisTick1 = AxisCount * AxisPointStep
            If AxisCount + 1 <> AxisStep Then
                AxisTick2 = (AxisCount + 1) * AxisPointStep
            Else
                AxisTick2 = maxAxis
            End If

            ' Same tick rule as SetValueAxis, but each tick is stored with its pixel offset
            ' from the plot's bottom-left corner. Here K is listed after the tick it follows.
            ptColl.Add(New PointValue(New Point(CInt(AxisTick1 * scaleX), CInt(AxisTick1 * scaleY)), AxisTick1))

            If (pointK >= AxisTick1) AndAlso (pointK < AxisTick2) Then
                ptColl.Add(New PointValue(New Point(CInt(pointK * scaleX), CInt(pointK * scaleY)), pointK))
            End If
        Next AxisCount

        'Рисуем базовую линию по оси X
        g.DrawLine(pn_LinePen, IndentLeft, IndentTop + WorkAreaHeight, IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight)
        'Маркеры и надписи к ним
        Dim item_xStr As String
        Dim item_xCoordSize As SizeF

        For i As Integer = 0 To ptColl.Count - 1
            With CType(ptColl.Item(i), PointValue)
                pt = .Point
                g.DrawLine(pn_LinePen, IndentLeft + pt.X, IndentTop + WorkAreaHeight, _
                IndentLeft + pt.X, IndentTop + WorkAreaHeight + 3)
                item_xStr = .Value.ToString()
                item_xCoordSize = g.MeasureString(item_xStr, LabelFont)
                g.DrawString(item_xStr, LabelFont, br_TextBrush, IndentLeft + pt.X - item_xCoordSize.Width / 2, _
                IndentTop + WorkAreaHeight + 8)
            End With

            ' pt was set inside the With block above, so the grid line goes through the
            ' current tick.
            g.DrawLine(pn_Grid2Pen, IndentLeft + pt.X, IndentTop, _
            IndentLeft + pt.X, IndentTop + WorkAreaHeight)

        Next i

        'Базовая линия по оси Y
        g.DrawLine(pn_LinePen, IndentLeft, IndentTop, IndentLeft, IndentTop + WorkAreaHeight)
        'Маркеры и надписи по оси Y
        Dim item_yStr As String
        Dim item_yCoordSize As SizeF
        For i As Integer = 0 To ptColl.Count - 1
            With CType(ptColl.Item(i), PointValue)
                pt = .Point
                'Рисуем граничные линии
                g.DrawLine(pn_LinePen, IndentLeft - 3, IndentTop + WorkAreaHeight - pt.Y, IndentLeft, IndentTop + WorkAreaHeight - pt.Y)

                item_yStr = .Value.ToString()
                item_yCoordSize = g.MeasureString(item_yStr, LabelFont)
                g.DrawString(item_yStr, LabelFont, br_TextBrush, 2, _
                IndentTop + WorkAreaHeight - pt.Y - LabelSize.Height / 2)

                g.DrawLine(pn_Grid2Pen, IndentLeft, IndentTop + WorkAreaHeight - pt.Y, _
                IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight - pt.Y)

            End With
        Next i

        ' pt is the last entry added, normally the top tick. The Y axis is extended 20 px
        ' above it to the arrow.
        Dim X1 As Integer = IndentLeft
        Dim Y1 As Integer = IndentTop + WorkAreaHeight - pt.Y - 20
        g.DrawLine(pn_LinePen, X1, IndentTop + WorkAreaHeight - pt.Y, X1, Y1)
        DrawArrow(g, X1, Y1, ArrowType.Up)

        ' LabelFont is passed ByRef, so this assignment also replaces the caller's variable.
        ' In CommonCrossGraph, DrawCommonNote runs after this call and therefore draws its
        ' notes in this 10pt font, not the 8pt font created there.
        LabelFont = New Font(LabelFont.FontFamily, 10)

        Dim positionLabelY As String = String.Format("Затраты, доходы, {0}", unit)
        Dim positionLabelYSize As SizeF = g.MeasureString(positionLabelY, LabelFont)
        g.DrawString(positionLabelY, LabelFont, br_TextBrush, _
            CSng(X1 + 10), _
            CSng(Y1 - Math.Round(positionLabelYSize.Height / 2)))

        Dim positionLabelX As String = String.Format("Выручка от реализации, {0}", unit)
        Dim positionLabelXSize As SizeF = g.MeasureString(positionLabelX, LabelFont)
        g.DrawString(positionLabelX, LabelFont, br_TextBrush, _
            CSng(IndentLeft + Math.Round((WorkAreaWidth - positionLabelXSize.Width) / 2)), _
            CSng(ImageHeight - positionLabelXSize.Height - 2))

    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Рисуем на графике с помощью собственных функций примечание
    ''' </summary>
    ''' <param name="pointK">Точка К пересечения прямых издержек и выручки</param>
    ''' <param name="maxAxis">Макс. значение выручки</param>
    ''' <param name="scaleX">Масштаб по оси X</param>
    ''' <param name="scaleY">Масштаб по оси Y</param>
    ''' <param name="IndentLeft">Отступ слева</param>
    ''' <param name="IndentTop">Отступ дерху</param>
    ''' <param name="WorkAreaHeight">Высота области графика</param>
    ''' <param name="WorkAreaWidth">Ширина рабочей области</param>
    ''' <param name="g">Свойство объекта Bitmap</param>
    ''' <param name="LabelFont">Шрифт для подписей точек</param>
    ''' <param name="Data">Данные для осуществления расчетов о издержек</param>
    Public Shared Sub DrawCommonNote(ByVal g As Graphics, _
        ByVal pointK As Double, _
        ByVal maxAxis As Double, _
        ByVal IndentLeft As Integer, _
        ByVal IndentTop As Integer, _
        ByVal WorkAreaHeight As Integer, _
        ByVal scaleX As Double, _
        ByVal scaleY As Double, _
        ByVal Data As CrossValue, _
        ByVal LabelFont As Font, _
        ByVal WorkAreaWidth As Integer)

        'Примечания к линиям
        'Переменные издержки
        Dim axisX As Double = pointK / 3
        ' The first note sits at revenue K/3, on a vertical from the baseline up to the
        ' variable cost line.
        Dim X1 As Integer = IndentLeft + GetScaledValue(axisX, scaleX)
        Dim axisY As Integer = 0
        Dim axisY2 As Integer = GetScaledValue(CrossFunction(Data, axisX, False), scaleY)
        Dim Y1 As Integer = IndentTop + WorkAreaHeight - axisY
        Dim Y2 As Integer = IndentTop + WorkAreaHeight - axisY2
        g.DrawLine(pn_LinePen, X1, Y1, X1, Y2)
        DrawArrow(g, X1, Y1, ArrowType.Down)
        DrawArrow(g, X1, Y2, ArrowType.Up)
        Dim noteX As String = "Переменные издержки"
        Dim noteXSize As SizeF = g.MeasureString(noteX, LabelFont)
        ' Places the text so its middle is halfway between Y1 and Y2. Example: Y1 300, Y2 260
        ' and a 12 px text give a top of 274, centred on 280.
        g.DrawString(noteX, LabelFont, br_TextBrush, X1 + 2, Y1 - GetScaledValue((noteXSize.Height + Y1 - Y2) / 2, 1))

        'Постоянные издержки
        axisX = pointK + (maxAxis - pointK) / 3
        X1 = IndentLeft + GetScaledValue(axisX, scaleX)
        ' axisX is recomputed from the rounded pixel column X1. The two cost levels below are
        ' then taken at the exact revenue the vertical line is drawn on.
        axisX = (X1 - IndentLeft) / scaleX
        axisY = GetScaledValue(CrossFunction(Data, axisX, False), scaleY)
        axisY2 = GetScaledValue(CrossFunction(Data, axisX, True), scaleY)
        Y1 = IndentTop + WorkAreaHeight - axisY
        Y2 = IndentTop + WorkAreaHeight - axisY2
        g.DrawLine(pn_LinePen, X1, Y1, X1, Y2)
        DrawArrow(g, X1, Y1, ArrowType.Down)
        DrawArrow(g, X1, Y2, ArrowType.Up)
        noteX = "Постоянные издержки"
        noteXSize = g.MeasureString(noteX, LabelFont)
        ' Switches to two lines when one line would run past the right edge of the plot.
        If X1 + 2 + noteXSize.Width >= WorkAreaWidth + IndentLeft Then
            noteX = String.Format("Постоянные{0}издержки", vbNewLine)
        End If
        noteXSize = g.MeasureString(noteX, LabelFont)
        g.DrawString(noteX, LabelFont, br_TextBrush, X1 + 2, Y1 - GetScaledValue((noteXSize.Height + Y1 - Y2) / 2, 1))

        'Объем продаж
        X1 = X1 - 20
        axisX = (X1 - IndentLeft) / scaleX
        axisY = GetScaledValue(axisX, scaleY)
        Y1 = IndentTop + WorkAreaHeight - axisY
        Y2 = Y1 - 30
        g.DrawLine(pn_LinePen, X1, Y1, X1, Y2)
        DrawArrow(g, X1, Y1, ArrowType.Down)
        noteX = "Объем продаж"
        noteXSize = g.MeasureString(noteX, LabelFont)
        g.DrawString(noteX, LabelFont, br_TextBrush, X1 - GetScaledValue(noteXSize.Width / 2, 1), Y2 - noteXSize.Height)

        'Область чистой прибыли
        axisX = pointK + (maxAxis - pointK) / 2
        X1 = IndentLeft + GetScaledValue(axisX, scaleX)
        axisY = GetScaledValue(CrossFunction(Data, axisX, True), scaleY)
        axisY2 = GetScaledValue(axisX, scaleY)
        ' Y1 is the middle of the profit band between total cost and revenue at the midpoint
        ' between K and MaxAxis.
        Y1 = IndentTop + WorkAreaHeight - (axisY + GetScaledValue((axisY2 - axisY) / 2, 1))
        Y2 = IndentTop + WorkAreaHeight - axisY2 - 30
        g.DrawLine(pn_LinePen, X1, Y1, X1, Y2)
        DrawArrow(g, X1, Y1, ArrowType.Down)
        noteX = "Область чистой прибыли"
        noteXSize = g.MeasureString(noteX, LabelFont)
        g.DrawString(noteX, LabelFont, br_TextBrush, X1 - GetScaledValue(noteXSize.Width * 2 / 3, 1), Y2 - noteXSize.Height)

        'Область чистых убытков
        axisX = pointK / 3
        X1 = IndentLeft + GetScaledValue(axisX, scaleX)
        axisY = GetScaledValue(axisX, scaleY)
        axisY2 = GetScaledValue(CrossFunction(Data, axisX, True), scaleY)
        ' The arrow points at the middle of the loss band, between revenue and total cost at
        ' K/3.
        Y1 = IndentTop + WorkAreaHeight - (axisY + GetScaledValue((axisY2 - axisY) / 2, 1))
        noteX = "Область чистых убытков"
        noteXSize = g.MeasureString(noteX, LabelFont)
        ' The text ends halfway between the total cost line and K's level.
        Y2 = IndentTop + WorkAreaHeight - (axisY2 + GetScaledValue((GetScaledValue(pointK, scaleY) - axisY2) / 2, 1))
        g.DrawLine(pn_LinePen, X1, Y1, X1, Y2)
        DrawArrow(g, X1, Y1, ArrowType.Down)
        g.DrawString(noteX, LabelFont, br_TextBrush, X1 - GetScaledValue(noteXSize.Width / 2, 1), Y2 - noteXSize.Height)

        'Валовые издержки
        axisX = pointK * 2 / 3
        X1 = IndentLeft + GetScaledValue(axisX, scaleX)
        axisY = GetScaledValue(CrossFunction(Data, axisX, True), scaleY)
        Y1 = IndentTop + WorkAreaHeight - axisY

        noteX = String.Format("Валовые издержки,{0}валовая стоимость", vbNewLine)
        noteXSize = g.MeasureString(noteX, LabelFont)

        'Вычисляем правильные координаты Y2 в случаи пересечения верхней границы области графика
        Dim PkCoord As Integer = GetScaledValue(pointK, scaleY)
        ' When less than 30 px plus the text height remains below K's level, the text is
        ' placed to end half its height above K instead of 30 px up.
        If CInt(PkCoord - noteXSize.Height - axisY) <= 30 Then
            Y2 = CInt(Math.Round(IndentTop + WorkAreaHeight - (PkCoord + noteXSize.Height / 2)))
        Else
            Y2 = Y1 - 30
        End If
        g.DrawLine(pn_LinePen, X1, Y1, X1, Y2)
        DrawArrow(g, X1, Y1, ArrowType.Down)
        g.DrawString(noteX, LabelFont, br_TextBrush, X1 - GetScaledValue(noteXSize.Width / 2, 1), Y2 - noteXSize.Height)
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Нарисовать стрелку в указанных координатах.
    ''' </summary>
    ''' <param name="g">Графики</param>
    ''' <param name="x">Координата X.</param>
    ''' <param name="y">Координата Y.</param>
    ''' <param name="arrow">Тип стрелки.</param>
    Public Shared Sub DrawArrow(ByVal g As Graphics, _
        ByVal x As Integer, ByVal y As Integer, ByVal arrow As ImageUtils.ArrowType)

        ' Triangle with its tip at (x, y), 8 px long and 8 px across. A new brush is created
        ' on every call.
        Dim ptColl As New ArrayList
        ptColl.Add(New Point(x, y))

        Select Case arrow
            Case ImageUtils.ArrowType.Up
                ptColl.Add(New Point(x - 4, y + 8))
                ptColl.Add(New Point(x + 4, y + 8))

            Case ImageUtils.ArrowType.Down
                ptColl.Add(New Point(x - 4, y - 8))
                ptColl.Add(New Point(x + 4, y - 8))

            Case ImageUtils.ArrowType.Left
                ptColl.Add(New Point(x - 8, y - 4))
                ptColl.Add(New Point(x - 8, y + 4))

            Case ImageUtils.ArrowType.Right
                ptColl.Add(New Point(x + 8, y - 4))
                ptColl.Add(New Point(x + 8, y + 4))

        End Select

        g.FillPolygon(New SolidBrush(Color.Black), DirectCast(ptColl.ToArray(GetType(Point)), Point()))
    End Sub

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Рисуем с помощью собственных функций линии выручки и издержек, точку К и области прибыли и убытков
    ''' </summary>
    ''' <param name="g">Свойство объекта изображения</param>
    ''' <param name="IndentLeft">Отступ слева</param>
    ''' <param name="IndentTop">Отступ дерху</param>
    ''' <param name="WorkAreaHeight">Высота области графика</param>
    ''' <param name="WorkAreaWidth">Ширина рабочей области</param>
    ''' <param name="Data">Данные для осуществления расчетов о издержек</param>
    ''' <param name="maxAxis">Макс. значение выручки</param>
    ''' <param name="pointK">Точка К пересечения прямых издержек и выручки</param>
    ''' <param name="scaleX">Масштаб по оси X</param>
    ''' <param name="scaleY">Масштаб по оси Y</param>
    Public Shared Sub DrawCommonCrossLine(ByVal g As Graphics, _
        ByVal IndentLeft As Integer, _
        ByVal IndentTop As Integer, _
        ByVal WorkAreaHeight As Integer, _
        ByVal WorkAreaWidth As Integer, _
        ByVal Data As CrossValue, _
        ByVal maxAxis As Double, _
        ByVal pointK As Double, _
        ByVal scaleX As Double, _
        ByVal scaleY As Double)

        Dim kX As Integer = GetScaledValue(pointK, scaleX)
        Dim kY As Integer = GetScaledValue(pointK, scaleY)

        Dim CrossArea As Brush = New HatchBrush(HatchStyle.DarkUpwardDiagonal, Color.White, Color.Black)

        'Заполняем область чистых убытков
        Dim PolyColl As New ArrayList
        ' Loss triangle: origin, fixed costs on the Y axis, and K. Its sides follow the
        ' revenue and total cost lines.
        PolyColl.Add(New Point(IndentLeft, IndentTop + WorkAreaHeight))
        PolyColl.Add(New Point(IndentLeft, IndentTop + WorkAreaHeight - GetScaledValue(Data.ConstantCost, scaleY)))
        PolyColl.Add(New Point(IndentLeft + kX, _
        IndentTop + WorkAreaHeight - kY))
        g.FillPolygon(CrossArea, DirectCast(PolyColl.ToArray(GetType(Point)), Point()))

        'Заполняем область чистой прибыли
        PolyColl = New ArrayList
        ' Profit triangle: K, the top-right corner where revenue reaches MaxAxis, and total
        ' cost at MaxAxis.
        PolyColl.Add(New Point(IndentLeft + kX, _
        IndentTop + WorkAreaHeight - kY))
        PolyColl.Add(New Point(IndentLeft + WorkAreaWidth, IndentTop))
        PolyColl.Add(New Point(IndentLeft + WorkAreaWidth, _
        IndentTop + WorkAreaHeight - GetScaledValue(CrossFunction(Data, maxAxis, True), scaleY)))
        g.FillPolygon(CrossArea, DirectCast(PolyColl.ToArray(GetType(Point)), Point()))


        'Рисуем прямую выручки
        g.DrawLine(pn_LinePen, IndentLeft, IndentTop + WorkAreaHeight, IndentLeft + WorkAreaWidth, IndentTop)
        'Рисуем прямую валовых издержек
        g.DrawLine(pn_LinePen, IndentLeft, IndentTop + WorkAreaHeight - GetScaledValue(Data.ConstantCost, scaleY), _
        IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight - GetScaledValue(CrossFunction(Data, maxAxis, True), scaleY))
        'Рисуем прямую переменных издержек
        g.DrawLine(pn_LinePen, IndentLeft, IndentTop + WorkAreaHeight, IndentLeft + WorkAreaWidth, _
        IndentTop + WorkAreaHeight - GetScaledValue(CrossFunction(Data, maxAxis, False), scaleY))
        'Рисуем точку К
        g.DrawLine(pn_LinePen, IndentLeft, IndentTop + WorkAreaHeight - kY, _
        IndentLeft + kX, IndentTop + WorkAreaHeight - kY)
        ' The horizontal and vertical segments drop from K to both axes. The dot is a 6 px
        ' circle centred on K.
        g.DrawLine(pn_LinePen, IndentLeft + kX, IndentTop + WorkAreaHeight - kY, _
        IndentLeft + kX, IndentTop + WorkAreaHeight)
        g.FillEllipse(New SolidBrush(Color.Black), IndentLeft + kX - 3, IndentTop + WorkAreaHeight - kY - 3, 6, 6)

    End Sub
    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Содержит X и Y координаты значения.
    ''' </summary>
    Public Class PointValue
        ''' <summary>
        ''' Координаты на изображении.
        ''' </summary>
        Public Point As Point
        ''' <summary>
        ''' Фактическое значение.
        ''' </summary>
        Public Value As Double

        ''' ----------------------------------------------------------------------------------------
        ''' <summary>
        ''' Инициализировать новый экземпляр класса; Нужен для того, чтобы сохранить координаты точки отображения и фактическое значение.
        ''' </summary>
        ''' <param name="Point">Координаты на изображении.</param>
        ''' <param name="Value">Фактическое значение.</param>
        Public Sub New(ByVal Point As Point, ByVal Value As Double)
            ' Point is a pixel offset from the plot's bottom-left corner with Y pointing
            ' upward, so callers subtract Y from the baseline.
            Me.Point = Point
            Me.Value = Value
        End Sub
    End Class

    ''' ----------------------------------------------------------------------------------------    
    ''' <summary>
    ''' Тип стрелки.
    ''' </summary>
    Public Enum ArrowType
        ''' <summary>
        ''' Стрелка вверх.
        ''' </summary>
        Up
        ''' <summary>
        ''' Стрелка вниз.
        ''' </summary>
        Down
        ''' <summary>
        ''' Стрелка влево.
        ''' </summary>
        Left
        ''' <summary>
        ''' Стрелка вправо.
        ''' </summary>
        Right
    End Enum

End Class
