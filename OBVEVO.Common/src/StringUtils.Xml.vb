Imports System.Text
Imports System.Xml

Partial Public Module StringUtils

  ''' <summary>
  ''' Removes the characters XML 1.0 does not allow (control characters, lone surrogates), as the
  ''' reports do before a free text is written into their XML.
  ''' </summary>
  Public Function CleanInvalidXmlChars(ByVal text As String) As String
    If String.IsNullOrEmpty(text) Then Return text
    Dim buf As New StringBuilder(text.Length)
    Dim i As Integer = 0
    While i < text.Length
      Dim c As Char = text(i)
      If i + 1 < text.Length AndAlso XmlConvert.IsXmlSurrogatePair(text(i + 1), c) Then
        buf.Append(c).Append(text(i + 1))
        i += 2
        Continue While
      End If
      If XmlConvert.IsXmlChar(c) Then buf.Append(c)
      i += 1
    End While
    Return buf.ToString()
  End Function

End Module
