' Resolves external XML resources by opening tmp-scheme URIs as read-only files in the configured
' temp folder and passing every other scheme to the standard XmlUrlResolver.
Namespace BO
Public Class UserXmlResolver
    Inherits System.Xml.XmlUrlResolver

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Credentials assigned by callers are discarded.
    ''' </summary>
    Public Overrides WriteOnly Property Credentials() As System.Net.ICredentials
        Set(ByVal Value As System.Net.ICredentials)
        End Set
    End Property

    Public Overrides Function GetEntity(ByVal absoluteUri As System.Uri, ByVal role As String, ByVal ofObjectToReturn As System.Type) As Object
        If (absoluteUri.Scheme = "tmp") Then
            Return New System.IO.FileStream(System.IO.Path.Combine(Common.Settings.Instance.TempFolder, absoluteUri.Host), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Else
            Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
        End If
    End Function
End Class
End Namespace
