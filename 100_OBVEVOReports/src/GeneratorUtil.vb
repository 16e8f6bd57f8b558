Imports System.Xml
Imports OBVEVO.Common
Imports System.Globalization
Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports System.Text
Imports Microsoft.Office.Interop
Imports log4net
Imports System.Windows
Imports OBVEVO.Reports.BO

''' <summary>
''' Shared helpers for report generation. Most of these write into Settings.Instance.TempFolder
''' and overwrite files of the same name without asking.
''' </summary>
Public Module GeneratorUtil

    Private Const gw As Integer = 110
    Private Const MinImageHeightWidth As Integer = 110
    Private _log As ILog = LogManager.GetLogger(GetType(GeneratorUtil))


#Region "Public funcs"

    Public Enum FileExtension
        HTML = 0
        DOC = 1
        ZIP = 2
        XLS = 3
    End Enum

    ''' <summary>
    ''' Получает root-элемент созданного xml-документа
    ''' </summary>
    ''' <param name="xmldom">Xml-документ</param>
    ''' <returns>root-элемент</returns>
    Public Function GetXmlHeaderRoot(ByRef xmldom As XmlDocument) As XmlNode
        ' Index 2 is the root only for documents built the way CreateXmlHeader builds them:
        ' the declaration is at 0, the document type at 1 and the root at 2. Any node inserted
        ' before the root moves it.
        Return xmldom.ChildNodes(2)
    End Function

    ''' <summary>
    ''' Добавляет елемент в xml-документ
    ''' </summary>
    ''' <param name="_dom">документ</param>
    ''' <param name="_root">root-элемент</param>
    ''' <param name="_elementName">Имя элемента, который нужно добавить</param>
    ''' <param name="_value">Значение добавляемого элемента</param>
    Private Sub AddXmlNode(ByVal _dom As XmlDocument, ByVal _root As XmlNode, _
                           ByVal _elementName As String, ByVal _value As String)

        Dim sub_node As XmlNode = _dom.CreateElement(_elementName)
        sub_node.InnerText = _value
        _root.AppendChild(sub_node)

    End Sub

    ''' <summary>
    ''' Создает xml-элемент, который используется для передачи настроек генерации
    ''' </summary>
    ''' <returns></returns>
    Public Function CreateXmlHeader(Optional ByVal FooterUrl As String = "", Optional ByVal DocumentID As Guid = Nothing) As XmlDocument

        Dim xml_dom As XmlDocument = New XmlDocument()
        xml_dom.AppendChild(xml_dom.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

        ' The internal subset declares the nbsp entity so that "&nbsp;" in content added later
        ' still parses.
        Dim document_type As XmlDocumentType = _
                xml_dom.CreateDocumentType("html", Nothing, Nothing, "<!ENTITY nbsp ""&#160;"">")

        ' The append order fixes the child indexes that GetXmlHeaderRoot relies on, so the
        ' declaration and document type must stay ahead of the root.
        xml_dom.AppendChild(document_type)

        ' Добавление корневого элемента документа.
        Dim documentRoot As XmlNode = _
            xml_dom.CreateElement("parameters")
        xml_dom.AppendChild(documentRoot)
        ' A fixed en-US culture keeps a dot as the decimal separator whatever the user's
        ' locale, so 2.5 is written "2.5", never "2,5".
        Dim culture As New System.Globalization.CultureInfo("en-US")

        AddXmlNode(xml_dom, documentRoot, _
                    "page_header", Settings.Instance.APageHeader.ToString(culture))
        AddXmlNode(xml_dom, documentRoot, _
                    "page_footer", Settings.Instance.APageFooter.ToString(culture))
        AddXmlNode(xml_dom, documentRoot, _
                    "page_top", Settings.Instance.APageTop.ToString(culture))
        AddXmlNode(xml_dom, documentRoot, _
                    "page_left", Settings.Instance.APageLeft.ToString(culture))
        AddXmlNode(xml_dom, documentRoot, _
                    "page_bottom", Settings.Instance.APageBottom.ToString(culture))
        AddXmlNode(xml_dom, documentRoot, _
                    "page_right", Settings.Instance.APageRight.ToString(culture))
        AddXmlNode(xml_dom, documentRoot, _
                    "font_size", CStr(Settings.Instance.AFontSize))
        AddXmlNode(xml_dom, documentRoot, _
                    "font_family", Settings.Instance.AFontFamily)
        AddXmlNode(xml_dom, documentRoot, _
                    "paragraph_margin", Settings.Instance.AParagraphMargin.ToString(culture))
        ' ".html" is appended so that GetFileNameWithoutExtension strips only that and the
        ' directory. "C:\Temp\act_1" gives "act_1", and "a.b" stays "a.b" instead of losing
        ' ".b".
        Dim FooterUrlWithoutExt As String = Path.GetFileNameWithoutExtension(FooterUrl & ".html")
        ' A DocumentID in this list that also passes IsDocWithNumbering gets two footer_url
        ' elements. The value is wrapped in literal double quotes.
        If New Guid() {Util.ConvertLongToGuid(166), Util.ConvertLongToGuid(410), Util.ConvertLongToGuid(448), Util.ConvertLongToGuid(450), Util.ConvertLongToGuid(481), Util.ConvertLongToGuid(483)}.Contains(DocumentID) Then

            AddXmlNode(xml_dom, documentRoot, _
                        "IsCreditorRegistry", "True")
            AddXmlNode(xml_dom, documentRoot, _
                        "footer_url", """" & FooterUrlWithoutExt & "/footer.html" & """")
        End If
        If BaseGenerator.IsDocWithNumbering(DocumentID) Then

            AddXmlNode(xml_dom, documentRoot, _
                        "IsWithNumbering", "True")
            AddXmlNode(xml_dom, documentRoot, _
                        "footer_url", """" & FooterUrlWithoutExt & "/footer.html" & """")
        End If
        Return xml_dom
    End Function


    ''' <summary>
    ''' Генерация пути для временного файла
    ''' </summary>
    ''' <param name="file_name">Имя файла</param>
    ''' <param name="AddSuffix">Добавлять суффикс текущего времени</param>
    ''' <param name="Suffix">Расширение создаваемого файла</param>
    ''' <returns>полный путь к временному файлу</returns>
    Public Function GenerateTmpFileName(ByVal file_name As String, _
                                        Optional ByVal AddSuffix As Boolean = True, _
                                        Optional ByVal Suffix As FileExtension = FileExtension.HTML) As String
        Dim _ext As String = String.Empty

        ' A value outside the four members leaves the extension empty.
        Select Case Suffix

            Case FileExtension.HTML
                _ext = ".html"

            Case FileExtension.DOC
                _ext = ".doc"

            Case FileExtension.ZIP
                _ext = ".zip"

            Case FileExtension.XLS
                _ext = ".xls"
        End Select


        If AddSuffix Then
            ' Two calls that read the same Ticks value get the same path, and the later write
            ' replaces the earlier file. Ticks-suffixed names end in at least five digits
            ' before ".html", which is the shape ReplaceUrls looks for.
            file_name = file_name & "_" & BaseGenerator.TimeProvider.Now.Ticks & _ext
        Else
            file_name = file_name & _ext
        End If
        Return Path.Combine(Settings.Instance.TempFolder, file_name)
    End Function

    ''' <summary>
    ''' Создает путь к временной папке 
    ''' имеет смысл использовать, если у пользователя есть права записи во временную папку
    ''' </summary>
    ''' <param name="file_name">Имя папки</param>
    ''' <param name="AddSuffix">Добавлять суффикс текущего времени</param>
    ''' <returns>полный путь к временной папке</returns>
    Public Function GenerateTmpFolderName(ByVal file_name As String, _
                                          Optional ByVal AddSuffix As Boolean = True) As String

        If AddSuffix Then
            ' The same tick rule as GenerateTmpFileName applies, and no extension is added.
            file_name = file_name & "_" & BaseGenerator.TimeProvider.Now.Ticks
        End If
        Return Path.Combine(Settings.Instance.TempFolder, file_name)
    End Function

#Region "IO Functions"

    ''' <summary>
    ''' Преобразует расширение файла в .html и возвращает результат
    ''' </summary>
    ''' <param name="file_name">Имя файла, для которого меняем расширение</param>
    Public Function SetHtmlExtension(ByVal file_name As String) As String
        ' This appends rather than replaces: "act.doc" becomes "act.doc.html".
        Return file_name & ".html"
    End Function

    ''' <summary>
    ''' Записывает указанное содержимое в файл
    ''' </summary>
    ''' <param name="file_name">Имя файла</param>
    ''' <param name="content">Массив byte - сгенерированную область документа</param>
    Public Function WriteContentToFile(ByVal file_name As String, ByVal content() As Byte, ByVal zipped_data As Boolean) As String
        Dim s As String, new_file_name As String, code As System.Text.Encoding = System.Text.Encoding.Default
        ' The collapsed name is used only for the links written into the text. The file itself
        ' is written under file_name unchanged.
        new_file_name = file_name.Replace(".html.html", ".html")

        s = GeneratorUtil.DecodeHtmlBytes(content, zipped_data, code)

        InsertWordXMLNS(s)
        InsertFileListLink(s, new_file_name)
        ReplaceUrls(s, new_file_name)

        ' The text is written back in the encoding it was decoded with, so the bytes keep the
        ' source encoding.
        WriteTextToFile(s, code, file_name)

        Return file_name
    End Function

    ''' <summary>
    ''' This variant passes the folder, not the file name, to the link and URL rewrites, and it
    ''' repoints the signature image into that folder.
    ''' </summary>
    Public Function WriteContentToFile2(ByVal folderName As String, ByVal file_name As String, ByVal content() As Byte, ByVal zipped_data As Boolean) As String
        Dim s As String, code As System.Text.Encoding = System.Text.Encoding.Default

        s = GeneratorUtil.DecodeHtmlBytes(content, zipped_data, code)

        InsertWordXMLNS(s)
        InsertFileListLink(s, folderName)
        ReplaceUrls(s, folderName)
        ' Only this variant repoints the manager_sign.png source into folderName, which is
        ' where WriteManagerSignToDisk puts the file.
        ImproveImagePath(s, folderName, "manager_sign.png")
        WriteTextToFile(s, code, file_name)

        Return file_name
    End Function

    ''' <summary>
    ''' Декодирует тело документа
    ''' </summary>
    ''' <param name="content">Массив с телом документа</param>
    ''' <param name="code">Кодировка документа</param>
    Public Function DecodeHtmlBytes(ByVal content() As Byte, _
            Optional ByVal zipped_data As Boolean = False, _
            Optional ByRef code As System.Text.Encoding = Nothing) As String

        If zipped_data Then
            ' Zipped data is expanded before detection, so the checks below see the HTML
            ' bytes.
            content = ZippedData.Extract(content)
        End If

        ' Это неправильно, но сработает
        If System.Text.Encoding.Default.GetString(content).Trim().Chars(0) = "<" Then
            code = System.Text.Encoding.Default
        ElseIf System.Text.Encoding.UTF8.GetString(content).Trim().Chars(0) = "<" Then
            code = System.Text.Encoding.UTF8
        End If
        Return code.GetString(content)
    End Function

    ''' <summary>
    ''' Всавляет XMLNS для совместимости с Microsoft Office
    ''' </summary>
    ''' <param name="text">Текст html документа</param>
    Public Sub InsertWordXMLNS(ByRef text As String)
        ' Every occurrence of "<html" is extended, and the match is case-sensitive, so "<HTML"
        ' is left alone.
        Dim s1 As String = Regex.Replace(text, "<html", _
            "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

        text = s1
    End Sub

    ''' <summary>
    ''' В текст документа вставляется информация о списке файлов, которые относятся к нему
    ''' </summary>
    ''' <param name="text"></param>
    Public Sub InsertFileListLink(ByRef text As String, ByVal folderName As String)
        ' This check keeps a second pass from adding the links again. Only a bare "<style>"
        ' tag qualifies, so "<style type=...>" gets no links.
        If Not text.Contains("filelist.xml") Then
            If text.Contains("<style>") Then
                Dim s As String = "<link rel=""File-List"" href=""" & folderName & "\filelist.xml"">"
                s &= "<link rel=""Edit-Time-Data"" href=""" & folderName & "\editdata.mso"">"
                ' Это исправление ошибки 907:
                ' словил эффект обрезки изображения - вырезал угол. 
                ' Изменил только отображение в Word 2007. 
                ' Что, собственно, и требовалось.
                s &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                ' Regex.Replace puts the links before every "<style>", not just the first.
                Dim s1 As String = Regex.Replace(text, "<style>", s & "<style>")
                text = s1
            End If
        End If
    End Sub

    Public Sub ImproveImagePath(ByRef text As String, ByVal supportFolderName As String, ByVal imageFileName As String)
        ' imageFileName goes into the pattern as it is, so its dot matches any character. Only
        ' the first match is examined.
        Dim reg As New Regex("(?<=src="").*?" & imageFileName & "(?="")")
        If reg.IsMatch(text) Then
            Dim imagePath = reg.Match(text).Value
            ' This is skipped when the found path already contains the folder name, so
            ' repeated calls leave the path as it is.
            If Not imagePath.Contains(supportFolderName) Then
                ' String.Replace changes every occurrence of the found path, not only the
                ' matched src.
                text = text.Replace(imagePath, Path.Combine(supportFolderName, imageFileName))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Записывает текст в файл
    ''' </summary>
    ''' <param name="text">Текст, который нужно записать</param>
    ''' <param name="code">Кодировка записи файла</param>
    ''' <param name="file_name">Имя файла</param>
    ''' <remarks></remarks>
    Public Sub WriteTextToFile(ByVal text As String, ByVal code As System.Text.Encoding, ByVal file_name As String)
        WriteBytesToFile(code.GetBytes(text), file_name)
    End Sub

    ''' <summary>
    ''' Записывает массив байт в указанный файл
    ''' </summary>
    ''' <param name="content">Массив byte - сгенерированную область документа</param>
    ''' <param name="file_name">Имя файла</param>
    Public Sub WriteBytesToFile(ByVal content() As Byte, ByVal file_name As String)
        ' Запись html-блока в файл в кодировке UTF-8 для нормальной работы конвертации в doc.
        Dim fs As FileStream = File.Create(file_name)
        file_name = fs.Name
        ' File.Create has already truncated any existing file. The bytes are written as given,
        ' so the encoding is whatever the caller used.
        fs.Write(content, 0, content.Length)
        fs.Close()
    End Sub

    ''' <summary>
    ''' Производит замену URL изображений так, чтобы при открытии документа 
    ''' word-> web система MS-Office не потеряла изображения.
    ''' URL, формируемый word, при конвертации файла, содержит папку и файл string_files_####.doc.htm 
    ''' или, как в нашем случае, string_files_####.html. word по умолчанию сохраняет все изображения в
    ''' папку, имя которой string_files_#### с некоторыми формируется на основе первоначального имени файла изображения.
    ''' </summary>
    ''' <param name="text">Текст содержащий код и URL изображений</param>
    Public Sub ReplaceUrls(ByRef text As String, ByVal folderName As String)
        ' The url group must end in five digits and ".html", and more characters must follow
        ' inside the same quotes. For ="C:\T\act_12345.html_files\img.png" the group is
        ' "C:\T\act_12345.html", and the attribute becomes folderName & "_files\img.png".
        ' String.Replace changes every occurrence of that text, inside or outside attributes.
        For Each match As Match In Regex.Matches(text, "=\""(?<url>[^""]+\d{5}\.html)[^""]+\""")

            text = text.Replace(match.Groups("url").Value, folderName)
        Next
    End Sub

    ''' <summary>
    ''' Признак того, что документ является отчетом АУ или финансовым анализом
    ''' </summary>
    ''' <param name="document_id">Синтетический идентификатор документа</param>
    Public ReadOnly Property IsReportAUOrFinAnalizDoc(ByVal document_id As Guid) As Boolean
        Get
            ' Ranges are inclusive, so 107 To 109 covers 107, 108 and 109.
            Select Case Util.ConvertGuidToLong(document_id)
                Case 50, 54, 76, 107 To 109, 163, 208, 429, 430, 433 To 436, 447, 461
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Открывает word-документ
    ''' </summary>
    ''' <param name="managerID">Синтетический идентификатор АУ</param>
    ''' <param name="documentID">Синтетический идентификатор документа</param>
    ''' <param name="fileName">Имя файла, который нужно открыть</param>
    ''' <param name="content">Тело созданного файла</param>
    ''' <param name="zippedData">Признак того, является ли тело архивом</param>
    Public Function OpenWordDocument(ByVal managerID As Guid,
                                     ByVal documentID As Guid,
                                     ByVal fileName As String,
                                     ByVal content As Byte(),
                                     ByVal zippedData As Boolean,
                                     Optional ByVal dstFilename As String = "",
                                     Optional ByVal addSuffix As Boolean = True,
                                     Optional ByVal isTrial As Boolean = False,
                                     Optional ByVal isTestAU As Boolean = False,
                                     Optional ByVal isOldReportAUInPDF As Boolean = False,
                                     Optional ByVal fileNamePdf As String = "") As String
        _log.Debug("Начато открытие word документа")
        ' IIf evaluates both arguments, so GenerateTmpFileName runs even when dstFilename is
        ' given, and its result is then dropped.
        Dim filepath As String = IIf(dstFilename = String.Empty,
                                     GenerateTmpFileName(fileName, addSuffix),
                                     dstFilename)

        ' filepath carries no extension here. It names the image folder, and the HTML file is
        ' that name plus ".html".
        Dim filepathInFilepath As String = SaveDataDocumentToFolder(managerID, documentID, filepath, content, zippedData, True)

        If Settings.Instance.AUseOtherProgramForDoc Then

            ' Word is the fallback only when the other program cannot be started, that is when
            ' the setting is empty, the program is missing or the document is missing. An
            ' exception from Process.Start is not caught.
            If TryOpenFileInOtherProgram(filepathInFilepath) Then Return filepathInFilepath
        End If


        Return BO.ComBO.OpenWordDocument(filepathInFilepath, False, IsReportAUOrFinAnalizDoc(documentID), isTrial, isTestAU, isOldReportAUInPDF, fileNamePdf)
    End Function


    ''' <summary>
    ''' Попытка открытиия документа в другой программе, указанной в параметрах
    ''' </summary>
    ''' <param name="docFullPath">Полный путь к документу</param>
    ''' <returns>Возвращает истину, если открытие прошло успешно, иначе - ложь</returns>
    Public Function TryOpenFileInOtherProgram(ByVal docFullPath As String) As Boolean
        Dim otherProgramPath = Settings.Instance.AOtherProgramPath
        If Not String.IsNullOrEmpty(otherProgramPath) AndAlso File.Exists(otherProgramPath) AndAlso File.Exists(docFullPath) Then
            ' The quotes keep a path with spaces as one argument.
            Process.Start(Settings.Instance.AOtherProgramPath, String.Format("""{0}""", docFullPath))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Открывает excel-документ
    ''' </summary>
    ''' <param name="file_name">Имя файла, который нужно открыть</param>
    ''' <param name="content">Тело созданного файла</param>
    ''' <param name="zipped_data">Признак того, является ли тело архивом</param>
    Public Sub OpenExcelDocument(ByVal file_name As String,
                                 ByVal content As Byte(),
                                 ByVal zipped_data As Boolean,
                                 Optional ByVal dstFilename As String = "",
                                 Optional ByVal AddSuffix As Boolean = True)

        If dstFilename = String.Empty Then
            ' The Excel path goes through WriteContentToFile, so the HTML rewrites apply to it
            ' too. No logo, signature or manifest is written.
            BO.ComBO.OpenExcelDocument(WriteContentToFile(GenerateTmpFileName(file_name, AddSuffix, Suffix:=FileExtension.XLS), content, zipped_data))
        Else
            BO.ComBO.OpenExcelDocument(WriteContentToFile(dstFilename, content, zipped_data))
        End If
    End Sub

    ''' <summary>
    ''' Сохраняет тело word-документа на диск и возвращает полный путь к html-файлу.
    ''' Подготавливает папку с изображениями
    ''' </summary>
    ''' <param name="manager_id">Идентификатор АУ</param>
    ''' <param name="document_id">Синтетический идентификатор документа</param>
    ''' <param name="folderName">Имя папки, в которой хранятся изображения и других файлы</param>
    ''' <param name="content">Тело word-документа</param>
    ''' <param name="zipped_data">Признак того, что тело является зазиппованным</param>
    ''' <param name="isWordDoc">Признак того, что сохраняемый документ является word-ом</param>
    ''' <returns>Возвращает полный путь к скорретированному html-файлу созданного документа</returns>
    Public Function SaveDataDocumentToFolder(ByVal manager_id As Guid,
                                             ByVal document_id As Guid,
                                             ByVal folderName As String,
                                             ByVal content As Byte(),
                                             ByVal zipped_data As Boolean,
                                             Optional ByVal isWordDoc As Boolean = True) As String

        Dim text_file_name = SetHtmlExtension(folderName)
        ' Names longer than 244 characters are cut to 244, keeping the ".html" added above.
        ' The cut is taken just before that extension. The folder name is not shortened.
        If text_file_name.Length > 244 Then
            text_file_name = text_file_name.Remove(239, text_file_name.Length - 244)
        End If
        WriteContentToFile(text_file_name, content, zipped_data)
        Dim imgArray = New ArrayList
        WriteLogo(manager_id, folderName, imgArray)
        ' The signature must be on disk before the manifest is written, because
        ' WriteImageManifest lists manager_sign.png only if the file exists.
        Using sign = WriteManagerSignToDisk(manager_id, folderName)
        End Using
        WriteImageManifest(imgArray, document_id, folderName, text_file_name)

        If Not String.IsNullOrEmpty(text_file_name) Then
            Dim old_html_file_name = text_file_name
            If (isWordDoc) Then
                ' If evaluates only the chosen argument, so HtmlToWord runs only when
                ' AGenerateDocsInHtml is off.
                text_file_name = If(Settings.Instance.AGenerateDocsInHtml, text_file_name, BO.ComBO.HtmlToWord(text_file_name, False, False))
            End If

            ' Only the HTML file is deleted. The folder with the images and filelist.xml stays
            ' on disk.
            If isWordDoc AndAlso Not Settings.Instance.AGenerateDocsInHtml Then
                Dim fi As New FileInfo(old_html_file_name)
                fi.Delete()
            End If
        End If

        Return text_file_name
    End Function

    ''' <summary>
    ''' This runs the same steps as SaveDataDocumentToFolder, but through WriteContentToFile2,
    ''' WriteImageManifest2 and HtmlToWord2.
    ''' </summary>
    Public Function SaveDataDocumentToFolder2(ByVal manager_id As Guid,
                                              ByVal document_id As Guid,
                                              ByVal folderName As String,
                                              ByVal content As Byte(),
                                              ByVal zipped_data As Boolean,
                                              Optional ByVal isWordDoc As Boolean = True,
                                              Optional ByVal wordObj As Object = Nothing) As String

        Dim text_file_name = SetHtmlExtension(folderName)
        If text_file_name.Length > 244 Then
            text_file_name = text_file_name.Remove(239, text_file_name.Length - 244)
        End If
        WriteContentToFile2(folderName, text_file_name, content, zipped_data)
        Dim imgArray = New ArrayList
        WriteLogo(manager_id, folderName, imgArray)
        Using sign = WriteManagerSignToDisk(manager_id, folderName)
        End Using
        WriteImageManifest2(imgArray, document_id, folderName, text_file_name)

        If Not String.IsNullOrEmpty(text_file_name) Then
            Dim old_html_file_name = text_file_name
            If (isWordDoc) Then
                ' wordObj goes to HtmlToWord2 unchanged, and it is Nothing when not given. IIf
                ' again evaluates both arguments.
                text_file_name = IIf(Settings.Instance.AGenerateDocsInHtml, text_file_name, BO.ComBO.HtmlToWord2(text_file_name, False, False, wordObj))
            End If

            If isWordDoc AndAlso Not Settings.Instance.AGenerateDocsInHtml Then
                Dim fi As New FileInfo(old_html_file_name)
                fi.Delete()
            End If
        End If

        Return text_file_name
    End Function

    ''' <summary>
    ''' Генерация word-документа 'file_name'
    ''' </summary>
    ''' <param name="file_name"></param>
    ''' <param name="content"></param>
    ''' <param name="AddSuffix"></param>
    ''' <param name="zipped_data"></param>
    ''' <returns></returns>
    Public Function CreateWordDocDocument(ByVal file_name As String,
                                          ByVal content As Byte(),
                                          Optional ByVal AddSuffix As Boolean = True,
                                          Optional ByVal zipped_data As Boolean = False) As String
        ' Only the text is written, with no logo, signature or manifest, so any images the
        ' content refers to must already be in place.
        Return BO.ComBO.HtmlToWord(WriteContentToFile(GenerateTmpFileName(file_name, AddSuffix:=AddSuffix), content, zipped_data), False, False)
    End Function

    ''' <summary>
    ''' Открывает word-документ по path word файла
    ''' </summary>
    ''' <param name="file_name">Имя файла, который нужно открыть</param>
    ''' <param name="isTrial"></param>
    ''' <param name="document_id"></param>
    ''' <param name="isTestAU"></param>
    Public Sub OpenWordDocument(ByVal file_name As String,
                                Optional ByVal document_id As Guid = Nothing,
                                Optional ByVal isTrial As Boolean = False,
                                Optional ByVal isTestAU As Boolean = False)

        ' The other program is tried only when the setting is on. Word is used otherwise, or
        ' when that attempt returns False.
        If Settings.Instance.AUseOtherProgramForDoc AndAlso TryOpenFileInOtherProgram(file_name) Then Exit Sub
        BO.ComBO.OpenWordDocument(file_name, False, IsReportAUOrFinAnalizDoc(document_id), isTrial, isTestAU, False, "")
    End Sub

    ''' <summary>
    ''' Сохраняет лого АУ во временной папке
    ''' Лого сохраняется как в Subdir временной папки пользователя, 
    ''' так и в OldTemp временной папки
    ''' </summary>
    ''' <param name="manager_id">Идентификатор АУ</param>
    ''' <param name="folderName">Имя папки, в которую нужно переносить лого</param>
    ''' <param name="isSaveToOldTemp"></param>
    Public Sub SaveLogoToDisk(ByVal manager_id As Guid, Optional ByVal folderName As String = "", Optional ByVal isSaveToOldTemp As Boolean = True)
        Dim p As String

        ' Nothing is written when the manager has no header row, or when the row lacks a logo
        ' name or image.
        With HeaderBO.GetByID(manager_id)

            If .Header.Count > 0 AndAlso
               Not .Header(0).IslogoNull() AndAlso
               Not .Header(0).Islogo_imageNull() Then

                p = Path.Combine(IIf(folderName = "", Settings.Instance.LogoTempFolder, folderName), .Header(0).logo)

                ' FileMode.Create overwrites a file of the same name. The name is the logo
                ' column as stored.
                Dim fs As New FileStream(p, FileMode.Create)

                Dim data = .Header(0).logo_image

                fs.Write(data, 0, data.Length)

                fs.Close()

                Try
                    ' Any failure copying to OldTempFolder is ignored, so the logo written
                    ' above still stands.
                    File.Copy(p, Path.Combine(Settings.Instance.OldTempFolder, Path.GetFileName(p)), True)
                Catch
                End Try
            End If
        End With

        ' With a target folder, every PNG in OldTempFolder and LogoTempFolder is copied in,
        ' not only this manager's logo. Files already there are kept, and for equal names the
        ' OldTempFolder copy, listed first, wins. Any failure stops the remaining copies
        ' without a message.
        If folderName <> "" Then
            Try
                Dim imgList As List(Of String) = Directory.GetFiles(Settings.Instance.OldTempFolder, "*.png").ToList

                imgList.AddRange(Directory.GetFiles(Settings.Instance.LogoTempFolder, "*.png").ToList)

                For Each iFileName As String In imgList
                    p = Path.Combine(folderName, Path.GetFileName(iFileName))
                    If Not File.Exists(p) Then
                        File.Copy(iFileName, p, True)
                    End If
                Next
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Сохраняет лого всех АУ во временной папке
    ''' </summary>
    Public Sub SaveAllLogoToDisk()
        Dim dsManager As ManagerDS = ManagerBO.GetAll(Nothing)
        For Each drManager As ManagerDS.ManagerRow In dsManager.Manager
            ' No folder is passed, so each logo goes to LogoTempFolder and is copied to
            ' OldTempFolder.
            SaveLogoToDisk(drManager.manager_id)

        Next
    End Sub

    ''' <summary>
    ''' Записывается факсимиле менеджера (аккаунта)
    ''' </summary>
    ''' <param name="managerId">id АУ</param>
    ''' <param name="folderName">Путь, где будет сохранен файл</param>
    Public Function WriteManagerSignToDisk(ByVal managerId As Guid, ByVal folderName As String) As Drawing.Image

        ' An empty id returns Nothing without touching the disk.
        If managerId = Guid.Empty Then Return Nothing

        ' A manager row must exist, and this lookup sits outside the Try.
        Dim mR = ManagerBO.GetById(managerId).Manager(0)

        If mR.Issign_imageNull Then Return Nothing

        ' The name is fixed, so each call overwrites the previous signature in the folder.
        ' ImproveImagePath and the manifests look for exactly this name.
        Dim fileName = "manager_sign.png"
        Dim filePath = Path.Combine(folderName, fileName)
        If Not Directory.Exists(folderName) Then
            Directory.CreateDirectory(folderName)
        End If

        Try
            Dim sign As Drawing.Image = Nothing

            Using ImageStream As New MemoryStream(mR.sign_image)

                Using streamImage = Drawing.Image.FromStream(ImageStream)
                    sign = New Drawing.Bitmap(streamImage)
                End Using
            End Using

            If Not IsNothing(sign) Then
                ' The image is saved as PNG whatever the stored format, to match the .png
                ' name.
                sign.Save(filePath, System.Drawing.Imaging.ImageFormat.Png)
            End If

            ' The caller owns the returned image.
            Return sign
        Catch e As Exception
            _log.ErrorFormat("Ошибка при записи изображения факсимиле подписи АУ во временную папку: {0}", e)

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Записывает лого АУ на диск и возвращает тег, по которому 
    ''' подставляется лого в word-word-документ генерации
    ''' </summary>
    ''' <param name="manager_id">Идентификатор АУ</param>
    ''' <param name="FolderName">Временная папка, в которую нужно записать лого</param>
    ''' <param name="ImageList">Список изображений, которые присутствуют в генерируемом документе</param>
    ''' <returns>тег, по которому подставляется лого в word-word-документ</returns>
    Public Function WriteLogo(ByVal manager_id As Guid,
                              ByVal FolderName As String,
                              ByVal ImageList As ArrayList) As String

        With HeaderBO.GetByID(manager_id)

            If .Header.Count > 0 AndAlso
               Not .Header(0).IslogoNull() AndAlso
               Not .Header(0).Islogo_imageNull() Then

                Dim width As Long = 0, height As Long = 0, imageFileName As String = String.Empty

                With .Header(0)

                    ' A missing width or height stays 0 and goes into the tag as it is.
                    If Not .Islogo_widthNull Then width = .logo_width
                    If Not .Islogo_heightNull Then height = .logo_height

                    imageFileName = .logo
                End With

                If Not Directory.Exists(FolderName) Then
                    Directory.CreateDirectory(FolderName)
                End If
                ' This also copies every PNG from the temporary logo folders into FolderName.
                SaveLogoToDisk(manager_id, FolderName, False)

                Return CreateImageTag(imageFileName, width, height, ImageList, FolderName)
            End If
        End With

        Return String.Empty
    End Function

    ''' <summary>
    ''' Создает тег, который используется в html для вставки изображения
    ''' </summary>
    ''' <param name="ImageFileName">Имя файла изображения</param>
    ''' <param name="width">ширина</param>
    ''' <param name="height">высота</param>
    ''' <returns>текст тега</returns>
    Public Function CreateImageTag(ByVal ImageFileName As String,
                                   ByVal width As Integer,
                                   ByVal height As Integer,
                                   ByVal ImageList As ArrayList,
                                   ByVal FolderName As String) As String

        ' The index is the list count before this image is added, so the first image gets
        ' "0000" and the second "0001". Adding afterwards keeps the ids unique.
        Dim ImageIndex = String.Format("{0:0000}", ImageList.Count)
        Dim tag As New StringBuilder

        tag.Append("<center>")

        ' Самым правильным было бы ставить позиционирование изображения. Но кто же это умеет делать?
        tag.Append("<!--[if gte vml 1]>")
        ' The shape id and the v:shapes value on the img below must match so Word pairs the
        ' VML shape with its fallback image.
        tag.Append("<v:shape id=""_x0000_i" & ImageIndex & """")
        tag.Append(" type=""#_x0000_t75""")
        ' "position: absolute;" превращает сразу все изображения в фон!
        tag.Append(" style='width:" & width & "px; height:" & height & "px; color: ffffff;'")
        tag.Append(" o:allowoverlap=""f"">")
        tag.Append("<v:imagedata src=""" & FolderName & "\" & ImageFileName & """ o:title=""img" & ImageIndex & """ />")
        tag.Append("</v:shape>")
        tag.Append("<![endif]-->")
        tag.Append("<![if !vml]>")
        tag.Append("<img src=""" & FolderName & "\" & ImageFileName & """ v:shapes=""_x0000_i" & ImageIndex & """>")
        tag.Append("<![endif]>")
        tag.Append("</center>")

        ' The name is added after the id is taken. The manifest lists every name added here.
        ImageList.Add(ImageFileName)

        Return tag.ToString()
    End Function

    Public Function CreateShapeTag(ByVal ImageFileName As String,
                                   ByVal width As Integer,
                                   ByVal height As Integer,
                                   ByVal ImageList As ArrayList,
                                   ByVal FolderName As String) As String

        ImageList.Add(ImageFileName)

        ' The id is the index of the name just added, so it equals the count before adding.
        Return CreateShapeTagById(ImageFileName, width, height, CStr(ImageList.Count - 1), FolderName)
    End Function

    Public Function CreateShapeTagById(ByVal ImageFileName As String,
                                       ByVal width As Integer,
                                       ByVal height As Integer,
                                       ByVal id As String,
                                       ByVal FolderName As String) As String

        id = String.Format("{0:0000}", id)
        ' Integer conversion rounds half to even: height 75 gives -37.5 and a top of -38,
        ' while height 45 gives -22.5 and a top of -22. The value is written with no unit.
        Dim top As Integer = -(height / 2)

        Dim tag = New StringBuilder()

        tag.Append("<v:image id=""_x0000_i" & id & """ ")
        tag.Append("type=""#_x0000_t75"" ")
        tag.Append("o:title=""img" & id & """ ")
        tag.Append("src=""" & FolderName & "\" & ImageFileName & """ ")
        tag.Append("style=""width:" & width & "px; height:" & height & _
                   "px; position: absolute; top: " & top & "; " & _
                   "mso-position-vertical-relative:line; mso-position-horizontal:center;" & _
                   "mso-position-horizontal-relative:char;"">")
        tag.Append("</v:image>")

        Return tag.ToString()
    End Function

    ''' <summary>
    ''' Получение размера изображения
    ''' </summary>
    ''' <param name="imageData"></param>
    ''' <param name="height"></param>
    ''' <param name="width"></param>
    ''' <param name="ratio"></param>
    ''' <returns></returns>
    Public Function ProportionalScaleImage(ByVal imageData As Byte(),
                                           ByVal height As Integer,
                                           ByVal width As Integer,
                                           Optional ByRef ratio As Double = 0) As Drawing.Size
        ' The stream is disposed after the size is computed. The Size returned is a value.
        Using ms As New MemoryStream(imageData)
            Return ProportionalScaleImage(ms, height, width, ratio)
        End Using
    End Function

    ''' <summary>
    ''' Получение размера изображения
    ''' </summary>
    ''' <param name="imageData"></param>
    ''' <param name="height"></param>
    ''' <param name="width"></param>
    ''' <param name="ratio"></param>
    ''' <returns></returns>
    Public Function ProportionalScaleImage(ByVal imageData As Stream,
                                           ByVal height As Integer,
                                           ByVal width As Integer,
                                           Optional ByRef ratio As Double = 0) As Drawing.Size

        Using streamImage = Drawing.Image.FromStream(imageData)
            Return ProportionalScaleImage(streamImage, height, width, ratio)
        End Using
    End Function

    ''' <summary>
    ''' Получение размера изображения
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="height"></param>
    ''' <param name="width"></param>
    ''' <param name="ratio"></param>
    ''' <returns></returns>
    Public Function ProportionalScaleImage(ByVal image As Drawing.Image,
                                           ByVal height As Integer,
                                           ByVal width As Integer,
                                           Optional ByRef ratio As Double = 0) As Drawing.Size

        ' The image is kept as it is only when both sides are under MinImageHeightWidth, so an
        ' image 100 by 300 is still scaled.
        If image.Height < MinImageHeightWidth AndAlso image.Width < MinImageHeightWidth Then
            ' меньше не масштабируем
            ratio = 1
            Return New Drawing.Size(image.Width, image.Height)
        End If

        Dim index = height / image.Height,
            indexWidth = width / image.Width

        ' The smaller factor keeps both sides inside the box. An image 400 wide and 200 high
        ' in a 100 by 100 box gets a height factor of 0.5 and a width factor of 0.25, so the
        ' ratio is 0.25 and the size 100 by 50. A factor above 1 enlarges the image.
        If index <= indexWidth Then
            ratio = index
        Else
            ratio = indexWidth
        End If

        ' Integer conversion rounds half to even.
        Dim newHeight As Integer = image.Height * ratio,
            newWidth As Integer = image.Width * ratio

        Return New Drawing.Size(newWidth, newHeight)
    End Function

    ''' <summary>
    ''' Создаем файл-манифест, в котором прописываем все найденные изображения.
    ''' Также в этот файл должны быть прописаны другие файлы, которые присутствуют 
    ''' в папке с проектом
    ''' </summary>
    ''' <param name="imageList">Список изображений</param>
    ''' <param name="folderName">Папка, в которой размещается манифест</param>
    Public Sub WriteImageManifest(ByVal imageList As ArrayList,
                                  ByVal documentID As Guid,
                                  ByVal folderName As String,
                                  ByVal fileName As String)
        Dim image As String

        ' This adds to the caller's list, which grows by manager_sign.png when the file is on
        ' disk.
        If File.Exists(Path.Combine(folderName, "manager_sign.png")) AndAlso Not imageList.Contains("manager_sign.png") Then
            imageList.Add("manager_sign.png")
        End If

        ' For these ids and for numbered documents, the manifest is written even when there
        ' are no images.
        If imageList.Count > 0 OrElse documentID = Util.ConvertLongToGuid(166) OrElse documentID = Util.ConvertLongToGuid(410) OrElse BaseGenerator.IsDocWithNumbering(documentID) Then

            If Not Directory.Exists(folderName) Then                   ' RT 34479
                Directory.CreateDirectory(folderName)
            End If

            ' An existing filelist.xml is overwritten.
            Using sr = File.CreateText(Path.Combine(folderName, "filelist.xml"))

                sr.WriteLine("<xml xmlns:o=""urn:schemas-microsoft-com:office:office"">")
                ' ".html" is appended and a doubled extension collapsed, so "C:\T\act.html"
                ' gives "../act.html", as WriteImageManifest2 writes. The
                ' "../" expects the main file to sit beside the folder.
                sr.WriteLine(" <o:MainFile HRef=""../" & Path.GetFileName(SetHtmlExtension(fileName).Replace(".html.html", ".html")) & """/>")

                For Each image In imageList
                    sr.WriteLine(" <o:File HRef=""" & image & """/>")
                Next

                sr.WriteLine(" <o:File HRef=""filelist.xml""/>")

                ' footer.html is listed only if it is on disk when the manifest is written.
                If File.Exists(Path.Combine(folderName, "footer.html")) AndAlso Not imageList.Contains("footer.html") Then
                    sr.WriteLine(" <o:File HRef=""footer.html""/>")
                End If


                sr.WriteLine("</xml>")
                sr.Close()
            End Using
        End If
    End Sub

    Public Sub WriteImageManifest2(ByVal imageList As ArrayList, ByVal documentID As Guid, ByVal folderName As String, ByVal fileName As String)
        Dim image As String
        If File.Exists(Path.Combine(folderName, "manager_sign.png")) AndAlso Not imageList.Contains("manager_sign.png") Then
            imageList.Add("manager_sign.png")
        End If
        If imageList.Count > 0 OrElse documentID = Util.ConvertLongToGuid(166) OrElse documentID = Util.ConvertLongToGuid(410) OrElse BaseGenerator.IsDocWithNumbering(documentID) Then

            If Not Directory.Exists(folderName) Then
                Directory.CreateDirectory(folderName)
            End If

            Using sr As StreamWriter = File.CreateText(Path.Combine(folderName, "filelist.xml"))

                sr.WriteLine("<xml xmlns:o=""urn:schemas-microsoft-com:office:office"">")
                ' Unlike WriteImageManifest, the name is taken as it is.
                sr.WriteLine(" <o:MainFile HRef=""../" & Path.GetFileName(fileName) & """/>")
                For Each image In imageList
                    sr.WriteLine(" <o:File HRef=""" & image & """/>")
                Next image
                sr.WriteLine(" <o:File HRef=""filelist.xml""/>")
                If File.Exists(Path.Combine(folderName, "footer.html")) AndAlso Not imageList.Contains("footer.html") Then
                    sr.WriteLine(" <o:File HRef=""footer.html""/>")
                End If

                sr.WriteLine("</xml>")
                sr.Close()
            End Using
        End If
    End Sub

#End Region


#End Region
End Module
