Imports System.Text
Imports System.Xml
Imports OBVEVO.Data
Imports OBVEVO.Common

Namespace OBVEVO.Interop.Controllers

    Public Class ExportImportProcedureController

#Region " Константы "

        '''<summary>Файл секции "Версия АМА"</summary>
        Public Const XML_AMA_VERSION             As String = "AMAVersion"

        '''<summary>Файл секции "Текущая заявка"</summary>
        Public Const XML_CREDITOR_CUR_REGISTRY   As String = "CreditorCurRegistry"

        '''<summary>Файл секции "ФИО склонения"</summary>
        Public Const XML_NAME_DECLENSION   As String = "NameDeclension"

#Region " Файлы XML секций "

        '''<summary>Файл секции "Команда ведения"</summary>
        Public Const XML_SECTION_MANAGER_PROCEDURE_TEAMS As String = "ManagerProcedureTeams"

        '''<summary>Файл секции "Работники"</summary>
        Public Const XML_SECTION_WORKERS As String = "Workers"

        '''<summary>Файл секции "Счета и реквизиты"</summary>
        Public Const XML_SECTION_DEBTOR_ACCOUNTS As String = "DebtorAccounts"

        '''<summary>Файл секции "Контакты"</summary>
        Public Const XML_SECTION_CONTACTS As String = "Contacts"

        '''<summary>Файл секции "Мероприятия"</summary>
        Public Const XML_SECTION_COMMITMENTS As String = "Commitments"

        '''<summary>Файл секции "Возражения"</summary>
        Public Const XML_SECTION_SUGGESTIONS As String = "Suggestions"

        '''<summary>Файл секции "Внешние суммы"</summary>
        Public Const XML_SECTION_ACCOUNT_CATEGORIES As String = "AccountCategories"

        '''<summary>Файл секции "Внешние суммы"</summary>
        Public Const XML_SECTION_ITEM_CLAIM_LINK As String = "ItemClaimLink"

        '''<summary>Файл секции "Требования по передаче имущества"</summary>
        Public Const XML_SECTION_EFRSB_DEMANDS As String = "EfrsbDemands"

        '''<summary>Файл секции "Конкурсная масса"</summary>
        Public Const XML_SECTION_BANKRUPTCY_ESTATE As String = "BankruptcyEstate"

        '''<summary>Файл секции "Диалоги"</summary>
        Public Const XML_SECTION_ITEM_GROUPS As String = "ItemGroups"

        '''<summary>Файл секции "Переписка"</summary>
        Public Const XML_SECTION_ITEMS As String = "Items"

        '''<summary>Файл секции "Должники"</summary>
        Public Const XML_SECTION_DEBTOR_DEBTS As String = "DebtorDebts"

        '''<summary>Файл секции "Денежные средства"</summary>
        Public Const XML_SECTION_MONETARY_TRANSACTIONS As String = "MonetaryTransactions"

        '''<summary>Файл секции "Счета"</summary>
        Public Const XML_SECTION_ACCOUNTS As String = "Accounts"

        '''<summary>Файл секции "Банковская выписка"</summary>
        Public Const XML_SECTION_ACCOUNT_TRANSACTIONS As String = "AccountTransactions"

        '''<summary>Файл секции "Почта"</summary>
        Public Const XML_SECTION_MAILS As String = "Mails"

        '''<summary>Файл секции "Входящая почта"</summary>
        Public Const XML_SECTION_MAILINS As String = "MailIns"

        '''<summary>Файл секции "Исходящая почта"</summary>
        Public Const XML_SECTION_MAILOUTS As String = "MailOuts"

        '''<summary>Файл секции "Другое"</summary>
        Public Const XML_SECTION_MAILOTHERS As String = "MailOthers"

        '''<summary>Файл секции "Реестры"</summary>
        Public Const XML_SECTION_MAILREGISTRIES As String = "MailRegistries"

        '''<summary>Файл секции "Семейное положение"</summary>
        Public Const XML_SECTION_DEBTORFAMILY As String = "DebtorFamilyRows"

        '''<summary>Файл секции "Выписки по счетам"</summary>
        Public Const XML_SECTION_ACAP_STATEMENT As String = "ACAP_Statements"


#End Region

#End Region

#Region " Глобальные переменные "

        '''<summary>Объект логирования</summary> 
        Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ExportImportProcedureController))

        Private Shared _defaultGroupList As IEnumerable(Of String)

#End Region

#Region " Всосомогательные методы "

        Public Shared ReadOnly Property GetDefaultGroupList As IEnumerable(Of String)
            Get
                ' The list is built on first read, and later reads return the same instance.
                If _defaultGroupList Is Nothing Then FillListSection()
                Return _defaultGroupList
            End Get
        End Property

        Private Shared Sub FillListSection()
            ' The version, current-claim and declension names are not part of this list.
            _defaultGroupList = New List(Of String)() From
                {
                    XML_SECTION_MANAGER_PROCEDURE_TEAMS,
                    XML_SECTION_WORKERS,
                    XML_SECTION_DEBTOR_ACCOUNTS,
                    XML_SECTION_CONTACTS,
                    XML_SECTION_COMMITMENTS,
                    XML_SECTION_SUGGESTIONS,
                    XML_SECTION_ACCOUNT_CATEGORIES,
                    XML_SECTION_ITEM_CLAIM_LINK,
                    XML_SECTION_EFRSB_DEMANDS,
                    XML_SECTION_BANKRUPTCY_ESTATE,
                    XML_SECTION_ITEM_GROUPS,
                    XML_SECTION_ITEMS,
                    XML_SECTION_DEBTOR_DEBTS,
                    XML_SECTION_MONETARY_TRANSACTIONS,
                    XML_SECTION_ACCOUNTS,
                    XML_SECTION_ACCOUNT_TRANSACTIONS,
                    XML_SECTION_MAILS,
                    XML_SECTION_MAILINS,
                    XML_SECTION_MAILOUTS,
                    XML_SECTION_MAILOTHERS,
                    XML_SECTION_MAILREGISTRIES,
                    XML_SECTION_DEBTORFAMILY,
                    XML_SECTION_ACAP_STATEMENT
                }
        End Sub

#Region "Проверка версий"

        ''' <summary>
        ''' Проверка версии АМА для обратной совместимости
        ''' </summary>
        ''' <param name="previewVersion">Предыдущая версия, в которой возникли изменения влияющие на импорт/экспорт</param>
        ''' <param name="versionStr">Версия в файле</param>
        Public Shared Function CheckVersionPreview(previewVersion As Version, versionStr As String) As Boolean
            Dim amaVersion = New AMAVersion(versionStr).Version
            Return CheckVersionPreview(previewVersion, amaVersion)
        End Function

        ''' <summary>
        ''' Проверка версии АМА
        ''' </summary>
        Public Shared Function CheckVersionCurrent(curVersionStr As String, versionStr As String) As Boolean
            Return CheckVersionCurrent(New AMAVersion(curVersionStr), New AMAVersion(versionStr))
        End Function

        ''' <summary>
        ''' Проверка версии для обратной совместимости
        ''' </summary>
        ''' <param name="previewVersion">Предыдущая версия, в которой возникли изменения влияющие на импорт/экспорт</param>
        Public Shared Function CheckVersionPreview(previewVersion As Version, versionInXml As Version) As Boolean
            ' True when the file was written by the version that introduced the change or a later
            ' one. Example: with the change in 3.2, a file from 3.5 gives True and a file from 3.1
            ' gives False.
            Return previewVersion <= versionInXml
        End Function

        ''' <summary>
        ''' Проверка версии
        ''' </summary>
        ''' <param name="curVersion">Текущая версия АМА</param>
        ''' <param name="version">Версия в XML файле</param>
        Public Shared Function CheckVersionCurrent(curVersion As AMAVersion, version As AMAVersion) As Boolean
            ' True when the running app is the same as or newer than the file, so a file from a
            ' newer version fails.
            Return curVersion.Version >= version.Version
        End Function

        ''' <summary>
        ''' Проверка версий на равенство
        ''' </summary>
        Public Shared Function CheckVersionAreEqual(curVersionStr As String, versionStr As String) As Boolean
            Return CheckVersionAreEqual(New AMAVersion(curVersionStr), New AMAVersion(versionStr))
        End Function

        ''' <summary>
        ''' Проверка версий на равенство
        ''' </summary>
        ''' <param name="curVersion">Текущая версия АМА</param>
        ''' <param name="version">Версия в XML файле</param>
        Public Shared Function CheckVersionAreEqual(curVersion As AMAVersion, version As AMAVersion) As Boolean
            ' Only an exact match passes; a file from an older version fails here even though
            ' CheckVersionCurrent accepts it.
            Return curVersion.Version = version.Version
        End Function

#End Region

        ''' <summary> Запись набора настроек для экспорта в файл </summary>
        ''' <param name="checkNote">примечание процедуры</param>
        ''' <param name="checkCurrentRequest">Текущие требования</param>
        ''' <param name="checkRegistryCreditor">Реестр требований кредиторов</param>
        ''' <param name="checkFinAnaliz">Финансовый анализ</param>
        ''' <param name="checkMassa">Движение  конкурсной массы</param>
        ''' <param name="checkIncome">Банковская выписка</param>
        ''' <param name="checkMail">Почта и Документооборот</param>
        Public Shared Function GetExportProcedureSetting(checkNote As Boolean,
                                                         checkCurrentRequest As Boolean,
                                                         checkRegistryCreditor As Boolean,
                                                         checkFinAnaliz As Boolean,
                                                         checkMassa As Boolean,
                                                         checkIncome As Boolean,
                                                         checkMail As Boolean) As ExportProcedureSetting
            Return New ExportProcedureSetting() _
                    With {
                        .ExportNotes = checkNote,
                        .ExportCurrentCreditorRegistry = checkCurrentRequest,
                        .ExportCreditorRegistry = checkRegistryCreditor,
                        .ExportFinanaliz = checkFinAnaliz,
                        .ExportMassa = checkMassa,
                        .ExportAccountTransaction = checkIncome,
                        .ExporMail = checkMail
                    }
        End Function

        ''' <summary> Запись набора настроек для импорта из файла </summary>
        ''' <param name="checkProperties">свойство контакта</param>
        ''' <param name="checkNote">примечание процедуры</param>
        ''' <param name="checkCurrentRequest">Текущие требования</param>
        ''' <param name="checkRegistryCreditor">Реестр требований кредиторов</param>
        ''' <param name="checkFinAnaliz">Финансовый анализ</param>
        ''' <param name="checkMassa">Движение  конкурсной массы</param>
        ''' <param name="checkIncome">Банковская выписка</param>
        ''' <param name="checkMail">Почта и Документооборот</param>
        Public Shared Function GetImportProcedureSetting(checkProperties As Boolean,
                                                         checkNote As Boolean,
                                                         checkCurrentRequest As Boolean,
                                                         checkRegistryCreditor As Boolean,
                                                         checkFinAnaliz As Boolean,
                                                         checkMassa As Boolean,
                                                         checkIncome As Boolean,
                                                         checkMail As Boolean) As ImportProcedureSetting
            Return New ImportProcedureSetting() _
                    With {
                        .ImportContactProperties = checkProperties,
                        .ImportNotes = checkNote,
                        .ImportCurrentCreditorRegistry = checkCurrentRequest,
                        .ImportCreditorRegistry = checkRegistryCreditor,
                        .ImportFinanaliz = checkFinAnaliz,
                        .ImportMassa = checkMassa,
                        .ImportAccountTransaction = checkIncome,
                        .ImportMail = checkMail
                    }
        End Function

#Region " Запись строки таблицы в XML "

        ''' <summary>
        ''' Запись данных в XML документ
        ''' </summary>
        ''' <param name="writer">XML писатель</param>
        ''' <param name="columns">Колекция колонок в строке</param>
        ''' <param name="row">Строка с данными для заполнения</param>
        Public Shared Sub WriteDataInXML(writer As XmlWriter, columns As DataColumnCollection, row As DataRow)
            For Each column As DataColumn In columns
                If column IsNot Nothing Then
                    Dim ColumnName As String = column.ColumnName
                    ' Если значение не пустая строка то открываем тег и вставляем в него значение
                    If Not String.IsNullOrEmpty(row(ColumnName).ToString) Then
                        If column.DataType = GetType(String) Then
                            Dim value As String = row(ColumnName).ToString()
                            ' Only string columns are checked. The probe writer uses the same
                            ' settings, so characters those settings reject are stripped here
                            ' instead of making WriteElementString throw.
                            If Not CanWriteString(value, writer.Settings) Then value = RemoveControlCharacters(value)
                            writer.WriteElementString(ColumnName, value)
                        Else
                            writer.WriteElementString(ColumnName, row(ColumnName).ToString())
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Запись данных в XML документ
        ''' </summary>
        ''' <param name="writer">XML писатель</param>
        ''' <param name="columns">Колекция колонок в строке</param>
        ''' <param name="row">Строка с данными для заполнения</param>
        ''' <param name="elementName">Название записи</param>
        Public Shared Sub WriteRowDataInXML(writer As XmlWriter, columns As DataColumnCollection, row As DataRow, elementName As String)
            writer.WriteStartElement(elementName)
            WriteDataInXML(writer, columns, row)
            writer.WriteEndElement()
            ' Flushing per row pushes each row to the underlying output before the next one is
            ' written.
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Запись данных в XML документ
        ''' </summary>
        ''' <param name="writer">XML писатель</param>
        ''' <param name="table">Таблица</param>
        Public Shared Sub WriteTableDataInXML(writer As XmlWriter, table As DataTable)
            For Each row As DataRow In table.Rows
                ' Each row becomes an element named after the table, with one child per non-empty
                ' column. An empty table writes nothing.
                Dim elementName = table.TableName
                WriteRowDataInXML(writer, table.Columns, row, elementName)
            Next
        End Sub

#End Region

#Region " Чтение из XML файла "

        ''' <summary> 
        ''' Заполнение значения в строке, в зависимости от типа
        ''' </summary>
        ''' <param name="reader">XML читатель</param>
        ''' <param name="tableColumn">Колонка таблицы с типом данных для конвертации</param>
        ''' <param name="row">Строка таблицы для записи значения</param>
        Private Shared Sub TryFillDataValueInRow(reader As XmlReader, tableColumn As DataColumn, row As DataRow)
            Dim dataType As Type = tableColumn.DataType
            Select Case dataType
                Case GetType(Date)
                    ' CDate, CDbl and CDec parse with the current culture, as ToString does on
                    ' export. A file written under another culture's date or decimal format may
                    ' fail to convert here.
                    row.Item(tableColumn.ColumnName) = CDate(reader.Value)
                Case GetType(Double)
                    row.Item(tableColumn.ColumnName) = CDbl(reader.Value)
                Case GetType(Decimal)
                    row.Item(tableColumn.ColumnName) = CDec(reader.Value)
                Case Else
                    ' Other types, including Boolean and Guid, are passed as text and left to the
                    ' column's own conversion. Conversion errors propagate to the caller.
                    row.Item(tableColumn.ColumnName) = reader.Value
            End Select
        End Sub

        ''' <summary> 
        ''' Проверка заполнения значения в строке, в зависимости от типа
        ''' </summary>
        ''' <param name="reader">XML читатель</param>
        ''' <param name="tableColumn">Колонка таблицы с типом данных для конвертации</param>
        ''' <param name="row">Строка таблицы для записи значения</param>
        Private Shared Function CheckFillDataInRow(reader As XmlReader, tableColumn As DataColumn, row As DataRow) As Boolean
            Try
                TryFillDataValueInRow(reader, tableColumn, row)
                Return True
            Catch ex As Exception
                ' Any fill error is swallowed and is logged only when WriteOptimizationLog is on.
                ' False tells the caller to try the old format.
                If Settings.Instance.WriteOptimizationLog Then _
                    log.Error("Произошла ошибка при попытке заполнить данные в импорте процедуры", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Поиск и замена управляющих символов
        ''' </summary>
        ''' <param name="text">текст</param>
        Friend Shared Function RemoveControlCharacters(text As String) As String
            Dim result = New StringBuilder()
            For Each c In text
                ' Control characters that count as whitespace and that XML can hold, such as tab, LF
                ' and CR, are kept.
                ' Example: "a" & Chr(1) & "b" & vbTab & "c" becomes "ab" & vbTab & "c".
                If Not Char.IsControl(c) OrElse (Char.IsWhiteSpace(c) AndAlso XmlConvert.IsXmlChar(c)) Then
                    result.Append(c)
                End If
            Next
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Проверка на наличие управляющих символов
        ''' </summary>
        ''' <param name="text">текст</param>
        Friend Shared Function CanWriteString(text As String, settings As XmlWriterSettings) As Boolean
            Try
                ' Если при записи в поток будет ошибка, то данные содержат грязные символы,
                ' которые находятся в Unicode диапазоне '\u0000'...'\u001F', за исключением '\u0009', '\u000A', '\u000D'
                XmlWriter.Create(New StringBuilder(), settings).WriteElementString("check", text)
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary> 
        ''' Проверка версии АМА из файла
        ''' </summary>
        Public Shared Function GetAMAVersionFromFile(fileName As String) As String
            ' Fragment conformance accepts files with several top-level elements.
            Dim settings = New XmlReaderSettings() With {.ConformanceLevel = ConformanceLevel.Fragment}
            Using reader = XmlReader.Create(fileName, settings)
                While reader.Read()
                    If reader.IsStartElement(XML_AMA_VERSION) Then
                        ' The version is carried in the namespace URI of the AMAVersion element,
                        ' not in its text. The first such element wins; a file without one yields
                        ' an empty string after being read to the end.
                        Return reader.NamespaceURI
                    End If
                End While
            End Using
            Return String.Empty
        End Function

        ''' <summary> 
        ''' Проверка корректности файла для импорта
        ''' </summary>
        Public Shared Function CheckFileCorrectForImport(fileName As String) As Boolean
            Dim settings = New XmlReaderSettings() With {.ConformanceLevel = ConformanceLevel.Fragment}
            Using reader = XmlReader.Create(fileName, settings)
                While reader.Read()
                    ' Only the presence of an AMAVersion element is checked, and reading stops at
                    ' the first one. Malformed XML before it throws XmlException.
                    If reader.IsStartElement(XML_AMA_VERSION) Then Return True
                End While
            End Using
            Return False
        End Function

        ''' <summary> 
        ''' Заполнение строки данными из XML
        ''' </summary>
        ''' <param name="reader">XML читатель</param>
        ''' <param name="columns">Колекция колонок в строке</param>
        ''' <param name="row">Строка с данными для заполнения</param>
        Public Shared Sub FillDataInRow(reader As XmlReader, columns As DataColumnCollection, row As DataRow)
            Dim listColumns = columns.Cast(Of DataColumn)().ToList()
            ' IsStartElement moves past whitespace and comments first. The loop ends at the first
            ' node that is not an element, normally the row's closing tag, and leaves the reader
            ' there.
            While reader.Read() AndAlso reader.IsStartElement()
                If Not reader.IsEmptyElement Then
                    Dim FoundColumn = listColumns.FirstOrDefault(Function(c) c.ColumnName = reader.Name)
                    If FoundColumn IsNot Nothing Then
                        If reader.Read() AndAlso reader.HasValue Then TryFillDataValueInRow(reader, FoundColumn, row)
                        ' Removing the matched column stops a repeated element name from matching
                        ' again, so the first occurrence wins and later ones are skipped.
                        listColumns.Remove(FoundColumn)
                    End If
                    ' After a matched value the reader sits on the text node, and Skip moves to
                    ' the closing tag. An unmatched element is read through to its closing tag,
                    ' together with all its children.
                    If FoundColumn IsNot Nothing Then reader.Skip() Else reader.ReadSubtree().Close()
                End If
            End While
        End Sub

        ''' <summary> 
        ''' Заполнение строки Ведения данными из XML
        ''' </summary>
        ''' <param name="reader">XML читатель</param>
        ''' <param name="manProcDS">Набор данных ведения</param>
        ''' <param name="row">Строка с данными для заполнения</param>
        ''' <remarks>
        ''' Используется для прохождения обратнойсовместимости при экспорт-импорте.
        ''' </remarks>
        Public Shared Sub FillDataInManagerProcedureRow(reader As XmlReader, manProcDS As ManagerProcedureDS, row As ManagerProcedureDS.ManagerProcedureRow)
            ' This is fetched once per call for the comparison in the appoint and deceased
            ' branches.
            Dim newProcedureId As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
            Dim listColumns = manProcDS.ManagerProcedure.Columns.Cast(Of DataColumn)().ToList()
            While reader.Read() AndAlso reader.IsStartElement()
                If Not reader.IsEmptyElement Then
                    Dim FoundColumn = listColumns.FirstOrDefault(Function(c) c.ColumnName = reader.Name)
                    If FoundColumn IsNot Nothing Then
                        Select Case FoundColumn.ColumnName
                            Case manProcDS.ManagerProcedure.beginFoundationColumn.ColumnName
                                ' A value that fills the column directly is kept. Otherwise it is
                                ' read as an old boolean, with true giving Yes and false giving
                                ' Unknown.
                                If reader.Read() AndAlso reader.HasValue AndAlso Not CheckFillDataInRow(reader, FoundColumn, row) Then
                                    Dim val = CBool(reader.Value)
                                    row(FoundColumn.ColumnName) = If(val, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention)
                                End If
                            Case manProcDS.ManagerProcedure.appointFoundationColumn.ColumnName,
                                 manProcDS.ManagerProcedure.deceased_foundationColumn.ColumnName
                                ' Old files store this flag as a boolean with the opposite
                                ' meaning. False becomes Yes, and true becomes No, or Unknown for
                                ' the new-procedure row. The boolean reading runs only after the
                                ' typed fill has failed, and CBool throws on text that is neither
                                ' form.
                                If reader.Read() AndAlso reader.HasValue AndAlso Not CheckFillDataInRow(reader, FoundColumn, row) Then
                                    Dim val = CBool(reader.Value)
                                    If val Then
                                        ' This compares against the procedure_id already on the
                                        ' row, so the result depends on procedure_id coming before
                                        ' this element in the file. If it comes later, whatever
                                        ' value the row held before is used.
                                        row(FoundColumn.ColumnName) = If(row.procedure_id = newProcedureId,
                                    OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention,
                                    OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Solution)
                                    Else
                                        row(FoundColumn.ColumnName) = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition
                                    End If
                                End If

                            Case Else
                                ' Other columns are filled as in FillDataInRow, with no fallback
                                ' to the old format.
                                If reader.Read() AndAlso reader.HasValue Then TryFillDataValueInRow(reader, FoundColumn, row)

                        End Select

                        listColumns.Remove(FoundColumn)
                    End If
                    If FoundColumn IsNot Nothing Then reader.Skip() Else reader.ReadSubtree().Close()
                End If
            End While
        End Sub

#End Region

        ''' <summary>
        ''' Чтение информации о склонении ФИО из XML.
        ''' </summary>
        ''' <returns>Информация о склонении ФИО, если она найдена, иначе Nothing.</returns>
        Public Shared Function ReadAsDeclension(reader As XmlReader, ByRef declensionId As Guid) As Domain.Declension.DeclensionFIOInfo
            Dim res As Domain.Declension.DeclensionFIOInfo = Nothing

            ' Reading happens only when positioned on a NameDeclension start element. Otherwise
            ' the method returns Nothing and leaves declensionId unchanged.
            If reader.IsStartElement() AndAlso
               reader.Name = XML_NAME_DECLENSION Then

                While reader.Read() AndAlso reader.IsStartElement()
                    If Not reader.IsEmptyElement Then
                        If reader.Name = "declension_id" AndAlso
                           reader.Read() AndAlso
                           reader.HasValue Then
                            ' The TryParse result is ignored, so a value that is not a GUID does
                            ' not throw here.
                            [Guid].TryParse(reader.Value, declensionId)
                        End If

                        ' After a declension_id match the reader is on its text node, whose name
                        ' is empty. This test therefore fires only for a separate json element.
                        If reader.Name = "json" AndAlso
                           reader.Read() AndAlso
                           reader.HasValue Then
                            ' Malformed JSON throws out of this method, while a JSON null gives
                            ' Nothing.
                            res = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Domain.Declension.DeclensionFIOInfo)(reader.Value)
                        End If

                        reader.Skip()
                    End If
                End While
            End If

            Return res
        End Function


#End Region


    End Class


End Namespace
