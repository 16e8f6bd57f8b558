' Builds a small HTML page from styled text spans. AddSpan appends one span per call, and GetHtml
' wraps everything added so far in a head whose stylesheet defines the H1B, H2 and H2B classes.
Namespace CreditorClaims
Public Class HtmlReportBuilder

    Private mHTML As New Text.StringBuilder

    Public Sub AddSpan(ByVal cssClass As String, ByVal text As String)

        ' Neither argument is encoded; both are written into the markup exactly as given.
        mHTML.AppendFormat("<span class={0}>{1}</span>", cssClass, text)

    End Sub

    Public Function GetHtml() As String

        ' The builder is not cleared, so every call returns all spans added so far.
        Return HeadHtml + "<body>" + mHTML.ToString + "</body>"

    End Function

    Private ReadOnly Property HeadHtml() As String
        Get
            Return _
                 "<head>" & _
                 "<meta content='text/html; charset=utf-8' http-equiv='Content-Type'/>" & _
                 "<style type='text/css'>" & _
                 "span.H1B {font-size: 13.25pt; font-family: 'Segoe UI'; font-weight: bold;}" & _
                 "span.H2 {font-size: 11pt; font-family: 'Segoe UI';}" & _
                 "span.H2B {font-size: 11pt; font-family: 'Segoe UI'; font-weight: bold;}" & _
                 "body {background:#F4F4F4; margin:0; padding:0; vertical-align: middle;}" & _
                 "</style>" & _
                 "</head>"
        End Get
    End Property

End Class
End Namespace
