Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' The document bytes as the archive keeps them when DocumentArchive.zipped_data is set: one zip
''' entry (named after the current ticks) holding the whole document.
''' </summary>
Public NotInheritable Class ZippedData

    Private Sub New()
    End Sub

    Public Shared Function Compress(ByVal data As Byte()) As Byte()
        Using stream As New MemoryStream()
            Using zip As New ZipOutputStream(stream)
                zip.SetLevel(9)
                zip.PutNextEntry(New ZipEntry(Date.Now.Ticks.ToString()) With {.DateTime = Date.Now, .Size = data.Length})
                zip.Write(data, 0, data.Length)
                zip.Finish()
                Return stream.ToArray()
            End Using
        End Using
    End Function

    Public Shared Function Extract(ByVal data As Byte()) As Byte()
        Using zip As New ZipInputStream(New MemoryStream(data))
            Dim entry As ZipEntry = zip.GetNextEntry()
            If entry Is Nothing OrElse entry.Size = -1 Then Throw New ArgumentException("Неизвестен размер сжатого документа")
            Return New BinaryReader(zip).ReadBytes(CInt(entry.Size))
        End Using
    End Function

End Class
