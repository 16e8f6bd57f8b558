' Shows a sum and a percentage in two labels, rewriting the sum label when its caption or value
' changes and the percent label when the percent is set.
Namespace CreditorClaims
Public Class SumAndPercentsControl
    Private sumdesc As String = "Сумма:"
    Private scm As Double = 0.0
    Private proc As Double = 0.0
    Public Overrides Property Font As Font
        Get
            Return MyBase.Font
        End Get
        Set(value As Font)
            MyBase.Font = value
            ' The percent label gets a bold copy of each new font.
            lblPercents.Font = New Font(MyBase.Font, FontStyle.Bold)
        End Set
    End Property

    Public Property SumDescription As String
        Get
            Return sumdesc
        End Get
        Set(value As String)
            sumdesc = value
            UpdateSumText()
        End Set
    End Property
    Public Property SumValue As Double
        Get
            Return scm
        End Get
        Set(value As Double)
            scm = value
            UpdateSumText()
        End Set
    End Property
    Public Property PercentValue As Double
        Get
            Return proc
        End Get
        Set(value As Double)
            proc = value
            ' The ##0.## format drops trailing zeros, so 12.5 shows as (12.5%) and 12 as (12%).
            lblPercents.Text = String.Format("({0:##0.##}%)", value)
        End Set
    End Property
    Private Sub UpdateSumText()
        ' N2 gives two decimals with the current culture's group separators.
        lblSum.Text = String.Format("{0} {1:N2} руб.", SumDescription, SumValue)
    End Sub
    Public Function BuildSummaryText() As String
        ' Uses the same formats as both labels, so this text matches what they show.
        Return String.Format("{0} {1:N2} руб. ({2:##0.##}%)", SumDescription, SumValue, PercentValue)
    End Function
End Class
End Namespace
