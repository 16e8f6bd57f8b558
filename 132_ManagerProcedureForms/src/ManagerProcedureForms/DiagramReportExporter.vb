' Saves diagram images and an Office file list into a temporary "<ReportName>_files" folder, and
' rewrites the report HTML so its image markup points at those files. Export stores the name,
' images and source HTML, creates the folder, decodes each image to a PNG and writes filelist.xml.
' Content rebuilds the HTML from the stored source on each read, so it only works after Export.
' Folder name, image names and shape numbering must agree across the PNG files, filelist.xml and
' the HTML.
Imports System.Text.RegularExpressions
Imports OBVEVO.Domain.FA.PhysBanruptcyDoc

Namespace ManagerProcedureForms
Public Class DiagramReportExporter
    Public _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(DiagramReportExporter))

    Public Property FilesDirectory As String

    Public Property WorkingDirectory As String

    Public Property ReportName As String

    Public Property FilesFolderName As String

    Public Property Images As List(Of DiagramImage)

    ''' <summary>
    ''' Nothing is cached, and before Export has stored the source HTML, _sourceTextHtml is Nothing,
    ''' so GetContentInternal throws.
    ''' </summary>
    Public ReadOnly Property Content As String
        Get
            Return GetContentInternal()
        End Get
    End Property

    ''' <summary>
    ''' Инициалезируем работу с файлами
    ''' </summary>
    Public Sub PrepareFilesFolder()
        ' ReportName must be set first. With ReportName "Report1" the folder is the temp path plus
        ' "Report1_files". An existing folder is reused rather than cleared.
        WorkingDirectory = IO.Path.GetTempPath()

        FilesFolderName = String.Format("{0}_files", ReportName)
        FilesDirectory = IO.Path.Combine(WorkingDirectory, FilesFolderName)

        If Not IO.Directory.Exists(FilesDirectory) Then
            IO.Directory.CreateDirectory(FilesDirectory)
        End If
    End Sub

    ''' <summary>
    ''' Images and FilesDirectory must already be set. Each image becomes "&lt;Name&gt;.png" in the
    ''' files folder.
    ''' </summary>
    Public Sub SaveDiagramImages()
        For i As Integer = 0 To Images.Count - 1
            Try
                Dim img = Images.Item(i)
                'Формируем имя изображения
                Dim imageName = String.Format("{0}", img.Name)
                Dim imageFileFullName = IO.Path.Combine(FilesDirectory, imageName + ".png")

                Dim imageData As String = img.Data
                ' Data is expected as "header,base64"; only the part after the first comma is
                ' decoded.
                Dim imageBytes As Byte() = Convert.FromBase64String(DecodeImageData(imageData))
                'Записываем файл
                Using sw = New IO.FileStream(imageFileFullName, IO.FileMode.Create)
                    ' FileMode.Create replaces any file of the same name left by an earlier
                    ' export.
                    sw.Write(imageBytes, 0, imageBytes.Length)
                    sw.Flush()
                End Using
            Catch ex As Exception
                ' Only the message is logged, and the loop goes on, so one bad image is skipped
                ' without stopping the rest.
                _logger.Error(ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds a Word VML shape with a plain img fallback. Both point to the same PNG and share the
    ''' shape id, so Word and ordinary browsers each render one of them.
    ''' </summary>
    Private Function _MakcImageTagForHtml(name As String, width As Integer, height As Integer, index As Integer, folderName As String) As String

        ' Index 3 gives "0003", so the shape id is "_x0000_i0003".
        Dim strIndex = String.Format("{0:0000}", index)
        Dim sb = New Text.StringBuilder

        ' The path is relative to the HTML's own folder, e.g. "Report1_files\chart1", with ".png"
        ' added below.
        Dim filePathImg As String = IO.Path.Combine(FilesFolderName, name)

        sb.Append("<!--[if gte vml 1]>")
        sb.Append("<v:shape id=""_x0000_i" + strIndex + """ ")
        sb.Append("type=""#_x0000_t75"" o:spt=""75"" o:preferrelative=""t"" ")
        sb.Append("style='width:" + CStr(width) + "px; height:" + CStr(height) + "px;' ")
        sb.Append("o:allowoverlap=""f""> ")
        sb.Append(String.Format("<v:imagedata src=""{0}.png"" o:title=""img{1}.png"" />", filePathImg, strIndex))
        sb.Append("</v:shape>")
        sb.Append("<![endif]-->")
        sb.Append("<![if !vml]>")
        sb.Append(String.Format("<img src=""{0}.png"" v:shapes=""_x0000_i{1}"" />", filePathImg, strIndex))
        sb.Append("<![endif]>")
        Return sb.ToString()

    End Function

    Private Function GetContentInternal() As String

        Dim sw = Stopwatch.StartNew()

        ' Declares the VML and Office namespaces that the v: and o: tags added below need. The
        ' match is case-sensitive and replaces every "<html".
        Dim returnStr As String = 
            Regex.Replace(_sourceTextHtml, "<html", "<html xmlns=""http://www.w3.org/TR/REC-html40"" xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

        ' The file-list links are added only when the source has none yet and contains a literal
        ' "<style>"; they are inserted before each such tag.
        If Not _sourceTextHtml.Contains("filelist.xml") Then
            If _sourceTextHtml.Contains("<style>") Then
                Dim fileListString As String = String.Format("<link rel=""File-List"" href=""{0}_files\filelist.xml"">", ReportName)
                fileListString += String.Format("<link rel=""Edit-Time-Data"" href=""{0}_files\editdata.mso"">", ReportName)
                fileListString += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                returnStr = Regex.Replace(returnStr, "<style>", fileListString + "<style>")
            End If
        End If

        Dim i As Integer = 1
        For Each item In Images
            ' Only this exact placeholder spelling is replaced, and the text is matched
            ' literally. The counter follows the order of the Images list, starting at 1.
            Dim find = String.Format("<img data-src=""{0}"" src=""""/>", String.Format("{0}.png", item.Name))
            Dim replaceStr = _MakcImageTagForHtml(item.Name, item.Width, item.Height, i, FilesFolderName)
            ' String.Replace matches literally and replaces every occurrence. An image with no
            ' placeholder leaves the HTML unchanged, but its counter still advances.
            returnStr = returnStr.Replace(find, replaceStr)
            i += 1
        Next

        Return returnStr
    End Function

    ''' <summary>
    ''' Lists the main HTML as "../&lt;ReportName&gt;.html", one level above the files folder, and
    ''' then each image under the same name SaveDiagramImages used. CreateText overwrites an earlier
    ''' list.
    ''' </summary>
    Public Sub WriteFileList()
        Dim sw As IO.StreamWriter = IO.File.CreateText(IO.Path.Combine(FilesDirectory, "filelist.xml"))

        sw.WriteLine("<xml xmlns:o=""urn:schemas-microsoft-com:office:office"">")
        sw.WriteLine(String.Format("<o:MainFile HRef=""../{0}.html""/>", ReportName))
        For Each item In Images
            sw.WriteLine(String.Format("<o:File HRef=""{0}.png""/>", item.Name))
        Next
        sw.WriteLine("<o:File HRef=""filelist.xml""/>")

        sw.WriteLine("<o:File HRef=""footer.html""/>")

        sw.WriteLine("</xml>")
        sw.Close()
    End Sub

    ''' <summary>
    ''' Извлекает base64 строку без заголовка
    ''' </summary>
    ''' <param name="img">base64 строка с заголовком</param>
    ''' <returns>base64</returns>
    Public Function DecodeImageData(img As String) As String
        Dim str = img
        Dim arr = str.Split(","c)
        ' A string without a comma leaves only arr(0), so arr(1) throws; in SaveDiagramImages that
        ' is caught and logged.
        Return arr(1)
    End Function

    ''' <summary>
    ''' Same steps as PrepareFilesFolder, used by Export after ReportName is set.
    ''' </summary>
    Private Sub InitFilesDirInternal()
        WorkingDirectory = IO.Path.GetTempPath()

        FilesFolderName = String.Format("{0}_files", ReportName)
        FilesDirectory = IO.Path.Combine(WorkingDirectory, FilesFolderName)

        If Not IO.Directory.Exists(FilesDirectory) Then
            IO.Directory.CreateDirectory(FilesDirectory)
        End If
    End Sub

    Public Sub Export(name As String, imageList As List(Of DiagramImage), sourceHtml As String)
        Me.ReportName = name
        Me.Images = imageList
        Me._sourceTextHtml = sourceHtml
        ' The folder must exist before the images and the file list are written into it.
        InitFilesDirInternal()
        SaveDiagramImages()
        WriteFileList()
    End Sub

    Private _sourceTextHtml As String
End Class
End Namespace
