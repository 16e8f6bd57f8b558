' Converts an HTML report with embedded diagram images into a Word-style web page: an HTML string
' plus a "<ReportName>_files" folder in the system temp directory that holds each diagram as a PNG
' and a filelist.xml. Export must run first, because it stores the report name, images and raw
' HTML, creates the folder, writes the PNGs and writes the file list. Content rebuilds the final
' HTML from that stored text on every read. It points the image markup and header links at the
' same folder.
Namespace CreditorClaims

    Public Class HtmlReportExporter
        Public Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(HtmlReportExporter))
        ''' <summary>
        ''' Путь к директории с файлами
        ''' </summary>
        Private _filesDirectory As String
        ''' <summary>
        ''' Full path of the output folder. SaveImages and WriteFileList write into it, so Export or
        ''' PrepareOutputFolder must set it before either of them is called.
        ''' </summary>
        Public Property FilesDirectory As String
            Get
                Return _filesDirectory
            End Get
            Set(value As String)
                _filesDirectory = value
            End Set
        End Property

        ''' <summary>
        ''' Путь к рабочей директории
        ''' </summary>
        Private _workingDirectory As String
        Public Property WorkingDirectory As String
            Get
                Return _workingDirectory
            End Get
            Set(value As String)
                _workingDirectory = value
            End Set
        End Property

        Private _reportName As String
        Public Property ReportName As String
            Get
                Return _reportName
            End Get
            Set(value As String)
                _reportName = value
            End Set
        End Property

        Private _filesFolderName As String
        ''' <summary>
        ''' Holds only the folder name, "&lt;ReportName&gt;_files". GetResultContent builds relative
        ''' image paths from it, so the HTML has to sit beside this folder in WorkingDirectory for
        ''' those links to resolve.
        ''' </summary>
        Public Property FilesFolderName As String
            Get
                Return _filesFolderName
            End Get
            Set(value As String)
                _filesFolderName = value
            End Set
        End Property

        Private _images As List(Of OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage)
        Public Property Images As List(Of OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage)
            Get
                Return _images
            End Get
            Set(value As List(Of OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage))
                _images = value
            End Set
        End Property

        ''' <summary>
        ''' Raw HTML passed to Export. It is never modified; Content transforms it into a new string
        ''' on each read.
        ''' </summary>
        Private _content As String
        ''' <summary>
        ''' Полное содержимое отчета
        ''' </summary>
        Public ReadOnly Property Content As String
            Get
                ' Each read reruns every replacement over the stored HTML, so the result follows
                ' the current Images and ReportName.
                Return GetResultContent()
            End Get
        End Property

        ''' <summary>
        ''' Runs the same steps as InitializeProperties, so the folder can be prepared without
        ''' Export. ReportName must be set first; if it is Nothing, the folder name becomes
        ''' "_files".
        ''' </summary>
        Public Sub PrepareOutputFolder()
            WorkingDirectory = IO.Path.GetTempPath()
            FilesFolderName = String.Format("{0}_files", ReportName)
            FilesDirectory = IO.Path.Combine(WorkingDirectory, FilesFolderName)

            If Not IO.Directory.Exists(FilesDirectory) Then
                IO.Directory.CreateDirectory(FilesDirectory)
            End If
        End Sub

        ''' <summary>
        ''' Сохраняет диаграммы в рабочую директорию
        ''' </summary>
        Public Sub SaveImages()
            ' Images must be set: a Nothing list throws here, outside the per-image Try.
            For i As Integer = 0 To Images.Count - 1
                ' Each image has its own Try. A bad name or bad data only logs a message, and the
                ' loop goes on to the next image.
                Try
                    Dim image As OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage = Images(i)
                    Dim imageName As String = String.Format("{0}", image.Name)
                    ' For example, Name "chart1" gives "<FilesDirectory>\chart1.png". This is the
                    ' same name that WriteFileList lists and that the img markup links to.
                    Dim savePath As String = IO.Path.Combine(FilesDirectory, imageName & ".png")
                    Dim bytedata As String = image.Data
                    ' Strips the "data:...;base64," prefix before decoding.
                    Dim binary As Byte() = System.Convert.FromBase64String(GetBase64Data(bytedata))
                    ' FileMode.Create overwrites a PNG left by an earlier export that used the
                    ' same report name.
                    Using sampleImage As New IO.FileStream(savePath, IO.FileMode.Create)
                        sampleImage.Write(binary, 0, binary.Length)
                        sampleImage.Flush()
                    End Using
                Catch ex As Exception
                    Log.Error(ex.Message)

                End Try
            Next

        End Sub

        ''' <summary>
        ''' Возвращает новый img тег
        ''' </summary>
        ''' <param name="width">Ширина</param>
        ''' <param name="height">Высота</param>
        ''' <param name="index">Индекс</param>
        Private Function ConvertImageTag(fileName As String, width As Integer,
        height As Integer, index As Integer, folderName As String) As String

            ' Pads the index to four digits, so 7 becomes "0007" and the shape id becomes
            ' "_x0000_i0007".
            Dim sIndex As String = String.Format("{0:0000}", index)
            Dim returnValue As New Text.StringBuilder()
            ' Relative path such as "Report1_files\chart1"; ".png" is appended in the markup
            ' below.
            Dim filePath As String = IO.Path.Combine(FilesFolderName, fileName)

            ' Word reads the VML shape inside the conditional comment, and other renderers get the
            ' plain img. The v:shapes attribute ties the img back to the shape id.
            returnValue.Append("<!--[if gte vml 1]>")
            returnValue.Append("<v:shape id=""_x0000_i" & sIndex & """ ")
            returnValue.Append("type=""#_x0000_t75"" o:spt=""75"" o:preferrelative=""t"" ")
            returnValue.Append("style='width:" & width & "px; height:" & height & "px;' ")
            returnValue.Append("o:allowoverlap=""f""> ")
            returnValue.Append(String.Format("<v:imagedata src=""{0}.png"" o:title=""img{1}.png"" />", filePath, sIndex))
            returnValue.Append("</v:shape>")
            returnValue.Append("<![endif]-->")
            returnValue.Append("<![if !vml]>")
            returnValue.Append(String.Format("<img src=""{0}.png"" v:shapes=""_x0000_i{1}"" />", filePath, sIndex))
            returnValue.Append("<![endif]>")

            Return returnValue.ToString()
        End Function

        ''' <summary>
        ''' Возвращает полное содержимое отчета
        ''' </summary>
        Private Function GetResultContent() As String

            Dim timer As Stopwatch = Stopwatch.StartNew()

            Dim resultContent As String
            ' Every "<html" occurrence gets the VML and Office namespace declarations, so the v:
            ' and o: prefixes inserted below are defined.
            resultContent = Text.RegularExpressions.Regex.Replace(_content, "<html", "<html xmlns=""http://www.w3.org/TR/REC-html40"" xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' The test runs on the original HTML. If that HTML already mentions filelist.xml, the
            ' links are not added again. Without a "<style>" tag there is nowhere to insert them.
            ' Regex.Replace puts the links before every "<style>".
            If (Not _content.Contains("filelist.xml") AndAlso _content.Contains("<style>")) Then
                'заменяем тег style
                Dim headerStyleTags As String = String.Format("<link rel=""File-List"" href=""{0}_files\filelist.xml"">", ReportName)
                headerStyleTags &= String.Format("<link rel=""Edit-Time-Data"" href=""{0}_files\editdata.mso"">", ReportName)
                headerStyleTags &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                resultContent = Text.RegularExpressions.Regex.Replace(resultContent, "<style>", headerStyleTags & "<style>")
            End If

            ' Starts at 1 and advances for each image in list order, even when its placeholder is
            ' absent. Shape ids therefore follow list positions: the third image is always
            ' "_x0000_i0003".
            Dim index As Integer = 1
            ' во всех img вставляем новые теги 
            For Each diagramImage As OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage In Images
                ' Only the exact form <img data-src="Name.png" src=""/> is replaced, matched
                ' literally.
                Dim replacePattern As String = String.Format("<img data-src=""{0}"" src=""""/>", String.Format("{0}.png", diagramImage.Name))
                ' Name is passed without an extension; ConvertImageTag appends ".png".
                Dim newImgTag As String = ConvertImageTag(diagramImage.Name, diagramImage.Width, diagramImage.Height, index, FilesFolderName)

                ' String.Replace swaps every identical placeholder, so repeated placeholders all
                ' receive the same shape id.
                resultContent = resultContent.Replace(replacePattern, newImgTag)
                index += 1
            Next

            Return resultContent
        End Function

        ''' <summary>
        ''' Создание filelist.xml
        ''' </summary>
        Public Sub WriteFileList()

            ' File.CreateText overwrites any filelist.xml already in the folder.
            Dim sw As IO.StreamWriter = IO.File.CreateText(IO.Path.Combine(FilesDirectory, "filelist.xml"))
            sw.WriteLine("<xml xmlns:o=""urn:schemas-microsoft-com:office:office"">")
            ' The HRef is relative to the files folder; with ReportName "Report1" it reads
            ' "../Report1.html".
            sw.WriteLine(String.Format("<o:MainFile HRef=""../{0}.html""/>", ReportName))
            ' One entry per image, named exactly as SaveImages writes it. An image whose save
            ' failed is still listed.
            For Each item As OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage In Images
                sw.WriteLine(String.Format("<o:File HRef=""{0}.png""/>", item.Name))
            Next
            sw.WriteLine("<o:File HRef=""filelist.xml""/>")

            sw.WriteLine("<o:File HRef=""footer.html""/>")
            sw.WriteLine("</xml>")
            sw.Close()
        End Sub

        ''' <summary>
        ''' Возвращает извлеченные данные из содержимого тега
        ''' </summary>
        ''' <param name="data">Содержимое тега</param>
        Public Function GetBase64Data(data As String) As String

            ' пример data - «data:image/png;base64,<данные>»
            Dim startBinaryIndex As String = data.Split(","c)(1)
            ' Returns the text between the first comma and any second comma. Data with no comma
            ' throws IndexOutOfRangeException, which the Try in SaveImages catches and logs.
            Return startBinaryIndex
        End Function

        ''' <summary>
        ''' Инициализация свойств
        ''' </summary>
        Private Sub InitializeProperties()

            WorkingDirectory = IO.Path.GetTempPath()
            FilesFolderName = String.Format("{0}_files", ReportName)
            FilesDirectory = IO.Path.Combine(WorkingDirectory, FilesFolderName)

            If Not IO.Directory.Exists(FilesDirectory) Then
                IO.Directory.CreateDirectory(FilesDirectory)
            End If

        End Sub


        ''' <summary>
        ''' The order matters. ReportName must be stored before InitializeProperties derives the
        ''' folder name, and the folder must exist before the PNGs and the file list are written.
        ''' The transformed HTML is not returned here; read Content afterwards.
        ''' </summary>
        Public Sub Export(reportName As String, images_ As List(Of OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage), content_ As String)
            Me.ReportName = reportName
            Me.Images = images_
            Me._content = content_


            InitializeProperties()
            SaveImages()
            WriteFileList()

        End Sub

    End Class
End Namespace
