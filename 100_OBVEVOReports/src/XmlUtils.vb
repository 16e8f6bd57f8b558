Imports System.Xml

#Region "Поля и свойства, реализованные внутренний тип LongMgrProcID"

''' <summary>
'''     Длинный идентификатор процедуры упаковывает в себя
'''     все ключевые и промежуточные идентификаторы.
''' </summary>
Public Structure LongMgrProcID
    Friend ManProcID As Guid
    Friend ManagerID As Guid
    Friend ProcedureID As Guid
    Friend DeptorID As Guid

    ''' <summary>
    '''     Создает новых длинных идентификатор из четырех
    '''     необходимых промежуточных идентификаторов.
    ''' </summary>
    ''' <param name="ManProcID">Идентификатор пачки пзу-шек</param>
    ''' <param name="ProcedureID">Идентификатор процедуры</param>
    ''' <param name="DeptorID">Идентификатор должника</param>
    ''' <returns>Новый экземпляр длинного идентификатора процедуры.</returns>
    Public Shared Function Create(ByVal ManProcID As Guid, ByVal ManagerID As Guid, _
                                  ByVal ProcedureID As Guid, ByVal DeptorID As Guid) As LongMgrProcID
        ' Each field is set from the argument of the same name. All four arguments are Guids,
        ' so a call that swaps two of them still compiles.
        Dim result As New LongMgrProcID
        result.ManProcID = ManProcID
        result.ManagerID = ManagerID
        result.ProcedureID = ProcedureID
        result.DeptorID = DeptorID
        Return result
    End Function
End Structure

#End Region

''' <summary>
'''     Потокобезопасный класс-обобщение методов создания различных
'''     нод XML-документов, которые используются при формировании
'''     XML-представления объектов домена из DataSet-ов.
''' </summary>
''' <remarks>
'''    <list type="bullet">
'''       <listheader>
'''          <term>История изменений</term>
'''          <description>Change log</description>
'''       </listheader>
'''       <item>
'''          <term>08.10.2009</term>
'''          <description>
'''             Добавил эскейпинг узлов при генерации NewParamNode и NewParamCDataNode.
'''          </description>
'''       </item>
'''       <item>
'''          <term>07.10.2009</term>
'''          <description>
'''             Добавил обработку ошибок при вставке узлов и расставил идентифицирующие точки ведения.
'''          </description>
'''       </item>
'''    </list>
''' </remarks>
Public Module XmlUtils

    ' Точка вывода сообщений и отладки
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(XmlUtils))

#Region "Методы класса"

#Region "Методы AppendTextNode - добавляют к элементу element новый текстовый узел XML-документа xmldom"

    ''' <summary>
    '''     Добавляет к элементу element новый текстовый узел XML-документа xmldom,
    '''     с указанным именем и значением. Если передано ValueIsXML, то в качестве значения будет использовать innerXML. Используется в шаблонах отчетов.
    ''' </summary>
    ''' <param name="xmldom">XML-документ, в котором будет создаваться новый узел</param>
    ''' <param name="element">Элемент XML-документа, к которому добавляется новый узел</param>
    ''' <param name="name">Имя добавляемого узла</param>
    ''' <param name="value">Значение добавляемого узла</param>
    ''' <remarks>
    '''    <list type="bullet">
    '''       <listheader>
    '''          <term>История изменений</term>
    '''          <description>Change log</description>
    '''       </listheader>
    '''       <item>
    '''          <term>09.12.2013</term>
    '''          <description>
    '''             Сделал опциональным аргумент ValueIsXML.
    '''          </description>
    '''       </item>
    '''    </list>
    ''' </remarks>
    Public Sub AppendTextNode(ByVal xmldom As XmlDocument, ByVal element As XmlElement, _
                              ByVal name As String, ByVal value As String, Optional ByVal ValueIsXML As System.Boolean = False)
        ' CreateElement throws XmlException if name is not a valid XML name. Unlike the
        ' NewParam* methods, dots are kept in the element name here.
        Dim added As XmlElement = xmldom.CreateElement(name)
        ' With ValueIsXML the value is parsed as a markup fragment. Malformed markup throws
        ' before AppendChild, so element is left unchanged.
        If ValueIsXML Then
            added.InnerXml = value
        Else
            ' InnerText escapes "<" and "&", so the value appears literally as text.
            added.InnerText = value
        End If
        ' The element must belong to xmldom, because a node created by another document cannot
        ' be appended.
        element.AppendChild(added)
    End Sub


#End Region

#End Region

#Region "Методы вставки в XML-документ новых узлов"

    ''' <summary>
    '''     Вставляет в заданный XML-документ новый элемент с заданным именем и значением.
    '''     Все точки "." будут заменены на "_dot_".
    ''' </summary>
    ''' <param name="xmldom">Указатель на XML-документ, в который будет вставлен новый узел.</param>
    ''' <param name="name">Имя нового узла. Все точки "." будут заменены на "_dot_".</param>
    ''' <param name="value">Текстовое значение нового узла.</param>
    ''' <remarks>
    '''    <list type="bullet">
    '''       <listheader>
    '''          <term>История изменений</term>
    '''          <description>Change log</description>
    '''       </listheader>
    '''       <item>
    '''          <term>19.06.2014</term>
    '''          <description>
    '''             Убрал преобразование "&" в "&amp;" при вставке, т.к. в новых версиях .NET
    '''             уже и так корректно все переводится.
    '''          </description>
    '''       </item>
    '''       <item>
    '''          <term>29.01.2013</term>
    '''          <description>
    '''             Добавил преобразование "&" в "&amp;" при вставке. Да, так нельзя, но VB.NET
    '''             почему-то мирится с этим (так было и в прошлой реализации на асп.н);
    '''             видимо, происходит "магическое" преобразование.
    '''          </description>
    '''       </item>
    '''    </list>
    ''' </remarks>
    Friend Function NewParamNode(ByRef xmldom As XmlDocument, ByVal name As String, ByVal value As String) As XmlNode
        ' Dots become "_dot_" only in the element name, and the "name" attribute keeps the
        ' original. For example, "debtor.name" gives <debtor_dot_name name="debtor.name">. The
        ' node is returned unattached, and the caller appends it.
        Dim result As XmlElement = xmldom.CreateElement(name.Replace(".", "_dot_"))
        result.Attributes.Append(xmldom.CreateAttribute("name"))
        result.Attributes("name").InnerText = name
        ' There is no catch here. A value that is not well-formed markup throws to the caller,
        ' while the other parsing overloads substitute an error text.
        result.InnerXml = value
        Return result
    End Function

    ''' <summary>
    '''     A new param element of the document, named as NewParamNode names it, holding the value
    '''     as plain text (a value with markup characters is kept as it is, not parsed).
    ''' </summary>
    Friend Function GetElementWithTextNode(ByVal xmldom As XmlDocument, ByVal name As String, ByVal value As String) As XmlNode
        Dim result As XmlElement = xmldom.CreateElement(name.Replace(".", "_dot_"))
        result.Attributes.Append(xmldom.CreateAttribute("name"))
        result.Attributes("name").InnerText = name
        result.InnerText = value
        Return result
    End Function

    ''' <summary>
    '''     Вставляет в заданный XML-документ новый элемент с заданным именем и значением,
    '''     заключаемым в секцию <![CDATA[...]]>.
    '''     Все точки "." будут заменены на "_dot_".
    ''' </summary>
    ''' <param name="xmldom">Указатель на XML-документ, в который будет вставлен новый узел.</param>
    ''' <param name="name">Имя нового узла. Все точки "." будут заменены на "_dot_".</param>
    ''' <param name="value">Текстовое значение нового узла. Заключается в секцию <![CDATA[...]]>.</param>
    ''' <remarks></remarks>
    Friend Function NewParamCDataNode(ByRef xmldom As XmlDocument, ByVal name As String, ByVal value As String) As XmlNode
        Dim result As XmlElement = xmldom.CreateElement(name.Replace(".", "_dot_"))
        result.Attributes.Append(xmldom.CreateAttribute("name"))
        result.Attributes("name").InnerText = name
        ' A CDATA section ends at the first "]]>", so that sequence is split by a space:
        ' "a]]>b" is stored as "a]] >b".
        result.AppendChild(xmldom.CreateCDataSection(value.Replace("]]>", "]] >")))
        Return result
    End Function

    ''' <summary>
    '''     Вставляет в заданный XML-документ новый элемент с заданным именем и значением.
    '''     Все точки "." будут заменены на "_dot_".
    ''' </summary>
    ''' <param name="xmldom">Указатель на XML-документ, в который будет вставлен новый узел.</param>
    ''' <param name="param">Строка данных <see cref="InternalDS.PropsRow">параметра</see> отчета.</param>
    ''' <returns>Новый узел, подготовленный к вставке в XML-документ.</returns>
    ''' <remarks></remarks>
    Friend Function NewParamNode(ByRef xmldom As XmlDocument, ByVal param As OBVEVO.Data.InternalDS.PropsRow) As XmlNode
        ' The element name joins datasource and dataname with a dot, and the dot is then
        ' replaced as in the string overloads.
        Dim nodename As String = param.datasource & "." & param.dataname
        Dim result As XmlNode = xmldom.CreateElement(nodename.Replace(".", "_dot_"))
        result.Attributes.Append(xmldom.CreateAttribute("name"))
        result.Attributes("name").InnerText = param.datasource & "." & param.dataname
        If param.cdata Then
            ' With cdata set, the value is not parsed at all; only "]]>" is split.
            result.AppendChild(xmldom.CreateCDataSection(param.value.Replace("]]>", "]] >")))
        Else
            Try
                ' Malformed markup is replaced by a fixed error text, so one bad parameter
                ' does not stop building the document. The exception, param_id and raw value
                ' go to the log.
                result.InnerXml = param.value
            Catch ex As Exception
                result.InnerXml = "ПРИ ПОДСТАНОВКЕ ПАРАМЕТРА ПРОИЗОШЛА ОШИБКА!"
                log.Error("Error while retreiving NewParamNode(XmlDocument, As InternalDS.PropsRow)", ex)
                log.ErrorFormat("Parametr: {0}. Problem parameter value is ""{1}"".", param.param_id, param.value)
            End Try

        End If
        Return result
    End Function

    ''' <summary>
    '''     Вставляет в заданный XML-документ новый элемент с заданным именем и значением.
    '''     Все точки "." будут заменены на "_dot_".
    ''' </summary>
    ''' <param name="xmldom">Указатель на XML-документ, в который будет вставлен новый узел.</param>
    ''' <param name="param">Строка данных <see cref="InternalDS.PropsRow">параметра</see> отчета.</param>
    ''' <returns>Новый узел, подготовленный к вставке в XML-документ.</returns>
    ''' <remarks></remarks>
    Friend Function NewParamNodeXML(ByRef xmldom As XmlDocument, ByVal param As OBVEVO.Data.InternalDS.PropsRow) As XmlNode
        Dim nodename As String = param.datasource & "." & param.dataname
        Dim result As XmlNode = xmldom.CreateElement(nodename.Replace(".", "_dot_"))
        result.Attributes.Append(xmldom.CreateAttribute("name"))
        result.Attributes("name").InnerText = param.datasource & "." & param.dataname

        ' This starts empty, so the log in the catch shows an empty corrected value when the
        ' failure came before it was assigned.
        Dim correctedvalue As String = String.Empty
        Try
            ' Values containing "<link" anywhere, and the parameter named "newlogo", are kept
            ' unparsed in CDATA.
            If param.value.IndexOf("<link") <> -1 OrElse param.dataname = "newlogo" Then
                result.AppendChild(xmldom.CreateCDataSection(param.value.Replace("]]>", "]] >")))
            Else
                'Если заначение не является таблицей, картиной или иным узлом, но является xml, то эскейпим xml 
                If param.value.IndexOf("<td") = -1 And param.value.IndexOf("<img") = -1 _
                  And Not IsStringXML(param.value) Then
                    ' Only CR LF pairs become <br/>; a lone LF stays a plain line break. For
                    ' example, "a<b" & vbNewLine & "c" gives "a&lt;b<br/>c".
                    correctedvalue = XmlUtils.EscapeTags(param.value).Replace(vbNewLine, "<br/>")
                Else
                    correctedvalue = param.value
                End If

                ' Values containing "<td" or "<img", or whole documents, go in as markup
                ' unchanged. If they do not parse as content, the catch below substitutes the
                ' error text.
                result.InnerXml = correctedvalue
            End If
        Catch ex As Exception
            result.InnerXml = "ПРИ ПОДСТАНОВКЕ ПАРАМЕТРА ПРОИЗОШЛА ОШИБКА!"
            log.Error("Error while retreiving NewParamNodeXML", ex)
            log.ErrorFormat("Parametr: {0}. Problem parameter value is ""{1}"". Corrected value is ""{2}"".", param.param_id, param.value, correctedvalue)
        End Try
        Return result
    End Function

    ''' <summary>
    '''     Вставляет в заданный XML-документ новый элемент с заданным именем и
    '''     значением, заключаемым в секцию <![CDATA[...]]>.
    '''     Все точки "." будут заменены на "_dot_".
    ''' </summary>
    ''' <param name="xmldom">Указатель на XML-документ, в который будет вставлен новый узел.</param>
    ''' <param name="name">Имя нового узла. Все точки "." будут заменены на "_dot_".</param>
    ''' <param name="value">Текстовое значение нового узла. Заключается в секцию <![CDATA[...]]>.</param>
    ''' <returns>Новый узел, подготовленный к вставке в XML-документ.</returns>
    ''' <remarks></remarks>
    Friend Function NewCDataNode(ByRef xmldom As XmlDocument, _
                                 ByVal name As String, ByVal value As String) As XmlNode
        Dim result As XmlElement = xmldom.CreateElement(name.Replace(".", "_dot_"))
        result.Attributes.Append(xmldom.CreateAttribute("name"))
        result.Attributes("name").InnerText = name
        ' The "]]>" sequence is split by a space here as well.
        result.AppendChild(xmldom.CreateCDataSection(value.Replace("]]>", "]] >")))
        Return result
    End Function

    ''' <summary>
    '''     Вставляет в заданный XML-документ новый элемент с заданным именем и значением.
    '''     Все точки "." будут заменены на "_dot_". Если cdata=True, то значение вставляется в секцию CDATA.
    ''' </summary>
    ''' <param name="xmldom">Указатель на XML-документ, в который будет вставлен новый узел.</param>
    ''' <param name="name">Имя нового узла. Все точки "." будут заменены на "_dot_".</param>
    ''' <param name="value">Текстовое значение нового узла. Заключается в секцию <![CDATA[...]]>.</param>
    ''' <returns>Новый узел, подготовленный к вставке в XML-документ.</returns>
    ''' <remarks></remarks>
    Friend Function NewParamNode(ByRef xmldom As XmlDocument, ByVal name As String, _
                                 ByVal value As String, ByVal cdata As Boolean) As XmlNode
        Dim result As XmlNode = xmldom.CreateElement(name.Replace(".", "_dot_"))
        result.Attributes.Append(xmldom.CreateAttribute("name"))
        result.Attributes("name").InnerText = name
        If cdata Then
            result.AppendChild(xmldom.CreateCDataSection(value.Replace("]]>", "]] >")))
        Else
            Try
                ' On failure the node gets the error text, and the name and value are logged.
                result.InnerXml = value
            Catch ex As Exception
                result.InnerXml = "ПРИ ПОДСТАНОВКЕ ПАРАМЕТРА ПРОИЗОШЛА ОШИБКА!"
                log.Error("Error while retreiving NewParamNode(XmlDocument, String, String, Boolean)", ex)
                log.ErrorFormat("Problem parameter: {0}. Problem parameter is ""{1}"".", name, value)
            End Try
        End If
        Return result
    End Function

#End Region

#Region "Ghost Function"

    ''' <summary>
    ''' Escapes one character at a time, so each "&amp;" in the input becomes "&amp;amp;" once,
    ''' and the entities written here are never escaped again. Quotes are left unchanged, so the
    ''' result is meant for element text, not attribute values.
    ''' </summary>
    Friend Function EscapeTags(ByVal str As String) As String
        Dim builder As New Text.StringBuilder

        For i As Integer = 0 To str.Length - 1
            Dim ch As Char = str.Chars(i)

            If ch = "&" Then
                builder.Append("&amp;")
            ElseIf ch = "<" Then
                builder.Append("&lt;")
            ElseIf ch = ">" Then
                builder.Append("&gt;")
            ElseIf ch = "{" Then
                ' Braces are written as character references. Once parsed they read as "{" and
                ' "}" again, but the returned string itself holds no literal brace.
                builder.Append("&#123;")
            ElseIf ch = "}" Then
                builder.Append("&#125;")
            Else
                'если символ не управляющий 
                'для читабельности обязательно добавляем пробельные символы
                If Not Char.IsControl(ch) Or (Char.IsWhiteSpace(ch) AndAlso XmlConvert.IsXmlChar(ch)) Then
                    builder.Append(ch)
                End If
            End If
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Returns True only if the whole string loads as a document with a single root element.
    ''' Plain text, an empty string or a multi-root fragment give False. Only XmlException is
    ''' caught.
    ''' </summary>
    Friend Function IsStringXML(ByVal str As String) As Boolean
        Dim doc As XmlDocument

        doc = New XmlDocument
        Try
            doc.LoadXml(str)
        Catch xex As XmlException
            Return False
        End Try

        Return True
    End Function

#End Region

End Module
