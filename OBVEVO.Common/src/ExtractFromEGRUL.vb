Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' Fetches the extract from the state register of legal entities and entrepreneurs (EGRUL/EGRIP)
''' for a company or entrepreneur from the tax service's public search and saves it as PDF.
''' </summary>
Public NotInheritable Class ExtractFromEGRUL

    Private Sub New()
    End Sub

    Private Const ServiceUrl As String = "https://egrul.nalog.ru/"

    Private Shared Function CreateClient() As WebClient
        Dim client As New WebClient With {.Encoding = Encoding.UTF8, .Proxy = Settings.Instance.Proxy}
        Return client
    End Function

    ''' <summary>
    ''' Searches by OGRN (or, without one, by INN) and saves the extract of the first match into the
    ''' folder as "&lt;name&gt;.pdf". False when the register has no such entry.
    ''' </summary>
    Public Shared Function GenerateExtract(inn As String, ogrn As String, folder As String, name As String) As Boolean
        Dim query As String = If(String.IsNullOrWhiteSpace(ogrn), inn, ogrn)
        If String.IsNullOrWhiteSpace(query) Then Return False
        Using client = CreateClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            Dim searchToken As String = JObject.Parse(client.UploadString(ServiceUrl, "query=" & Uri.EscapeDataString(query.Trim())))("t")?.ToString()
            If String.IsNullOrEmpty(searchToken) Then Return False
            Dim rows = TryCast(JObject.Parse(client.DownloadString(ServiceUrl & "search-result/" & searchToken))("rows"), JArray)
            If rows Is Nothing OrElse rows.Count = 0 Then Return False
            Dim rowToken As String = rows(0)("t").ToString()
            client.DownloadString(ServiceUrl & "vyp-request/" & rowToken)
            For attempt As Integer = 1 To 30
                Dim status = JObject.Parse(client.DownloadString(ServiceUrl & "vyp-status/" & rowToken))("status")?.ToString()
                If status = "ready" Then Exit For
                Threading.Thread.Sleep(1000)
            Next
            Directory.CreateDirectory(folder)
            client.DownloadFile(ServiceUrl & "vyp-download/" & rowToken, Path.Combine(folder, Util.NormalizeFileName(name) & ".pdf"))
        End Using
        Return True
    End Function
End Class
