''' <summary>
''' Пересчет значений оси диаграммы в точки рабочей области и обратно.
''' </summary>
Friend NotInheritable Class AxisScale
    Private _zeroPoint As Integer
    Private _workAreaSize As Integer
    Private _minValue As Double
    Private _maxValue As Double

    Public Sub New(ByVal ZeroPoint As Integer, ByVal WorkAreaSize As Integer, ByVal MinValue As Double, ByVal MaxValue As Double)
        _zeroPoint = ZeroPoint
        _workAreaSize = WorkAreaSize
        _minValue = MinValue
        _maxValue = MaxValue
    End Sub

    ''' <summary>
    ''' Точка рабочей области, соответствующая значению.
    ''' </summary>
    Public Function Translate(ByVal value As Double) As Integer
        Dim result As Integer
        If _maxValue <> _minValue Then
            ' Points count down from the zero point as the value grows, rounded up; e.g. zero
            ' point 300, size 200, range 0..100, value 50 gives 300 - 50 * 2 = 200.
            result = CInt(Math.Ceiling(_zeroPoint - (value - _minValue) * (_workAreaSize / (_maxValue - _minValue))))
        Else
            ' An empty range would divide by zero, so every value maps to the zero point.
            result = _zeroPoint
        End If
        Return result
    End Function

    ''' <summary>
    ''' Размах значений, соответствующий заданному числу точек.
    ''' </summary>
    Public Function Translate(ByVal points As Integer) As Double
        Dim result As Double
        If _workAreaSize > 0 Then
            ' Points times value per point; e.g. 50 points over size 200 and range 100 give 25.
            result = points * (_maxValue - _minValue) / _workAreaSize
        Else
            result = 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Шаг сетки для заданного числа точек.
    ''' </summary>
    Public Function GetGridStep(ByVal points As Integer) As Double
        Dim result As Double
        Dim span As Double = Translate(points)
        Dim divider As Integer = 1
        If span <= 0 Then
            result = 0
        Else
            If span < 1 Then
                ' Spans below 1 are scaled up by tens, and divider undoes this at the end.
                While span < 1
                    span *= 10
                    divider *= 10
                End While
            End If
            Dim power As Long = 1
            Dim count As Long
            ' Power starts at 10 and grows by tens until the span, rounded up, fits in at most 10
            ' steps: span 25 gives power 10, count 3, step 30.
            Do
                power *= 10
                count = CLng(Math.Ceiling(span / power))
            Loop While count > 10
            result = CDbl(power * count) / CDbl(divider)
        End If
        Return result
    End Function
End Class
