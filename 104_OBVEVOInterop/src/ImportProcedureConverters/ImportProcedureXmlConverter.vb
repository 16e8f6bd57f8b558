Imports log4net
Imports System.Xml
Imports System.IO
Imports System.Text
Namespace OBVEVO.Interop.ImportProcedureConverters
    ''' <summary>
    ''' Класс, обеспечивающий обработку XML-файла импорта процедуры
    ''' перед сохранением в БД. Нужен при потенциальном изменении структуры XML
    ''' из-за требований нового функционала.
    ''' </summary>
    Friend Class ImportProcedureXmlConverter

        Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ImportProcedureXmlConverter))

        ''' <summary>
        ''' Обрабатывает XML файл (при необходимости) импорта процедуры. На выходе выдает путь
        ''' к конвертированному файлу, если это было необходимо.
        ''' </summary>
        ''' <param name="xmlFileName">Путь к XML-файлу импорта процедуры, который необходимо конвертировать.</param>
        ''' <returns>Путь к сконвертированному (отформатированному) XML-файлу, или переданный.</returns>
        ''' <remarks>Во избежании возможных ошибок (например, ошибок десериализации JSON),
        ''' неважно при каком форматировании файл возвращается, его сразу После получения 
        ''' необходимо сохранить в БД.</remarks>
        Public Shared Function Convert(ByVal xmlFileName As String) As String

            Dim resultFilePath As String = xmlFileName

            ' Only the reading uses the absolute path. When no conversion happens, the path passed
            ' in is returned unchanged.
            If Not Path.IsPathRooted(xmlFileName) Then
                resultFilePath = Path.GetFullPath(xmlFileName)
            End If

            'Если файл существует - форматируем его
            If File.Exists(xmlFileName) Then
                ' The "N" format gives 32 hex digits without hyphens, so parallel imports get
                ' distinct temp files. The file is not deleted on success, and the caller receives
                ' its path.
                Dim xmlFormattedPath As String = Path.Combine(Path.GetTempPath(), [String].Format("ama_import_proc_{0}.xml", Guid.NewGuid().ToString("N")))

                Try
                    Dim currentVersion = GetVersionFromXml(resultFilePath)

                    'Если версия попадает в диапазон 6300-6399, то проводим следующее форматирование
                    If currentVersion IsNot Nothing _
                        AndAlso currentVersion.Major = 6 _
                        AndAlso currentVersion.Minor >= 300 _
                        AndAlso currentVersion.Minor < 400 Then

                        Dim xmlDoc As XmlDocument = GetXmlDocument(resultFilePath)

                        'Переформатируем документ
                        ImportConverterDebtorFamilyTo6400.Convert(xmlDoc)

                        '...и сохраняем его в файл
                        BeautifyAndSaveXml(xmlDoc, xmlFormattedPath)

                        Return xmlFormattedPath
                    End If

                Catch ex As Exception
                    _log.Error("Произошла ошибка при конвертировании XML импорта процедуры до формата текущей версии LORDATEC.", ex)

                    ' The partial temp file is removed. Delete errors are ignored so they do not
                    ' replace the original exception. The rethrow stops the import.
                    If File.Exists(xmlFormattedPath) Then
                        Try
                            File.Delete(xmlFormattedPath)
                        Catch
                        End Try
                    End If

                    Throw
                End Try
            End If

            Return xmlFileName
        End Function

        ''' <summary>Получает ридер для последующего чтения XML по пути xmlFilePath.</summary>
        ''' <returns><see cref="XmlReader">Объект, содержащий XML из файла при чтении.</see></returns>
        ''' <remarks>После использования ридер необходимо закрыть методом <see cref="XmlReader.Close()"/>.</remarks>
        Private Shared Function GetXmlReader(ByVal xmlFilePath As String) As XmlReader

            ' Fragment mode accepts files with several top-level elements.
            Dim settings As New XmlReaderSettings With {
                .ConformanceLevel = ConformanceLevel.Fragment
            }

            Return XmlReader.Create(xmlFilePath, settings)
        End Function

        ''' <summary>
        ''' Получить <see cref="XmlDocument">объект XML-документа</see> из XML-файла по пути xmlFilePath.
        ''' </summary>
        ''' <param name="xmlFilePath">Путь до XML файла.</param>
        ''' <returns><see cref="XmlDocument">Объект XML-документа из файла XML.</see></returns>
        Private Shared Function GetXmlDocument(ByVal xmlFilePath As String) As XmlDocument

            Using reader As XmlReader = GetXmlReader(xmlFilePath)

                Dim xmlDoc As New XmlDocument()
                ' An XmlDocument allows one document element, so all top-level elements of the
                ' fragment are placed under this wrapper.
                Dim rootNode As XmlNode = xmlDoc.CreateElement("root")
                xmlDoc.AppendChild(rootNode)
                Dim nodeStack As New Stack(Of XmlNode)()
                Do While reader.Read()
                    If reader.NodeType = XmlNodeType.Element Then
                        ' Top-level elements go under the wrapper. Nested ones go under the
                        ' element currently open on the stack.
                        Dim parentNode As XmlNode = If(nodeStack.Any(), nodeStack.Peek(), xmlDoc.FirstChild)
                        Dim newNode As XmlNode = xmlDoc.CreateElement(reader.Name)
                        If reader.HasAttributes Then
                            For attrInd As Integer = 0 To reader.AttributeCount - 1
                                reader.MoveToAttribute(attrInd)
                                Dim newAttr As XmlAttribute = xmlDoc.CreateAttribute(reader.Name)
                                newAttr.Value = reader.Value
                                newNode.Attributes.Append(newAttr)
                            Next
                            reader.MoveToElement()
                        End If
                        nodeStack.Push(newNode)
                        ' An empty element has no EndElement, so it is popped and attached at
                        ' once.
                        If reader.IsEmptyElement Then
                            nodeStack.Pop()
                            parentNode.AppendChild(newNode)
                        End If
                    ElseIf reader.NodeType = XmlNodeType.EndElement Then
                        ' A non-empty element is attached to its parent only at its end tag, after
                        ' all its children.
                        Dim completedNode As XmlNode = nodeStack.Pop()
                        Dim parentNode As XmlNode = If(nodeStack.Any(), nodeStack.Peek(), xmlDoc.FirstChild)
                        parentNode.AppendChild(completedNode)
                    ElseIf reader.NodeType = XmlNodeType.Text Then
                        ' Only element, end-element and text nodes are copied. Comments, CDATA and
                        ' processing instructions are dropped.
                        nodeStack.Peek().AppendChild(xmlDoc.CreateTextNode(reader.Value))
                    End If
                Loop

                Return xmlDoc

            End Using

        End Function

        ''' <summary>
        ''' Получить <see cref="Version">Версию</see>, с которой может быть создан XML из файла по пути xmlFilePath.
        ''' </summary>
        ''' <param name="xmlFilePath">Путь до XML-файла.</param>
        ''' <returns>Версия, с которой создан файл.</returns>
        Private Shared Function GetVersionFromXml(ByVal xmlFilePath As String) As Version

            Using reader As XmlReader = GetXmlReader(xmlFilePath)

                Do While reader.Read()

                    ' если текущий узел - элемент
                    If reader.NodeType = XmlNodeType.Element Then

                        If reader.Name = "AMAVersion" Then
                            ' The version is the first attribute of the first AMAVersion element,
                            ' whatever the attribute's name. An AMAVersion without attributes
                            ' makes GetAttribute(0) throw.
                            Dim version As String = reader.GetAttribute(0)

                            Dim resultVersion As Version = Nothing
                            System.Version.TryParse(version, resultVersion)

                            ' Unparsable text gives Nothing, which the caller treats as no
                            ' conversion needed.
                            Return resultVersion
                        End If
                    End If
                Loop
            End Using

            Return Nothing
        End Function

        ''' <summary>Форматирует XML документ и сохраняет его в файл.</summary>
        ''' <param name="xmlDoc">XmlDocument для которого необходимо выполнить форматирование. Ожидается, что файл существует и может быть перезаписан.</param>
        ''' <param name="xmlSavePath">Путь по которому будет сохранен XML-файл.</param>
        Private Shared Sub BeautifyAndSaveXml(ByVal xmlDoc As XmlDocument, ByVal xmlSavePath As String)
            Using writer As New XmlTextWriter(xmlSavePath, Encoding.UTF8)
                writer.Formatting = Formatting.Indented
                ' Writes only the content of the wrapper, so the output keeps the file's own
                ' top-level elements without the synthetic root.
                xmlDoc.FirstChild.WriteContentTo(writer)
            End Using
        End Sub

    End Class

End Namespace
