' Imports creditor-registry data from a spreadsheet on a background thread, in three stages.
' AnalyseStructure reads every row and locates each expected table by its keyword and two header
' rows. AnalyseTables turns the table rows into in-memory datasets, and SaveData writes them
' unless safe mode is on. In creditor mode only contacts are built, from the creditor tables.
' Otherwise ProcessCreditor, ProcessClaim or ProcessClaimSpecial, ProcessPawn, and ProcessPay or
' ProcessPaySpecial run in that order for one queue and part, or for every queue and part when
' both are zero. The stages share state through fields: dicCreditor is keyed by queue, part and
' register number, and dictClaim by queue, part and claim number. Rejected rows are written to the
' WriteLog report, and progress and cancellation go through the inherited ProcArgs.
Imports log4net
Imports System.IO
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports App.CreditorImport

Imports CreditorDataSet = OBVEVO.Data.CreditorRegistryDS
Imports System.Text
Imports System.Threading

Namespace OBVEVO.Interop
	Public Class ImportCreditor
		Inherits OBVEVO.Common.CS.Sys.ThreadProc
	    ''' <summary>
	    ''' Diagnostic logger for caught exceptions; the user-facing import report goes through _log
	    ''' instead.
	    ''' </summary>
	    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(ImportCreditor))

		''' <summary>
		''' Procedure whose registry is imported; it is passed to every BO load and stamped on each
		''' new registry row.
		''' </summary>
		Private manprocId As Guid = Guid.Empty
        ''' <summary>
        ''' Queue and part of the import. Zero and zero together mean a full import, in which
        ''' AnalyseTables overwrites both fields with each queue/part pair in turn, so SelectTables,
        ''' the Process methods and their dictionary keys always read the pair currently being
        ''' processed.
        ''' </summary>
        Private queueNo As Long = -1
        Private part As Long = -1
        ''' <summary>
        ''' Creditors built by ProcessCreditor, keyed as queue_part_registerNumber (queue 3, part 1,
        ''' register number 12 gives "3_1_12"). Each value is a CreditorDataSet with one
        ''' CreditorRegistry row, which later also collects that creditor's claim and pledge rows.
        ''' </summary>
        Private dicCreditor As New Hashtable
        ''' <summary>
        ''' Maps queue_part_claimNumber to the dataset that holds that claim, so ProcessPawn,
        ''' ProcessPay and ProcessPaySpecial can find the claim a row refers to. ProcessClaim stores
        ''' the creditor's own dataset here, and ProcessClaimSpecial stores a separate dataset per
        ''' interest claim.
        ''' </summary>
        Private dictClaim As New Hashtable
        ' Список связей с предыдущими записями требований
        Private dictPrevClaim As New Dictionary(Of Guid, Guid)
        ' проверка на совпадение номера требования из реестра и штрихкода.
        Private dicExistClaimNo As New Dictionary(Of String, Guid)
        ' Queue/part pairs processed in a full import; their stored claims are replaced in SaveData.
        Private importedQueueParts As New List(Of KeyValuePair(Of Long, Long))

        ''' <summary>
        ''' Report writer whose file name is exposed by LogReportFile; Prepare replaces this
        ''' instance before any text is written.
        ''' </summary>
        Private _log As WriteLog = New WriteLog

		''' <summary>
		''' Exposes the name of the report file written by _log during the import.
		''' </summary>
		Public ReadOnly Property LogReportFile() As String
			Get
				Return _log.LogFileName
			End Get
		End Property

		Private fileName As String = String.Empty
		''' <summary>
		''' When True, SaveData only logs that saving was skipped and writes nothing, so the run
		''' produces the report alone.
		''' </summary>
		Private safeMode As Boolean = True
		''' <summary>
		''' Reader over the spreadsheet. It is opened and closed inside AnalyseStructure, so
		''' ReadLine, AnalyseRow and AnalyseTable can only work during that pass.
		''' </summary>
		Private excel As InventoryImport.Interop.ExcelReader = Nothing
		''' <summary>
		''' ImportCreditorTable objects from ImportCreditorHelper.GetTables. GetTablesForQueue and
		''' GetTablesForFullImport address them by position, so their order must match the indexes
		''' used there.
		''' </summary>
		Private tables As ArrayList = New ArrayList
		''' <summary>
		''' Every row read during AnalyseStructure, in sheet order.
		''' </summary>
		Private endRows As ArrayList = New ArrayList
		''' <summary>
		''' Contacts collected in creditor mode, both new rows and rows reused for a repeated name;
		''' SaveData passes the whole set to ContactBO.Create.
		''' </summary>
		Private dsContact As ContactDS = New ContactDS
        ''' <summary>
        ''' Creditor mode: AnalyseTables only builds contacts through FillSaveData, and SaveData
        ''' only saves those contacts.
        ''' </summary>
        Private isImportCreditor As Boolean = False
        ''' <summary>
        ''' Set in the constructor when queue and part are both zero. It selects full-import table
        ''' indexing, the per-pair loop in AnalyseTables and the set of replaced queue/part pairs in
        ''' SaveData.
        ''' </summary>
        Private isFirstCalMeetImported As Boolean = False
        Private isBuilder As Boolean = False

        ''' <summary>
        ''' Stores the settings and loads the table definitions immediately, so tables is ready
        ''' before Import starts the thread. The full-import flag has to be computed before Prepare
        ''' runs, because GetTables receives it.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal safeMode As Boolean, ByVal manprocId As Guid, ByVal queueNo As Long, ByVal part As Long, ByVal isImportCreditor As Boolean, ByVal isBuilder As Boolean)
			Me.fileName = fileName
			Me.safeMode = safeMode
            Me.manprocId = manprocId
			Me.queueNo = queueNo
			Me.part = part
            Me.isFirstCalMeetImported = (Me.queueNo = 0 AndAlso Me.part = 0)
            Me.isImportCreditor = isImportCreditor
            Me.isBuilder = isBuilder
			Prepare()
		End Sub

        ''' <summary>
        ''' Runs StartImport on a new thread through the inherited ThreadProc; progress and the
        ''' final state are published through ProcArgs.
        ''' </summary>
        Public Sub Import()
            Me.CurrentThread = New Thread(AddressOf StartImport)
            Me.Start()
        End Sub

		''' <summary>
		''' Starts a fresh report and asks ImportCreditorHelper for the table definitions of the
		''' requested queue and part, or of every queue and part in a full import.
		''' </summary>
		Private Sub Prepare()
			_log = New WriteLog
            tables = ImportCreditorHelper.GetTables(queueNo, part, isFirstCalMeetImported)
		End Sub

        ''' <summary>
        ''' Thread body. Each analysis stage returns False to stop early, and any exception is
        ''' written to both logs. The Finally block runs on every exit, including the Exit Sub calls
        ''' and exceptions, so the report always ends with the finish line and ProcArgs.State is set
        ''' to EndProcess.
        ''' </summary>
        Sub StartImport()
            Try
                _log.WriteLogText("Импорт кредиторов из MS Excel")
                _log.WriteLogText("")

                ' A missing file ends the run before the spreadsheet is opened.
                If File.Exists(fileName) = False Then
                    _log.WriteLogText("Не найден файл реестра: " & fileName)
                    _log.WriteLogText("")
                    _log.WriteLogText("Импорт закончен.")
                    Me.ProcArgs.State = Common.CS.Sys.State.EndProcess
                    Exit Sub
                End If

                ' SaveData runs only when both analysis stages have returned True.
                If Not AnalyseStructure() Then
                    Exit Sub
                End If

                If Not AnalyseTables() Then
                    Exit Sub
                End If

                SaveData()


            Catch ex As Exception
                log.Error(ex)
                _log.WriteLogText("Произошла ошибка:")
                _log.WriteLogText(ex.Message)
            Finally
                _log.WriteLogText("")
                _log.WriteLogText("Импорт закончен.")
                Me.ProcArgs.State = Common.CS.Sys.State.EndProcess
            End Try

        End Sub

        ''' <summary>
        ''' First pass: reads the sheet row by row, keeps each row in endRows and lets AnalyseRow
        ''' look for table keywords. It returns False when the user cancels or when none of the
        ''' expected tables was located, so StartImport stops before any processing.
        ''' </summary>
        Private Function AnalyseStructure() As Boolean
            _log.WriteLogText("АНАЛИЗ СТРУКТУРЫ ДОКУМЕНТА")
            _log.WriteLogText("----------------------------------------------------------------------")
            _log.WriteLogText("")

            Me.ProcArgs.ProcStep = 0
            Me.ProcArgs.CanCanceled = True

            ' Анализ входного файла...
            excel = New InventoryImport.Interop.ExcelReader(fileName)
            ' Only the first sheet is read.
            excel.Open(1)

            Try

                For curRowIndex As Integer = 1 To excel.LastRowIndex

                    Me.ProcArgs.Count = excel.LastRowIndex
                    Me.ProcArgs.Position = curRowIndex

                    ' Прервать процесс.. 
                    If Me.ThreadCanceled Then

                        ' Cancellation is checked once per row; the Finally below still closes the
                        ' reader.
                        Me.ProcArgs.State = Common.CS.Sys.State.CancelProcess

                        Return False
                    End If

                    Me.ProcArgs.Message = "Идет анализ строки: №" + curRowIndex.ToString + " из " & excel.LastRowIndex

                    endRows.Add(excel.ReadLine(curRowIndex, excel.LastColumnIndex))

                    ' AnalyseRow receives the row just stored and the index by reference. When it
                    ' finds a table, it reads the header rows and the table body itself; its
                    ' return value is not used here.
                    AnalyseRow(DirectCast(endRows(endRows.Count - 1), ArrayList), curRowIndex)

                Next

                ' Пробег по таблицам...
                Dim errorTables As ArrayList = New ArrayList

                ' Выводим в лог список не найденных таблиц...
                For Each table As ImportCreditorTable In Me.tables
                    ' A table whose StartRowIndex still equals NotFoundTable was never matched by
                    ' AnalyseRow.
                    If table.StartRowIndex = NotFoundTable Then errorTables.Add(table.KeyWord)
                Next

                If errorTables.Count > 0 Then
                    _log.WriteLogText("В документе не найдены следующие таблицы:")
                    _log.WriteLogText(String.Join(Environment.NewLine, errorTables.ToArray()))
                    _log.WriteLogText("")
                End If

                ' Fails only when every table is missing. For example, with 5 tables of which 2
                ' are not found, the result is True and processing goes on with the 3 found ones.
                Return Not (errorTables.Count = Me.tables.Count)

            Catch ex As Exception
                ' Reports the error through the thread base and rethrows, so StartImport's Catch
                ' logs it as well; the Finally block closes the reader either way.
                ErrorThread(ex)
                Throw ex
            Finally
                excel.Close()
            End Try
        End Function

        ''' <summary>
        ''' Marker compared with StartRowIndex to identify a table that was never located in the
        ''' document.
        ''' </summary>
        Private Const NotFoundTable As Integer = -1

		''' <summary>
		''' Reads one full-width row from the open reader.
		''' </summary>
		Private Function ReadLine(ByVal rowNumber As Integer) As ArrayList

			Return excel.ReadLine(rowNumber, excel.LastColumnIndex)

		End Function

		''' <summary>
		''' Collects the body of a located table. rowIndex is its second header row, so data starts
		''' one row below and continues until ImportCreditorHelper.CheckEndCondition accepts a row.
		''' With the second header on row 10 and three data rows, StartRowIndex is 11 and the report
		''' says rows 11 to 13. IsFilled is set so the table cannot be matched again, and the index
		''' of the row that ended the table is returned.
		''' </summary>
		Private Function AnalyseTable(ByVal table As ImportCreditorTable, ByVal rowIndex As Integer) As Integer
			Dim index As Integer = rowIndex + 1
			table.StartRowIndex = index

			Dim line As ArrayList = ReadLine(index)

			' The row that meets the end condition is not added to the table.
			Do While Not (ImportCreditorHelper.CheckEndCondition(table, line))
				table.Rows.Add(line)
				index += 1
				line = ReadLine(index)
			Loop

			_log.WriteLogText(String.Format("Количество записей с данными в таблице «{0}»: {1}", table.KeyWord, table.Rows.Count))
            If table.Rows.Count > 0 Then
                _log.WriteLogText(String.Format( _
                  "    Строки с данными: с {0} по {1}", _
                  table.StartRowIndex, table.StartRowIndex + table.Rows.Count - 1))
            Else
                _log.WriteLogText(String.Format("    Нет строк с данными"))
            End If
			_log.WriteLogText("")

			table.IsFilled = True

			Return index
		End Function

		''' <summary>
		''' Matches a row against each table keyword not yet filled. On a match, the next row must
		''' pass FindStartHand and the one after it CompareHand; then AnalyseTable reads the body.
		''' rowIndex is advanced by reference past both header rows. Only the first matching table
		''' is handled per row, and 0 is returned when nothing matched.
		''' </summary>
		Private Function AnalyseRow(ByVal line As ArrayList, ByRef rowIndex As Integer) As Integer
			For Each table As ImportCreditorTable In Me.tables
                ' And evaluates both operands, so the keyword search runs even for filled tables,
                ' but only unfilled tables can match.
                If Not (table.IsFilled) And ImportCreditorHelper.FindTableKeyWordInRow(table.KeyWord, line) Then
                    _log.WriteLogText(String.Format("Таблица «{0}» найдена в строке {1}", table.KeyWord, rowIndex.ToString))

                    rowIndex += 1
                    Dim hand1 As ArrayList = ReadLine(rowIndex)
                    If Not ImportCreditorHelper.FindStartHand(table, hand1) Then
                        _log.WriteLogText(String.Format("Первая строка шапки таблицы «{0}» не найдена", table.KeyWord))
                        ' A failed header check leaves IsFilled False and StartRowIndex untouched,
                        ' so a later row containing the same keyword can still match this table.
                        Return rowIndex
                    End If
                    rowIndex += 1
                    Dim hand2 As ArrayList = ReadLine(rowIndex)
                    If Not ImportCreditorHelper.CompareHand(table, hand1, hand2, _log) Then
                        ' The mismatch message tells the user that registry tables must skip Table
                        ' 14, continuing with Table 15 after Table 13.
                        _log.WriteLogText(
                            String.Format(
                                "Шапка таблицы «{0}» не соотвествует формату файла реестра. " & Environment.NewLine & "Возможная причина: " &
                                    Environment.NewLine &
                                    "Нумерация таблиц реестра не соответствует документу «ПРИКАЗ МИНИСТЕРСТВА ЭКОНОМИЧЕСКОГО РАЗВИТИЯ И ТОРГОВЛИ РОССИЙСКОЙ ФЕДЕРАЦИИ от 1 сентября 2004 г. N 233 ОБ УТВЕРЖДЕНИИ ТИПОВОЙ ФОРМЫ РЕЕСТРА ТРЕБОВАНИЙ КРЕДИТОРОВ». В нем отсутствует Таблица 14, поэтому нумерация таблиц после Таблицы 13 должна начинаться с 15.",
                                   table.KeyWord))
                        _log.WriteLogText("")
                        Return rowIndex
                    End If

                    ' Таблица найдена, обрабатываем ее...                    
                    Return AnalyseTable(table, rowIndex)
				End If
			Next

			Return 0
		End Function

		' Обработка таблиц ...
        Private Function AnalyseTables() As Boolean
            ' Second pass: turns the rows collected by AnalyseStructure into datasets. Creditor
            ' mode builds contacts only. A single-queue import runs SelectTables once, and a full
            ' import runs it once per queue/part pair that has a table definition. The function
            ' always returns True.
            _log.WriteLogText("ОБРАБОТКА ТАБЛИЦ ДОКУМЕНТА")
            _log.WriteLogText("----------------------------------------------------------------------")
            _log.WriteLogText("")

            ' ОбрабОтка таблиц ...
            Me.ProcArgs.ProcStep = 1
            Me.ProcArgs.CanCanceled = True

            ' Обработка таблиц и добавление данных в базу ... 

            Dim queuePartList As New List(Of Byte) From {1, 2, 3, 41, 42, 43, 44}
            ' Parts per queue for the full import. Queues whose number mod 10 is 1 or 2 (1, 2, 41,
            ' 42) have part 1 only; the others (3, 43, 44) have parts 1 to 4. For example, 43 mod
            ' 10 = 3, which gives parts 1, 2, 3 and 4.
            Dim tableGuidToQueueAndPart As New Dictionary(Of Byte, List(Of Byte))
            For Each keyValPair As Byte In queuePartList
                Dim partList As New List(Of Byte) From {1}
                If Not ((keyValPair Mod 10) = 1 OrElse (keyValPair Mod 10) = 2) Then
                    partList.AddRange(New Byte() {2, 3, 4})
                End If
                tableGuidToQueueAndPart.Add(keyValPair, partList)
            Next
            ' для кредиторов собственника.
            If Me.isImportCreditor Then
                FillSaveData()
            Else
                If Me.isFirstCalMeetImported Then
                    For Each keyValPair As KeyValuePair(Of Byte, List(Of Byte)) In tableGuidToQueueAndPart
                        For Each part As Byte In keyValPair.Value
                            ' The shared queueNo and part fields are overwritten here because
                            ' SelectTables and every Process method build their keys from them;
                            ' after the loop they keep the last pair iterated, which SaveData then
                            ' reads.
                            Me.queueNo = keyValPair.Key
                            Me.part = part
                            ' Pairs with no table definition are skipped without a log line.
                            If Me.tables.Cast(Of Object)().Select(Function(x) CType(x, ImportCreditorTable)).Where(Function(tbl) tbl.QueueNo = Me.queueNo AndAlso tbl.Part = Me.part).Any Then
                                Me.SelectTables()
                                ' Stored claims are replaced only for pairs with a table found in the document.
                                If Me.tables.Cast(Of ImportCreditorTable)().Any(Function(tbl) tbl.QueueNo = Me.queueNo AndAlso tbl.Part = Me.part AndAlso tbl.StartRowIndex <> NotFoundTable) Then
                                    Me.importedQueueParts.Add(New KeyValuePair(Of Long, Long)(Me.queueNo, Me.part))
                                End If
                            End If
                        Next
                    Next
                Else
                    ' Single-queue import: the fields keep the constructor's queue and part.
                    Me.SelectTables()
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Creditor mode: for each creditor table that has rows, builds one contact per new
        ''' creditor name. A name already in the database is only reported, together with the row's
        ''' details so the user can create the contact by hand. A name repeated within the document
        ''' reuses the contact row made for it earlier, and ApplyCreditorRecord fills the row from
        ''' the record.
        ''' </summary>
        Private Sub FillSaveData()
            ' Built once from the database, so contacts created during this run are not in it; the
            ' loop over dsContact below covers those.
            Dim dictContact = Me.GenerateDictContact
            For Each table As ImportCreditorTable In Me.tables
                If table.Creditor And Not table.IsEmpty Then
                    ProcArgs.Count = table.Rows.Count
                    _log.WriteLogText("Обработка таблицы: " + table.KeyWord + Environment.NewLine)
                    For Each row As ArrayList In table.Rows
                        ' IndexOf returns the first position holding this same row object, which
                        ' gives the zero-based offset used for the row number and the progress
                        ' position.
                        Dim index = table.Rows.IndexOf(row)
                        Dim rowId = index + table.StartRowIndex
                        ProcArgs.Message = "Обработка строки: №" + rowId.ToString + " " + table.KeyWord
                        ProcArgs.Position = index

                        Dim li As New CreditorRecord(table, row)
                        li.FillFromRows()

                        Dim fine As Boolean = True
                        ' Rows without a creditor name are reported and skipped.
                        If li.CreditorName = String.Empty Then
                            _log.WriteLogText("Строка №" + rowId.ToString() + ": Имя кредитора не может быть пустым")
                            fine = False
                        End If

                        If fine Then
                            Dim findContactList = GetContactByName(li.CreditorName, dictContact)
                            If findContactList.Count > 0 Then
                                _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowId) & String.Format("Кредитор с именем  «{0}» уже существует в базе.", li.CreditorName) & Environment.NewLine &
                                     "Если это необходимо, уточните данные вручную или создайте нового кредитора с данными:" & Environment.NewLine &
                                     ImportCreditorHelper.FormatCreditorDetails(li))
                            Else
                                Dim contactrow As ContactDS.ContactRow = Nothing
                                Dim bNew As Boolean = False

                                ' Rebuilds each pending contact's name for comparison with the
                                ' document. For a person this is the last name and first name plus
                                ' the middle name when present, separated by spaces; otherwise it
                                ' is the last name alone. The comparison is exact and
                                ' case-sensitive, unlike the normalized database lookup.
                                For Each controw As ContactDS.ContactRow In Me.dsContact.Contact
                                    Dim fioContact As String = String.Empty
                                    If controw.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                        fioContact += controw.lastname & " " & controw.firstname
                                        If Not controw.IsmiddlenameNull Then
                                            fioContact += " " & controw.middlename
                                        End If
                                    Else
                                        fioContact = controw.lastname
                                    End If
                                    If fioContact.Equals(li.CreditorName) Then
                                        contactrow = controw
                                        Exit For
                                    End If
                                Next

                                If contactrow Is Nothing Then
                                    contactrow = BO.ContactBO.NewContactRow(Me.dsContact)
                                    bNew = True
                                End If

                                ' The third argument is True only for the first two tables in the
                                ' list.
                                Dim message As String = ImportCreditorHelper.ApplyCreditorRecord(li, contactrow, Me.tables.IndexOf(table) <= 1)

                                If message <> String.Empty Then
                                    _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowId) & Environment.NewLine & message)
                                End If

                                ' A reused row is already in dsContact, so only a new one is
                                ' added; the report lines below are written in both cases.
                                If bNew Then Me.dsContact.Contact.AddContactRow(contactrow)
                                _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowId) & String.Format("В базу данных будет добавлен кредитор «{0}» со следующими данными:", li.CreditorName))
                                _log.WriteLogText(ImportCreditorHelper.FormatContactCard(contactrow))
                                _log.WriteLogText("Проверьте правильность данных. Если они не соответствуют действительности, исправьте их с помощью формы свойств кредитора." & Environment.NewLine)
                            End If

                        End If
                    Next
                    _log.WriteLogText("")
                End If
            Next
            _log.WriteLogText("")
        End Sub

		''' <summary>
		''' Maps the tables of a single-queue import, which start at index 0, onto the roles read by
		''' the Process methods: One by ProcessCreditor, Two by the claim step, Three by ProcessPawn
		''' and Four by the repayment step. Queues 1, 2, 41 and 42 use tables 0 to 2 as One, Two and
		''' Four. For queues 3, 10, 43 and 44, part 1 fills all four roles, parts 2 and 4 fill One,
		''' Two and Four, and part 3 fills only Two and Four. Any other queue returns an empty set.
		''' </summary>
		Friend Function GetTablesForQueue(ByVal queueNo As Long) As CreditorTables
			Dim cl As New CreditorTables
			Select Case queueNo
				Case 1, 2, 41, 42
                    cl.CreditorTableOne = DirectCast(tables(0), ImportCreditorTable)
                    cl.CreditorTableTwo = DirectCast(tables(1), ImportCreditorTable)
                    cl.CreditorTableFour = DirectCast(tables(2), ImportCreditorTable)
                Case 3, 10, 43, 44
                    Select Case Me.part
                        Case 1
                            cl.CreditorTableOne = DirectCast(tables(0), ImportCreditorTable)
                            cl.CreditorTableTwo = DirectCast(tables(1), ImportCreditorTable)
                            cl.CreditorTableThree = DirectCast(tables(2), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(3), ImportCreditorTable)
                        Case 2
                            cl.CreditorTableOne = DirectCast(tables(0), ImportCreditorTable)
                            cl.CreditorTableTwo = DirectCast(tables(1), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(2), ImportCreditorTable)
                        Case 3
                            cl.CreditorTableTwo = DirectCast(tables(0), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(1), ImportCreditorTable)
                        Case 4
                            cl.CreditorTableOne = DirectCast(tables(0), ImportCreditorTable)
                            cl.CreditorTableTwo = DirectCast(tables(1), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(2), ImportCreditorTable)
                    End Select
            End Select
            Return cl
        End Function

        ''' <summary>
        ''' Same mapping for a full import, where tables holds every queue's tables in one list and
        ''' each queue/part sits at a fixed offset. Queues 1 and 2 start at (queueNo - 1) * 3, so
        ''' queue 2 uses 3, 4 and 5. Queues 3 and 10 use 6-9, 10-12, 13-14 and 15-17 for parts 1 to
        ''' 4. Queues 41 and 42 start at 18 + (queueNo - 41) * 3, so queue 42 uses 21, 22 and 23. No
        ''' case matches queues 43 and 44, so they come back empty.
        ''' </summary>
        Friend Function GetTablesForFullImport(ByVal queueNo As Long) As CreditorTables
            Dim tableBaseIndex As Long = (queueNo - 1) * 3
            Dim cl As New CreditorTables
            Select Case queueNo
                Case 1, 2
                    cl.CreditorTableOne = DirectCast(tables(tableBaseIndex + 0), ImportCreditorTable)
                    cl.CreditorTableTwo = DirectCast(tables(tableBaseIndex + 1), ImportCreditorTable)
                    cl.CreditorTableFour = DirectCast(tables(tableBaseIndex + 2), ImportCreditorTable)
                Case 3, 10
                    Select Case Me.part
                        Case 1
                            cl.CreditorTableOne = DirectCast(tables(6), ImportCreditorTable)
                            cl.CreditorTableTwo = DirectCast(tables(7), ImportCreditorTable)
                            cl.CreditorTableThree = DirectCast(tables(8), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(9), ImportCreditorTable)
                        Case 2
                            cl.CreditorTableOne = DirectCast(tables(10), ImportCreditorTable)
                            cl.CreditorTableTwo = DirectCast(tables(11), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(12), ImportCreditorTable)
                        Case 3
                            cl.CreditorTableTwo = DirectCast(tables(13), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(14), ImportCreditorTable)
                        Case 4
                            cl.CreditorTableOne = DirectCast(tables(15), ImportCreditorTable)
                            cl.CreditorTableTwo = DirectCast(tables(16), ImportCreditorTable)
                            cl.CreditorTableFour = DirectCast(tables(17), ImportCreditorTable)
                    End Select
                Case 41, 42
                    cl.CreditorTableOne = DirectCast(tables(0 + 18 + (queueNo - 41) * 3), ImportCreditorTable)
                    cl.CreditorTableTwo = DirectCast(tables(1 + 18 + (queueNo - 41) * 3), ImportCreditorTable)
                    cl.CreditorTableFour = DirectCast(tables(2 + 18 + (queueNo - 41) * 3), ImportCreditorTable)
            End Select
            Return cl
        End Function

        ''' <summary>
        ''' For queue 4, reports part 1 as 2 and part 2 as 4; every other queue or part is returned
        ''' unchanged. It is used only to word the missing-data message in SelectTables.
        ''' </summary>
        Private Function GetDependentPart(ByVal queueNo As Integer, ByVal partNumber As Integer) As Integer
            Dim depPartNum As Integer = partNumber
            If queueNo = 4 Then
                If partNumber = 1 Then
                    depPartNum = 2
                End If
                If partNumber = 2 Then
                    depPartNum = 4
                End If
            End If
            Return depPartNum
        End Function

        ''' <summary>
        ''' Processes the current queueNo and part: picks their tables, checks that the required
        ''' ones are present, then runs the Process methods in a fixed order. ProcessCreditor must
        ''' come first because ProcessClaim finds creditors in dicCreditor. The claim step must
        ''' precede ProcessPawn and the repayment step because those find claims through dictClaim.
        ''' </summary>
        Private Sub SelectTables()
            ' Произвести отбор строк для обработки
            Dim lists As CreditorTables
            If Me.isFirstCalMeetImported Then
                lists = Me.GetTablesForFullImport(Me.queueNo)
            Else
                lists = GetTablesForQueue(Me.queueNo)
            End If

            ' Two is always required; One may be missing only for queue 3, queue 10 or part 3. The
            ' operators are And and Or, so every comparison is evaluated.
            If (lists.CreditorTableOne Is Nothing And Me.queueNo <> 10 And Me.queueNo <> 3 And
                    Me.part <> 3) Or lists.CreditorTableTwo Is Nothing Then
                ' Сообщение об ошибке 
                If Me.queueNo < 4 Then
                    _log.WriteLogText("Данные по очереди №" & Me.queueNo & " часть №" & Me.part & " не найдены!")
                Else
                    ' Queue numbers of 4 and above get a message about queue 3 data, with the part
                    ' passed through GetDependentPart.
                    _log.WriteLogText("Данные о зареестровых требованиях по очереди №3 часть №" & GetDependentPart(CInt(Me.queueNo), CInt(Me.part)) & " не найдены!")
                End If
                Exit Sub
            End If

            ' Queues 3, 10, 43 and 44 have several parts. For them, part 3 switches to the
            ' interest-claim variants and part 1 adds the pledge table.
            Dim flag As Boolean = (Me.queueNo = 3 OrElse Me.queueNo = 10 OrElse Me.queueNo = 43 OrElse Me.queueNo = 44)

            ' Part 3 of those queues has no creditor table, so ProcessCreditor is skipped and
            ' ProcessClaimSpecial finds creditors in the database or in dicCreditor instead.
            If Not ((flag) And (Me.part = 3)) Then
                ' Обрабатываем таблицу реестра...
                ProcessCreditor(lists)
            End If

            If (flag) And (Me.part = 3) Then
                ' Обрабатываем таблицу реестра...
                ProcessClaimSpecial(lists)
            Else
                ' Обрабатываем таблицу реестра...
                ProcessClaim(lists)
            End If

            If (flag) And (Me.part = 1) Then
                ' Обрабатываем таблицу залога
                ProcessPawn(lists)
            End If

            If (flag) And (Me.part = 3) Then
                ProcessPaySpecial(lists)
            Else
                ProcessPay(lists)
            End If

            lists = Nothing
            _log.WriteLogText("")
        End Sub

        ''' <summary>
        ''' Loads every contact and groups them by full name, normalized by ContactBO and
        ''' lower-cased, so name lookups ignore case and whatever GetNormalizeContactName evens out.
        ''' Several contacts with the same name share one list.
        ''' </summary>
        Private Function GenerateDictContact() As Dictionary(Of String, List(Of ContactDS.ContactRow))
            Dim data = BO.ContactBO.GetAll("", Nothing)
            Dim result As New Dictionary(Of String, List(Of ContactDS.ContactRow))
            For Each row In data.Contact
                Dim nameRow = BO.ContactBO.GetFullName(row)
                nameRow = BO.ContactBO.GetNormalizeContactName(nameRow)
                nameRow = nameRow.ToLower()
                If result.ContainsKey(nameRow) Then
                    Dim listValue = result(nameRow)
                    listValue.Add(row)
                Else
                    Dim listValue As New List(Of ContactDS.ContactRow)
                    listValue.Add(row)
                    result.Add(nameRow, listValue)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Applies the same normalization and lower-casing as GenerateDictContact so the keys
        ''' match. It returns an empty list rather than Nothing for an unknown name, so callers can
        ''' test Count directly.
        ''' </summary>
        Private Function GetContactByName(ByVal name As String, ByVal dictContact As Dictionary(Of String, List(Of ContactDS.ContactRow))) As List(Of ContactDS.ContactRow)
            name = BO.ContactBO.GetNormalizeContactName(name)
            name = name.ToLower
            Dim result As List(Of ContactDS.ContactRow) = Nothing
            If Not dictContact.TryGetValue(name, result) Then
                result = New List(Of ContactDS.ContactRow)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Builds one registry dataset per row of the creditor table. The creditor must already
        ''' exist as a contact: a unique name match is used directly, several matches are narrowed
        ''' by FindSameContactAnyway, and a row with no usable match is reported and skipped. A
        ''' later row with the same register number replaces the earlier dataset in dicCreditor.
        ''' </summary>
        Private Sub ProcessCreditor(ByVal lists As CreditorTables)
            Dim table As ImportCreditorTable = lists.CreditorTableOne
            _log.WriteLogText("Анализ таблицы реестра кредиторов: " + table.KeyWord)

            ' curRow must be advanced on every path, including the Continue For branches, because
            ' it gives the row number shown in the report.
            Dim curRow As Integer = 0
            Dim dictContact = GenerateDictContact()

            For Each row As ArrayList In table.Rows

                Dim rowNumber As Integer = curRow + table.StartRowIndex
                Dim li As CreditorRecord = New CreditorRecord(table, row)
                li.FillFromRows()

                Dim _idUser As Guid = Guid.Empty
                ' ищем контакт кредитора по имени.
                Dim findContactList = GetContactByName(li.CreditorName, dictContact)
                If findContactList.Count > 0 Then
                    If findContactList.Count > 1 Then
                        _idUser = FindSameContactAnyway(findContactList, li)

                        If _idUser = Guid.Empty Then
                            _log.WriteLogText("Строка №" & (curRow + table.StartRowIndex).ToString & ": Кредитор «" & li.CreditorName & "» не найден")
                            ' An unmatched creditor is logged and skipped; the rows after it are
                            ' still processed.
                            curRow += 1
                            Continue For
                        End If
                    Else
                        _idUser = findContactList(0).contact_id
                    End If
                Else
                    _log.WriteLogText("Строка №" & (curRow + table.StartRowIndex).ToString & ": Кредитор «" & li.CreditorName & "» не найден")
                    curRow += 1
                    Continue For
                End If

                Dim dsCred2 = New CreditorDataSet

                Dim regRow As CreditorDataSet.CreditorRegistryRow = BO.CreditorRegistryBO.NewCreditorRegistryRow(dsCred2)

                ' number_line is set only when a positive integer can be extracted from the item
                ' number.
                If Util.GetIntRegex(li.ItemNumber) > 0 Then
                    regRow.number_line = Util.GetIntRegex(li.ItemNumber)
                End If

                ' CType from String to Long throws when the register number is not numeric, which
                ' ends the whole import through StartImport's Catch.
                regRow.creditor_no = CType(li.RegisterNumber, Long)
                ' устанавливаем найденный contact_id для кредитора
                regRow.contact_id = _idUser
                regRow.queue = Me.queueNo
                regRow.part = Me.part
                regRow.manproc_id = Me.manprocId
                regRow._name = li.CreditorName

                DBCommon.SetDbValue(regRow, "date_in", Parser.GetData(li.RegisterEntryDate), DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(regRow, "note", li.ChangeMark, DBCommon.DBTypeEnum.String)

                ' Same key format that ProcessClaim and ProcessPawn rebuild from their own
                ' register-number column, so the cell texts must match exactly.
                Dim key As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li.RegisterNumber
                ' A repeated register number within the same queue and part: the replacement is
                ' logged, and the earlier dataset is dropped so the new one takes its key.
                If Me.dicCreditor.ContainsKey(key) Then
                    Dim oldDs As CreditorDataSet = DirectCast(Me.dicCreditor.Item(key), CreditorDataSet)
                    Dim oldrow As CreditorDataSet.CreditorRegistryRow = oldDs.CreditorRegistry(0)
                    _log.WriteLogText(RowNumberString(rowNumber) + " Найдена замена кредитора №" + li.RegisterNumber + ": «" + oldDs.CreditorRegistry(0)._name + "» на «" + li.CreditorName + "».")

                    Me.dicCreditor.Remove(key)
                End If

                dsCred2.CreditorRegistry.AddCreditorRegistryRow(regRow)

                Me.dicCreditor.Add(key, dsCred2)
                _log.WriteLogText(RowNumberString(rowNumber) + " Кредитор «" + li.CreditorName + "» с номером " + li.RegisterNumber + " добавлен в реестр")

                curRow += 1
            Next

            _log.WriteLogText("")

            table = Nothing
        End Sub

        ''' <summary>
        ''' Chooses among contacts that share the creditor's name by comparing details parsed from
        ''' the document row with the contact's stored fields. It returns the first contact that
        ''' matches on any one of these: passport (non-empty number, with equal series and number),
        ''' bank account (non-empty and equal) or notice address (non-empty and equal, both built by
        ''' StringUtils.Address in one-string form). Guid.Empty means no contact matched.
        ''' </summary>
        Private Function FindSameContactAnyway(ByVal listContact As List(Of ContactDS.ContactRow), ByVal li As CreditorRecord) As Guid
            Dim cont As ContactDS.ContactRow = Nothing
            ' проверка на пасспорт с серией и номером
            Dim serieTable As String = Parser.GetSeriesPassport(li.PassportData)
            Dim numberTable As String = Parser.GetNumberPassport(li.PassportData)
            Dim numberAccount As String = Parser.GetAccount(li.BankDetails)

            Dim postIndex As String = Parser.GetPostIndex(li.NoticeAddress)
            Dim regionTable As String = Parser.GetRegion(li.NoticeAddress)
            Dim cityTable As String = Parser.GetCity(li.NoticeAddress)

            Dim adressTable As String = Parser.GetAddress(li.NoticeAddress)

            ' The document's address is assembled in the same form as each contact's address
            ' below, so the two strings are comparable.
            Dim addressContact = StringUtils.Address(postIndex, regionTable, cityTable, adressTable, StringUtils.AddressForm.OneString)

            For Each contactRow As ContactDS.ContactRow In listContact
                Dim contactSerie As String = String.Empty
                Dim contactNumber As String = String.Empty
                Dim contactNumberAccount As String = String.Empty

                Dim postIndexContact As String = String.Empty
                Dim regionContact As String = String.Empty
                Dim cityContact As String = String.Empty
                Dim adressContact2 As String = String.Empty

                Dim addressContact3 As String = String.Empty

                ' Null columns are turned into empty strings, so the typed accessors are not read
                ' on DBNull.
                If Not contactRow.Ispassport_seriesNull Then
                    contactSerie = contactRow.passport_series
                End If

                If Not contactRow.Ispassport_numberNull Then
                    contactNumber = contactRow.passport_number
                End If


                ' The account is extracted from the stored requisites with the same parser used on
                ' the document's bank details.
                If Not contactRow.Isbank_requisitesNull Then
                    contactNumberAccount = Parser.GetAccount(contactRow.bank_requisites)
                End If


                ' The second set of address fields is the one compared with the notice address.
                If Not contactRow.Ispost_index2Null Then
                    postIndexContact = contactRow.post_index2
                End If
                If Not contactRow.Iscity2Null Then
                    cityContact = contactRow.city2
                End If
                If Not contactRow.Isregion2Null Then
                    regionContact = contactRow.region2
                End If               

                If Not contactRow.Isa_address2Null Then
                    adressContact2 = contactRow.a_address2
                End If

                addressContact3 = StringUtils.Address(postIndexContact, regionContact, cityContact, adressContact2, StringUtils.AddressForm.OneString)

                ' The series does not have to be non-empty: two empty series match as long as the
                ' passport numbers are equal and not empty.
                If (numberTable <> String.Empty AndAlso serieTable = contactSerie AndAlso numberTable = contactNumber) OrElse
                    ((numberAccount <> String.Empty AndAlso numberAccount = contactNumberAccount) OrElse (addressContact <> String.Empty AndAlso addressContact = addressContact3)) Then
                    cont = contactRow
                    Exit For
                Else
                    Continue For
                End If
            Next

            If cont IsNot Nothing Then
                Return cont.contact_id
            Else
                Return Guid.Empty
            End If
        End Function

        ''' <summary>
        ''' Local prefix for report lines. ProcessCreditor uses it, while the other methods call
        ''' ImportCreditorHelper.RowNumberString.
        ''' </summary>
        Private Function RowNumberString(ByVal rowNumber As Integer) As String

            Return "Строка №" + rowNumber.ToString + ":"

        End Function

        ''' <summary>
        ''' Adds each valid row of the claim table as a claim row inside its creditor's dataset from
        ''' dicCreditor, then records the claim in dictClaim for the pledge and repayment tables. A
        ''' row is rejected, with all its problems reported together, when its creditor is missing
        ''' from dicCreditor or when the item number, claim number, amount, basis or entry date is
        ''' absent. The basis is optional only in the table whose keyword is Table 5.
        ''' </summary>
        Private Sub ProcessClaim(ByVal lists As CreditorTables)
            Dim table As ImportCreditorTable = lists.CreditorTableTwo

            _log.WriteLogText("Анализ таблицы реестра требований: " + table.KeyWord)

            ' очистка дублирующихся требований.
            Dim claimDict As New Hashtable

            Dim curRow As Integer = 0

            For Each row As ArrayList In table.Rows

                Dim li As CreditorRecord = New CreditorRecord(table, row)
                li.FillFromRows()

                Dim sb As New Text.StringBuilder
                Dim key As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li.RegisterNumber
                ' Hashtable.Item returns Nothing for an absent key, so an unknown register number
                ' leads to the error below rather than an exception.
                Dim ds As CreditorDataSet = DirectCast(Me.dicCreditor.Item(key), CreditorDataSet)

                ' Проверяем есть ли кредитор с занятым номером
                If ds Is Nothing OrElse ds.CreditorRegistry.Count = 0 Then
                    sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Не найден кредитор №{0}, на которого ссылается требование", li.RegisterNumber) + Environment.NewLine)
                End If

                ' Field checks run only when the creditor was found, so a missing creditor
                ' produces one message instead of several.
                If sb.Length = 0 Then
                    If Util.GetIntRegex(li.ItemNumber) <= 0 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Номер записи требования кредитора не найден" + Environment.NewLine)
                    End If

                    If Not Util.IsInt(li.ClaimNumber) OrElse StringUtil.ParseInt(li.ClaimNumber) <= 0 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Номер требования кредитора не найден" + Environment.NewLine)
                    End If

                    If Not StringUtil.IsCurrency(li.ClaimAmount) Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Размер требования кредитора не найден" + Environment.NewLine)
                    End If

                    If Not table.KeyWord.Equals("Таблица 5") AndAlso li.CourtDeterminationDetails = String.Empty Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Основание включения требования кредитора не найдено" + Environment.NewLine)
                    End If

                    If li.RegisterEntryDate = String.Empty Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Дата внесенения требования в реестр не найдена" + Environment.NewLine)
                    End If


                End If


                If sb.Length = 0 Then

                    ' The claim row is created from the creditor's dataset, so SaveData saves it
                    ' together with that creditor.
                    Dim cr As CreditorDataSet.CreditorClaimRow = BO.CreditorClaimBO.NewCreditorClaimRow(ds)

                    cr.include = True

                    DBCommon.SetDbValue(cr, "number_line", Util.GetIntRegex(li.ItemNumber), DBCommon.DBTypeEnum.Integer)
                    DBCommon.SetDbValue(cr, "claim_no", li.ClaimNumber, DBCommon.DBTypeEnum.Integer)
                    DBCommon.SetDbValue(cr, "date_in", Parser.GetData(li.RegisterEntryDate), DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(cr, "claim", li.ClaimBasisDocument, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(cr, "claim_date", Parser.GetData(li.ClaimOriginDate), DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(cr, "claim_sum", li.ClaimAmount, DBCommon.DBTypeEnum.Currency)
                    DBCommon.SetDbValue(cr, "reason", li.CourtDeterminationDetails, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(cr, "commitment", li.ObligationType, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(cr, "note", li.ChangeMark, DBCommon.DBTypeEnum.String)

                    Dim firstNumRow As Long = Parser.GetFirstNumber(li.ChangeMark)
                    ' A change mark whose first number is N records the key "N-claimNumber" for
                    ' this claim; a first number of 0 yields "0" and records nothing.
                    ' Dictionary.Add throws ArgumentException if two rows record the same key.
                    Dim caseNumber As String = IIf(firstNumRow = 0, 0, firstNumRow.ToString + "-" + li.ClaimNumber).ToString
                    If caseNumber <> "0" Then
                        dicExistClaimNo.Add(caseNumber, cr.claim_id)
                    End If

                    Dim accordanceKey As String = Util.GetIntRegex(li.ItemNumber) & "-" & li.ClaimNumber

                    ' The row's own key, item number plus claim number, is looked up among the
                    ' keys recorded by change marks. For example, row A (item 5, claim 7, first
                    ' number 8) records "8-7". A later row B (item 8, claim 7) finds "8-7", gets
                    ' A's claim as prev_id, and the pair A to B goes into dictPrevClaim.
                    If dicExistClaimNo.ContainsKey(accordanceKey) Then
                        Dim prevClaimId As Guid
                        dicExistClaimNo.TryGetValue(accordanceKey, prevClaimId)
                        dictPrevClaim.Add(prevClaimId, cr.claim_id)

                        cr.prev_id = prevClaimId
                    End If

                    ' Checked before AddClaim, which removes the entry, to know whether this row
                    ' replaces an earlier one.
                    Dim isAdd As Boolean = claimDict.ContainsKey(accordanceKey)

                    ' AddClaim keys claimDict by the change-mark reference. When this row's own
                    ' key is present, an earlier row named it in its change mark, and the
                    ' replacement is logged. refresh is False, so the earlier claim row stays in
                    ' the dataset.
                    AddClaim(claimDict, caseNumber, accordanceKey, curRow + table.StartRowIndex, ds, cr, li, False)
                    Dim claim_key As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li.ClaimNumber
                    ' On a replacement the claim key is re-pointed to this dataset; otherwise the
                    ' first dataset stored for a claim number in this queue and part is kept.
                    If isAdd AndAlso Me.dictClaim.ContainsKey(claim_key) Then
                        Me.dictClaim.Remove(claim_key)
                    End If
                    If Not Me.dictClaim.ContainsKey(claim_key) Then
                        Me.dictClaim.Add(claim_key, ds)
                    End If
                    _log.WriteLogText(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Требование №{0} добавлено в реестр", li.ClaimNumber))
                End If

                If sb.Length <> 0 Then
                    _log.WriteLogText(sb.ToString())
                End If

                curRow += 1
            Next
            _log.WriteLogText("")
            table = Nothing
        End Sub

        ''' <summary>
        ''' Interest-claim variant for part 3 of queues 3, 10, 43 and 44. PercentCreditor and
        ''' PercentClaim parse the creditor and claim numbers and yield the queue and part each
        ''' belongs to. Both must come from queue 3 or 10, must not be from part 3, and must agree
        ''' with each other. The referenced creditor and claim are looked up first in the database,
        ''' then among those built in this run, and each valid row becomes a separate dataset
        ''' holding one claim row that refers to them.
        ''' </summary>
        Private Sub ProcessClaimSpecial(ByVal lists As CreditorTables)
            Dim table As ImportCreditorTable = lists.CreditorTableTwo

            _log.WriteLogText("Анализ таблицы Сведений о требованиях кредиторов по процентам, начисленным на сумму требований: " + table.KeyWord)

            ' очистка дублирующихся требований.
            Dim accordanceDict As New Hashtable

            Dim curRow As Integer = 0
            For Each row As ArrayList In table.Rows
                Dim claim As PercentClaim
                Dim li As CreditorRecord = New CreditorRecord(table, row)
                li.FillFromRows()

                Dim sb As New Text.StringBuilder

                ' Проверяется номер кредитора
                Dim pc As New PercentCreditor(li.RegisterNumber, Me.queueNo)
                If Not pc.Valid Then
                    sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Номер кредитора отсутствует или задан в неправильном формате" + Environment.NewLine)
                End If

                ' Проверяется номер требования
                claim = New PercentClaim(li.ClaimNumber, Me.queueNo)
                If Not claim.Valid Then
                    sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Номер требования отсутствует или задан в неправильном формате" + Environment.NewLine)
                End If

                ' The range checks run only after both numbers have parsed, because they read the
                ' parsed queue and part.
                If sb.Length = 0 Then
                    ' Проверки: 
                    ' 1. Номер кредитора принадлежит ли указанному коду процедуры 
                    If pc._Queue <> 3 AndAlso pc._Queue <> 10 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Номер кредитора должен быть только из третьей очереди. Найденная очередь: {0}", pc._Queue) + Environment.NewLine)
                    End If
                    ' 2. Номер кредитора не может быть из третьей части третьей очереди
                    If pc._Part = 3 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Номер кредитора не может быть из третьей части третьей очереди. Найденная часть: {0}", pc._Part) + Environment.NewLine)
                    End If

                    ' 3. Номер требования принадлежит ли указанному коду процедуры 
                    If claim._Queue <> 3 AndAlso claim._Queue <> 10 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Номер требования должен быть только из третьей очереди. Найденная очередь: {0}", claim._Queue) + Environment.NewLine)
                    End If
                    ' 4. Номер требования не может быть из третьей части третьей очереди.
                    If claim._Part = 3 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Номер требования не может быть из третьей части третьей очереди. Найденная часть: {0}", claim._Part) + Environment.NewLine)
                    End If

                    ' 5. Номера очереди и части реестра совпадают с свединиями о требовании.
                    If pc._Queue <> claim._Queue OrElse pc._Part <> claim._Part Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Номера очереди и части реестра в сведениях о кредиторе и требовании должны совпадать.Найденные номера: кредитор - {0}P, {1}Ч, требование - {2}Р, {3}Ч", pc._Queue, pc._Part, claim._Queue, claim._Part) + Environment.NewLine)
                    End If
                End If

                ' One dataset receives both the registry rows and, further down, the claim rows
                ' loaded from the database.
                Dim ds As New CreditorDataSet
                Dim ds2 As CreditorDataSet = Nothing
                Dim cr As CreditorDataSet.CreditorRegistryRow = Nothing
                If sb.Length = 0 Then
                    ' Проверяем наличие кредиторов собственника с таким номером
                    BO.CreditorRegistryBO.GetList(Me.manprocId, CType(pc._Queue, Byte),
                       CType(pc._Part, Byte), ds, False, Nothing, Nothing)

                    ' Creditor numbers already stored for the procedure are searched first.
                    Dim rows As DataRow() = ds.CreditorRegistry.Select("creditor_no=" + pc._Number.ToString)

                    Dim dicKey As String = pc._Queue.ToString + "_" + pc._Part.ToString + "_" + pc._Number.ToString
                    ' If the creditor is not stored yet, the code falls back to a creditor built
                    ' from the document in this run, keyed as in ProcessCreditor; ds2 then also
                    ' supplies the claims searched below.
                    If rows.Length = 0 Then
                        ' Проверяем наличие кредиторов собственника в требованиях по процентам с таким номером                        
                        If Me.dicCreditor.ContainsKey(dicKey) Then
                            ds2 = DirectCast(Me.dicCreditor.Item(dicKey), CreditorDataSet)
                            cr = ds2.CreditorRegistry(0)
                        Else
                            sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("В реестре кредиторов для выбранной процедуры не найдена запись о кредиторе №{0}", pc._Number))
                        End If
                    Else
                        cr = DirectCast(rows(0), CreditorDataSet.CreditorRegistryRow)
                    End If
                End If

                Dim crClaim As CreditorDataSet.CreditorClaimRow = Nothing

                If sb.Length = 0 Then
                    ' Проверяем наличие требований с таким номером
                    BO.CreditorClaimBO.GetList(Me.manprocId, CType(claim._Queue, Byte),
                       CType(claim._Part, Byte), ds, False, Nothing)

                    Dim rowClaims As DataRow() = ds.CreditorClaim.Select("claim_no=" + claim._Number.ToString)

                    ' foundClaim stays True, meaning the claim is still missing, unless ds2 holds
                    ' a claim row with the parsed number. When the creditor came from the
                    ' database, ds2 is Nothing and only stored claims count.
                    If rowClaims.Length = 0 Then
                        Dim foundClaim = True

                        If ds2 IsNot Nothing AndAlso ds2.CreditorClaim.Count > 0 Then
                            crClaim = ds2.CreditorClaim.FirstOrDefault(Function(x) x.claim_no = claim._Number)
                            foundClaim = crClaim Is Nothing
                        End If

                        If foundClaim Then
                            sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("В реестре кредиторов для выбранной процедуры не найдена запись о требовании №{0}", claim._Number))
                        End If
                    Else
                        crClaim = DirectCast(rowClaims(0), CreditorDataSet.CreditorClaimRow)
                    End If
                End If

                If sb.Length = 0 Then
                    If li.RegisterEntryDate = String.Empty Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Дата внесения записи в реестр отсутствует или задана неправильно"))
                    End If

                    If Not StringUtil.IsCurrency(li.InterestClaimAmount) Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Не найден размер требования по процентам" + Environment.NewLine)
                    End If

                    If li.ClaimBasisDocument = String.Empty Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Не найдено основание включения требования по процентам" + Environment.NewLine)
                    End If

                    If Not Util.IsInt(li.InterestClaimNumber) OrElse StringUtil.ParseInt(li.InterestClaimNumber) <= 0 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Не найден номер требования по процентам по реестру" + Environment.NewLine)
                    End If

                    If Util.GetIntRegex(li.ItemNumber) <= 0 Then
                        sb.Append(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + "Не найден номер записи требования по процентам по реестру" + Environment.NewLine)
                    End If
                End If

                If sb.Length = 0 Then
                    Dim dsCred2 = New CreditorDataSet

                    ' A dataset of its own, with no CreditorRegistry row. The claim is tied to the
                    ' creditor and to the original claim only through registry_id and
                    ' claim_ref_id.
                    Dim cr3 As CreditorDataSet.CreditorClaimRow = BO.CreditorClaimBO.NewCreditorClaimRow(dsCred2)

                    cr3.include = True
                    DBCommon.SetDbValue(cr3, "date_in", Parser.GetData(li.RegisterEntryDate), DBCommon.DBTypeEnum.Date)
                    cr3.registry_id = cr.registry_id
                    cr3.claim_ref_id = crClaim.claim_id

                    ' A missing or unparsable rate is replaced by the literal zero string before
                    ' CDec converts it.
                    If Not StringUtil.IsCurrency(li.InterestRate) Then
                        li.InterestRate = "0,0"
                    End If
                    DBCommon.SetDbValue(cr3, "perc_rate", CDec(li.InterestRate), DBCommon.DBTypeEnum.Currency)
                    DBCommon.SetDbValue(cr3, "perc_period", li.InterestPeriod, DBCommon.DBTypeEnum.String)

                    DBCommon.SetDbValue(cr3, "number_line", Util.GetIntRegex(li.ItemNumber), DBCommon.DBTypeEnum.Integer)
                    DBCommon.SetDbValue(cr3, "claim_no", li.InterestClaimNumber, DBCommon.DBTypeEnum.Integer)
                    DBCommon.SetDbValue(cr3, "claim_sum", li.InterestClaimAmount, DBCommon.DBTypeEnum.Currency)
                    DBCommon.SetDbValue(cr3, "reason", li.ClaimBasisDocument, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(cr3, "note", li.ChangeMark, DBCommon.DBTypeEnum.String)

                    Dim firstNumRow As Long = Parser.GetFirstNumber(li.ChangeMark)

                    ' prevCaseNumber uses the change mark's first number, and caseNumber uses the
                    ' row's own item number; they are passed to AddClaim in that order. Unlike in
                    ' ProcessClaim, a first number of 0 still gives a key such as "0-4", so it is
                    ' stored.
                    Dim prevCaseNumber As String = firstNumRow.ToString + "-" + li.InterestClaimNumber
                    Dim caseNumber As String = Util.GetIntRegex(li.ItemNumber).ToString + "-" + li.InterestClaimNumber

                    AddClaim(accordanceDict, prevCaseNumber, caseNumber, curRow + table.StartRowIndex, dsCred2, cr3, li, False)

                    Dim claim_key As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li.InterestClaimNumber

                    ' The first dataset stored for an interest claim key is kept. SaveData saves
                    ' these datasets in part 3 of queues 3, 10, 43 and 44 and in full imports.
                    If Not Me.dictClaim.ContainsKey(claim_key) Then
                        Me.dictClaim.Add(claim_key, dsCred2)
                    End If

                    _log.WriteLogText(ImportCreditorHelper.RowNumberString(curRow + table.StartRowIndex) + String.Format("Требование по процентам №{0} добавлено в реестр", li.InterestClaimNumber))
                End If

                If sb.Length <> 0 Then
                    _log.WriteLogText(sb.ToString())
                End If

                curRow += 1
                _log.WriteLogText("")
            Next

            _log.WriteLogText("")
            table = Nothing
        End Sub

        ''' <summary>
        ''' Shared by both claim methods: key2 identifies the current row by its own item number,
        ''' and key1 the row its change mark refers to. If an earlier row stored key2, a replacement
        ''' is logged with the old and new item numbers and the entry is removed. The old row is
        ''' also removed from creditorSrc, but only when refresh is True and the table has rows. The
        ''' new row is always added to creditorSrc, and key1 is stored unless it is already present
        ''' or equals "0".
        ''' </summary>
        Private Sub AddClaim(ByVal dictionary As Hashtable, ByVal key1 As String, ByVal key2 As String, ByVal rowNumber As Integer,
            ByVal creditorSrc As CreditorDataSet, ByVal rowClaimDest As DataRow, ByVal Li As CreditorRecord, ByVal refresh As Boolean)
            If dictionary.ContainsKey(key2) Then
                Dim oldrow As CreditorDataSet.CreditorClaimRow = DirectCast(dictionary.Item(key2), CreditorDataSet.CreditorClaimRow)
                _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + " Найдена замена требования №" + Li.ClaimNumber + ", №п/п " + oldrow.number_line.ToString + " на №п/п " + Li.ItemNumber + ".")
                If refresh AndAlso creditorSrc.CreditorClaim.Count > 0 Then
                    creditorSrc.CreditorClaim.RemoveCreditorClaimRow(oldrow)
                End If
                dictionary.Remove(key2)
            End If
            creditorSrc.CreditorClaim.Rows.Add(rowClaimDest)
            If Not dictionary.ContainsKey(key1) AndAlso key1 <> "0" Then
                dictionary.Add(key1, rowClaimDest)
            End If
        End Sub

        ''' <summary>
        ''' Pledge counterpart of AddClaim, with two differences. The superseded pledge row is
        ''' always removed from creditorSrc, and the new row is not added here, so the caller must
        ''' add it afterwards. key1 is stored whenever it is not already present, with no exception
        ''' for "0".
        ''' </summary>
        Private Sub AddClaimPawn(ByVal dictionary As Hashtable, ByVal key1 As String, ByVal key2 As String, ByVal rowNumber As Integer, _
            ByVal creditorSrc As CreditorDataSet, ByVal rowClaimDest As CreditorDataSet.CreditorClaimPawnRow, ByVal Li As CreditorRecord)
            If dictionary.ContainsKey(key2) Then
                Dim oldrow As CreditorDataSet.CreditorClaimPawnRow = DirectCast(dictionary.Item(key2), CreditorDataSet.CreditorClaimPawnRow)
                _log.WriteLogText(String.Format(ImportCreditorHelper.RowNumberString(rowNumber), New Object() {}) + " Найдена замена строки №п/п " + oldrow.number_line.ToString + " на №п/п " + Li.ItemNumber + ".")
                dictionary.Remove(key2)
                creditorSrc.CreditorClaimPawn.RemoveCreditorClaimPawnRow(oldrow)
            End If
            If Not dictionary.ContainsKey(key1) Then
                dictionary.Add(key1, rowClaimDest)
            End If
        End Sub

        ''' <summary>
        ''' Same pattern for repayment history rows: removes the superseded row from creditorSrc and
        ''' leaves adding the new row to the caller.
        ''' </summary>
        Private Sub AddClaimHistory(ByVal dictionary As Hashtable, ByVal key1 As String, ByVal key2 As String, ByVal rowNumber As Integer, _
            ByVal creditorSrc As CreditorDataSet, ByVal rowClaimDest As CreditorDataSet.CreditorClaimHistoryRow, ByVal Li As CreditorRecord)
            If dictionary.ContainsKey(key2) Then
                Dim oldrow As CreditorDataSet.CreditorClaimHistoryRow = DirectCast(dictionary.Item(key2), CreditorDataSet.CreditorClaimHistoryRow)
                _log.WriteLogText(String.Format(ImportCreditorHelper.RowNumberString(rowNumber), New Object() {}) + " Найдена замена строки №п/п " + oldrow.number_line.ToString + " на №п/п " + Li.ItemNumber + ".")
                dictionary.Remove(key2)
                creditorSrc.CreditorClaimHistory.RemoveCreditorClaimHistoryRow(oldrow)
            End If
            If Not dictionary.ContainsKey(key1) Then
                dictionary.Add(key1, rowClaimDest)
            End If
        End Sub

        ''' <summary>
        ''' Pledge table for part 1 of queues 3, 10, 43 and 44. Each row needs its creditor in
        ''' dicCreditor and a dataset for its claim number in dictClaim that contains a claim row
        ''' with that number. It also needs an entry date, a pledge agreement, an amount and an item
        ''' number, and all problems are reported together. A valid row becomes a pledge row in the
        ''' creditor's dataset.
        ''' </summary>
        Private Sub ProcessPawn(ByVal lists As CreditorTables)
            Dim table As ImportCreditorTable = lists.CreditorTableThree

            _log.WriteLogText("Анализ таблицы Сведений о залоговых обязательствах: " + table.KeyWord)

            Dim dictionary As Hashtable = New Hashtable

            Dim curRow As Integer = 0

            For Each row As ArrayList In table.Rows

                Dim rowNumber As Integer = curRow + table.StartRowIndex
                Dim li As CreditorRecord = New CreditorRecord(table, row)
                li.FillFromRows()

                Dim sb As New Text.StringBuilder

                ' Находим заново добавленного кредитора
                Dim key As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li.RegisterNumber
                ' Hashtable.Item yields Nothing for an unknown key, so missing creditors and
                ' claims are reported rather than thrown.
                Dim ds As CreditorDataSet = Me.dicCreditor.Item(key)

                If ds Is Nothing Then
                    sb.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер кредитора залогового обязательства не найден" + Environment.NewLine)
                End If

                ' Находим заново добавленное требование
                Dim key2 As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li.ClaimNumber
                ' For ordinary claims, the dataset stored by ProcessClaim is the creditor's
                ' dataset, so the claim row is searched there.
                Dim ds2 As CreditorDataSet = Me.dictClaim.Item(key2)

                If ds2 Is Nothing Then
                    sb.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования залогового обязательства не найден" + Environment.NewLine)
                End If

                Dim cct As CreditorDataSet.CreditorClaimRow = Nothing

                If ds2 IsNot Nothing Then
                    ' Находим строку требования
                    For Each row2 As CreditorDataSet.CreditorClaimRow In ds2.CreditorClaim.Rows
                        If row2.claim_no = Util.GetIntRegex(li.ClaimNumber) Then
                            cct = row2
                        End If
                    Next

                    If cct Is Nothing Then
                        sb.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования кредитора не найден" + Environment.NewLine)
                    End If
                End If

                ' Проверяем обязательные колонки.. 
                If li.RegisterEntryDate = String.Empty Then
                    sb.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата внесения записи в реестр отсутствует или задана в неправильном формате" + Environment.NewLine)
                End If

                If li.PledgeAgreement = String.Empty Then
                    sb.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найдены реквизиты договора залога" + Environment.NewLine)
                End If

                If Not StringUtil.IsCurrency(li.ClaimAmount) Then
                    sb.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден размер залогового обеспечения" + Environment.NewLine)
                End If

                If Util.GetIntRegex(li.ItemNumber) <= 0 Then
                    sb.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден номер записи залогового обеспечения" + Environment.NewLine)
                End If

                Dim messageError As String = sb.ToString
                ' A row with any error is skipped as a whole; nothing from it is added.
                If sb.ToString <> String.Empty Then
                    _log.WriteLogText(sb.ToString())
                Else
                    ' The pledge row goes into the dataset found by register number, the
                    ' creditor's dataset.
                    Dim cr As CreditorDataSet.CreditorClaimPawnRow = BO.CreditorClaimPawnBO.NewCreditorClaimPawnRow(ds)
                    DBCommon.SetDbValue(cr, "number_line", Util.GetIntRegex(li.ItemNumber), DBCommon.DBTypeEnum.Integer)
                    ' The entry date is passed as the raw cell text here, whereas the claim
                    ' methods first convert it with Parser.GetData.
                    DBCommon.SetDbValue(cr, "date_in", li.RegisterEntryDate, DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(cr, "contract", li.PledgeAgreement, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(cr, "pawn_sum", li.ClaimAmount, DBCommon.DBTypeEnum.Currency)
                    DBCommon.SetDbValue(cr, "note", li.ChangeMark, DBCommon.DBTypeEnum.String)

                    Dim firstNumRow As Long = Parser.GetFirstNumber(li.ChangeMark)

                    ' Keys follow the claim scheme but include the register number. The change
                    ' mark's first number, register number and claim number identify the row
                    ' referred to; the item number, register number and claim number identify this
                    ' row. For example, item 4, creditor 12, claim 7 gives "4-12-7".
                    Dim caseNumber As String = firstNumRow.ToString + "-" + li.RegisterNumber + "-" + li.ClaimNumber
                    Dim accordanceCaseNumber As String = li.ItemNumber + "-" + li.RegisterNumber + "-" + li.ClaimNumber

                    AddClaimPawn(dictionary, caseNumber, accordanceCaseNumber, curRow + table.StartRowIndex, ds, cr, li)

                    ds.CreditorClaimPawn.AddCreditorClaimPawnRow(cr)

                    _log.WriteLogText(String.Format(ImportCreditorHelper.RowNumberString(rowNumber) + "Информация о залоговом обязательстве требования №{0} кредитора №{1} добавлена", li.ClaimNumber, li.RegisterNumber) + Environment.NewLine)
                End If

                _log.WriteLogText("")
                curRow += 1
            Next

            _log.WriteLogText("")
            table = Nothing
        End Sub

        ''' <summary>
        ''' Repayment table for every case except part 3 of the multi-part queues. Each row is
        ''' matched to a claim through dictClaim and its claim number. A valid row adds a history
        ''' row to that claim's dataset, and a non-empty exclusion date marks the claim as excluded.
        ''' If no dataset is stored for the claim key, the row adds nothing and no error is written.
        ''' </summary>
        Private Sub ProcessPay(ByVal lists As CreditorTables)
            Dim table As ImportCreditorTable = lists.CreditorTableFour

            _log.WriteLogText("Анализ таблицы реестра погашений: " + table.KeyWord)

            ' очистка дублирующихся требований.
            Dim dictionary As Hashtable = New Hashtable

            Dim curRow As Integer = 0

            For Each row As ArrayList In table.Rows

                Dim rowNumber As Integer = curRow + table.StartRowIndex
                Dim li2 As CreditorRecord = New CreditorRecord(table, row)
                li2.FillFromRows()

                Dim error_str As New Text.StringBuilder

                ' Проверяем число правильное требование кредитора.
                Dim key As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li2.ClaimNumber
                Dim ds2 As CreditorDataSet = Me.dictClaim.Item(key)

                Dim cct As CreditorDataSet.CreditorClaimRow = Nothing

                If ds2 IsNot Nothing Then
                    ' Several claim rows can share a number, since AddClaim keeps superseded rows.
                    ' The one whose note, the change mark, is empty is preferred; otherwise the
                    ' first match is used.
                    Dim creditorClaimList = ds2.CreditorClaim.Where(Function(x) (x.claim_no = Util.GetIntRegex(li2.ClaimNumber))).ToList

                    If creditorClaimList.Count > 1 Then
                        Dim creditorClaimRow = creditorClaimList.FirstOrDefault(Function(x) x.IsnoteNull() OrElse String.IsNullOrEmpty(x.note))

                        If creditorClaimRow Is Nothing Then
                            cct = creditorClaimList.First
                        Else
                            cct = creditorClaimRow
                        End If
                    ElseIf creditorClaimList.Count = 1 Then
                        cct = creditorClaimList.First
                    End If


                    If cct Is Nothing Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования кредитора не найден" + Environment.NewLine)
                    End If
                End If

                If cct IsNot Nothing Then


                    If Not StringUtil.IsCurrency(li2.ClaimAmount) Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найдена сумма погашения" + Environment.NewLine)
                    End If

                    If li2.RepaymentDate = String.Empty Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата погашения отсутствует или задана в неправильном формате" + Environment.NewLine)
                    End If

                    If li2.RegisterEntryDate = String.Empty Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата внесения записи о погашении отсутствует или задана в неправильном формате" + Environment.NewLine)
                    End If


                    If Util.GetIntRegex(li2.ItemNumber) <= 0 Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден номер записи погашения" + Environment.NewLine)
                    End If

                    If error_str.Length = 0 Then

                        ' The history row joins the dataset stored by ProcessClaim, which is the
                        ' creditor's dataset, so it is saved with that creditor.
                        Dim cr2 As CreditorDataSet.CreditorClaimHistoryRow = BO.CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds2)
                        DBCommon.SetDbValue(cr2, "number_line", Util.GetIntRegex(li2.ItemNumber), DBCommon.DBTypeEnum.Integer)
                        DBCommon.SetDbValue(cr2, "sum_paid", li2.ClaimAmount, DBCommon.DBTypeEnum.Currency)
                        DBCommon.SetDbValue(cr2, "date_paid", li2.RepaymentDate, DBCommon.DBTypeEnum.Date)
                        DBCommon.SetDbValue(cr2, "date_in", li2.RegisterEntryDate, DBCommon.DBTypeEnum.Date)
                        DBCommon.SetDbValue(cr2, "comment", li2.ClaimBasisDocument, DBCommon.DBTypeEnum.String)
                        DBCommon.SetDbValue(cr2, "note", li2.ChangeMark, DBCommon.DBTypeEnum.String)
                        DBCommon.SetDbValue(cr2, "claim_id", Util.FormatGuid(cct.claim_id), DBCommon.DBTypeEnum.Guid)

                        Dim firstNumRow As Long = Parser.GetFirstNumber(li2.ChangeMark)

                        ' Same key scheme as the pledge rows, deduplicated by AddClaimHistory.
                        Dim caseNumber As String = firstNumRow.ToString + "-" + li2.RegisterNumber + "-" + li2.ClaimNumber
                        Dim accordanceCaseNumber As String = li2.ItemNumber + "-" + li2.RegisterNumber + "-" + li2.ClaimNumber

                        AddClaimHistory(dictionary, caseNumber, accordanceCaseNumber, curRow + table.StartRowIndex, ds2, cr2, li2)

                        ' Сохраняем результат...
                        ds2.CreditorClaimHistory.AddCreditorClaimHistoryRow(cr2)
                        _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Погашение требования №{0} на сумму {1} добавлено в реестр", li2.ClaimNumber, li2.ClaimAmount))
                    End If

                    ' The exclusion is applied whenever the claim was found, even if the repayment
                    ' fields above failed validation.
                    If li2.ExclusionDate <> String.Empty Then

                        DBCommon.SetDbValue(cct, "exclude_date", li2.ExclusionDate, DBCommon.DBTypeEnum.Date)
                        DBCommon.SetDbValue(cct, "exclude_reason", li2.ExclusionGrounds, DBCommon.DBTypeEnum.String)

                        _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Требование №{0} исключено из реестра", li2.ClaimNumber))
                    End If
                End If

                If error_str.Length <> 0 Then
                    _log.WriteLogText(error_str.ToString())
                End If

                curRow += 1
                _log.WriteLogText("")
            Next

            _log.WriteLogText("")

            table = Nothing
        End Sub

        ''' <summary>
        ''' Repayment table for interest claims in part 3. The claim dataset comes from dictClaim as
        ''' filled by ProcessClaimSpecial. When a dataset exists but holds no matching claim, the
        ''' row gets both a claim error and an interest-claim error; when no dataset exists, it gets
        ''' only the latter. Dates are checked with IsDate here, not just for emptiness.
        ''' </summary>
        Private Sub ProcessPaySpecial(ByVal lists As CreditorTables)
            Dim table As ImportCreditorTable = lists.CreditorTableFour

            _log.WriteLogText("Анализ таблицы сведений о погашении требований по процентам: " + table.KeyWord)

            ' очистка дублирующихся требований.
            Dim dictionary As Hashtable = New Hashtable

            Dim curRow As Integer = 0
            For Each row As ArrayList In table.Rows

                Dim rowNumber As Integer = curRow + table.StartRowIndex

                Dim li As CreditorRecord = New CreditorRecord(table, row)
                li.FillFromRows()

                Dim error_str As New Text.StringBuilder

                Dim key As String = Me.queueNo.ToString + "_" + Me.part.ToString + "_" + li.ClaimNumber
                Dim ds2 As CreditorDataSet = DirectCast(Me.dictClaim(key), CreditorDataSet)

                Dim cct As CreditorDataSet.CreditorClaimRow = Nothing

                If ds2 IsNot Nothing Then
                    ' If several claim rows share the number, the last one wins.
                    For Each row2 As CreditorDataSet.CreditorClaimRow In DirectCast(ds2.CreditorClaim, DataTable).Rows
                        If row2.claim_no = Util.GetIntRegex(li.ClaimNumber) Then
                            cct = row2
                        End If
                    Next

                    If cct Is Nothing Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования кредитора не найден" + Environment.NewLine)
                    End If
                End If

                If cct Is Nothing Then
                    error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования по процентам не найден" + Environment.NewLine)
                End If

                If error_str.Length = 0 Then
                    ' Проверяем число правильное требование кредитора.

                    If Not StringUtil.IsDate(li.RegisterEntryDate) Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата внесения в реестр записи о погашении не найдена" + Environment.NewLine)
                    End If

                    If Not StringUtil.IsCurrency(li.ClaimAmount) Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Сумма погашения не найдена" + Environment.NewLine)
                    End If

                    If Not StringUtil.IsDate(li.RepaymentDate) Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата погашения не найдена" + Environment.NewLine)
                    End If

                    If Util.GetIntRegex(li.ItemNumber) <= 0 Then
                        error_str.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден номер записи погашения" + Environment.NewLine)
                    End If
                End If

                If error_str.Length = 0 Then


                    ' The history row joins the interest claim's own dataset, so it is saved with
                    ' the part 3 datasets from dictClaim.
                    Dim cr2 As CreditorDataSet.CreditorClaimHistoryRow = BO.CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds2)
                    DBCommon.SetDbValue(cr2, "number_line", Util.GetIntRegex(li.ItemNumber), DBCommon.DBTypeEnum.Integer)
                    DBCommon.SetDbValue(cr2, "sum_paid", li.ClaimAmount, DBCommon.DBTypeEnum.Currency)
                    DBCommon.SetDbValue(cr2, "date_paid", li.RepaymentDate, DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(cr2, "date_in", li.RegisterEntryDate, DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(cr2, "comment", li.ClaimBasisDocument, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(cr2, "note", li.ChangeMark, DBCommon.DBTypeEnum.String)

                    Dim firstNumRow As Long = Parser.GetFirstNumber(li.ChangeMark)

                    Dim caseNumber As String = firstNumRow.ToString + "-" + li.RegisterNumber + "-" + li.ClaimNumber
                    Dim accordanceCaseNumber As String = li.ItemNumber + "-" + li.RegisterNumber + "-" + li.ClaimNumber

                    AddClaimHistory(dictionary, caseNumber, accordanceCaseNumber, curRow + table.StartRowIndex, ds2, cr2, li)

                    ds2.CreditorClaimHistory.AddCreditorClaimHistoryRow(cr2)

                    _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Погашение требования по процентам №{0} на сумму {1} добавлено в реестр", li.ClaimNumber, li.ClaimAmount))
                End If

                ' The exclusion needs a valid date and non-empty grounds, and it is applied even
                ' when the repayment itself was rejected.
                If cct IsNot Nothing AndAlso StringUtil.IsDate(li.ExclusionDate) AndAlso li.ExclusionGrounds <> String.Empty Then


                    DBCommon.SetDbValue(cct, "exclude_date", li.ExclusionDate, DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(cct, "exclude_reason", li.ExclusionGrounds, DBCommon.DBTypeEnum.String)

                    _log.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Требование по процентам №{0} исключено из реестра", li.ClaimNumber))
                End If

                If error_str.Length <> 0 Then
                    _log.WriteLogText(error_str.ToString())
                End If

                curRow += 1

                _log.WriteLogText("")
            Next
            _log.WriteLogText("")

            table = Nothing
        End Sub

        ''' <summary>
        ''' Final stage: in safe mode nothing is written, and in creditor mode the collected
        ''' contacts are created. Otherwise every stored claim of the affected queues and parts is
        ''' deleted, and the datasets built in this run are written with CreateImportData. The claim
        ''' links recorded in dictPrevClaim are then updated. A failure on one dataset is logged,
        ''' and the remaining datasets are still saved.
        ''' </summary>
        Private Function SaveData() As Boolean
            Me.ProcArgs.ProcStep = 2
            Me.ProcArgs.CanCanceled = False

            Me.ProcArgs.Message = "Сохранение полученных результатов..."

            _log.WriteLogText("СОХРАНЕНИЕ ПОЛУЧЕННЫХ РЕЗУЛЬТАТОВ")
            _log.WriteLogText("----------------------------------------------------------------------")
            _log.WriteLogText("")

            If Me.safeMode Then
                _log.WriteLogText("Сохранение отменено, импорт производится в холостом режиме")
                Return True
            Else
                If Me.isImportCreditor Then
                    Me.ProcArgs.Count = 1
                    Me.ProcArgs.Position = 1

                    _log.WriteLogText("Сохранение кредиторов")
                    BO.ContactBO.Create(Me.dsContact, Nothing)
                Else
                    If (Me.queueNo = 3 OrElse Me.queueNo = 10 OrElse Me.queueNo = 43 OrElse Me.queueNo = 44) And Me.part = 3 Then
                        ' Progress counts one step per dataset to save and one per claim link; in
                        ' a full import, queueNo and part hold the last pair set by AnalyseTables.
                        Me.ProcArgs.Count = Me.dictClaim.Values.Count + Me.dictPrevClaim.Count
                    Else
                        Me.ProcArgs.Count = dicCreditor.Values.Count + dictPrevClaim.Count
                        If Me.isFirstCalMeetImported Then
                            Me.ProcArgs.Count += Me.dictClaim.Keys.Count
                        End If
                    End If

                    Me.ProcArgs.Position = 1

                    ' Загружаем существующие данные 
                    Dim queueParts As New List(Of KeyValuePair(Of Long, Long))
                    ' A full import replaces only the pairs for which a table was found in the
                    ' document, while a single import always replaces its own pair.
                    If Me.isFirstCalMeetImported Then
                        queueParts.AddRange(Me.importedQueueParts)
                    Else
                        queueParts.Add(New KeyValuePair(Of Long, Long)(Me.queueNo, Me.part))
                    End If

                    ' Existing claims are loaded for Me.queueNo/Me.part, or for every processed
                    ' queue and part in a full import, and deleted before the new data is written,
                    ' so this replaces the stored data of those queues and parts rather than
                    ' merging into it.
                    Dim crcColl As ArrayList = New ArrayList

                    For Each qp As KeyValuePair(Of Long, Long) In queueParts
                        Dim cr As New CreditorDataSet
                        BO.CreditorClaimBO.GetList(Me.manprocId, CType(qp.Key, Byte),
                            CType(qp.Value, Byte), cr, False, Nothing)

                        For Each rowCredclaim As CreditorDataSet.CreditorClaimRow In cr.CreditorClaim
                            crcColl.Add(rowCredclaim)
                        Next
                    Next

                    ' The procedure row is passed to every CreateImportData call below.
                    Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me.manprocId).ManagerProcedure(0)

                    _log.WriteLogText("Удаление старых данных очереди")
                    ' True when g_IsProPlus is off or the current user is assigned to this
                    ' procedure; the value is handed to CreditorClaimBO.Delete.
                    Dim isProPlusAssigned As Boolean = Not Common.Common.g_IsProPlus _
                                                            OrElse BO.UserProcedureBO.CheckUserProcedure(
                                                                AccessInspector.Instance.User_Id,
                                                                manProcRow.manproc_id)
                    BO.CreditorClaimBO.Delete(crcColl, isProPlusAssigned)

                    _log.WriteLogText("Сохранение данных очереди")

                    ' Part 3 of the multi-part queues saves the interest-claim datasets from
                    ' dictClaim, passing True as the last argument. All other imports save the
                    ' creditor datasets from dicCreditor and pass False.
                    If (Me.queueNo = 3 OrElse Me.queueNo = 10 OrElse Me.queueNo = 43 OrElse Me.queueNo = 44) And Me.part = 3 Then
                        For Each ds As CreditorDataSet In Me.dictClaim.Values
                            Me.ProcArgs.Position += 1
                            Try
                                ' Datasets without claim rows are not written.
                                If ds.CreditorClaim.Count > 0 Then
                                    BO.CreditorClaimBO.CreateImportData(ds, manProcRow, True)
                                End If
                            Catch ex As Exception
                                ' Interest-claim datasets built in ProcessClaimSpecial have no
                                ' CreditorRegistry row, so a failure while saving one is reported
                                ' by its claim number.
                                If DirectCast(ds.CreditorRegistry, DataTable).Rows.Count > 0 Then
                                    _log.WriteLogText(String.Format("Ошибка в кредиторе {0} или в его требованиях",
                                                                     ds.CreditorRegistry(0).creditor_no))
                                Else
                                    _log.WriteLogText(String.Format("Ошибка в требовании по процентам {0}",
                                                                     ds.CreditorClaim(0).claim_no))
                                End If
                                log.Error(ex)
                            End Try
                        Next
                    Else
                        For Each ds As DataSet In Me.dicCreditor.Values
                            Me.ProcArgs.Position += 1
                            Dim ds2 As CreditorDataSet = DirectCast(ds, CreditorDataSet)
                            Try
                                ' A creditor whose dataset received no claim rows is not saved,
                                ' even though its registry row was built.
                                If ds2.CreditorClaim.Count > 0 Then
                                    BO.CreditorClaimBO.CreateImportData(ds2, manProcRow, False)
                                End If
                            Catch ex As Exception
                                If DirectCast(ds2.CreditorRegistry, DataTable).Rows.Count > 0 Then
                                    _log.WriteLogText(String.Format("Ошибка в кредиторе {0} или в его требованиях",
                                                                     ds2.CreditorRegistry(0).creditor_no))
                                    log.Error(ex)
                                End If
                            End Try

                        Next

                        ' In a full import, the part 3 interest claims are saved here as well. The
                        ' "_3_" filter matches keys whose part segment is 3, such as "3_3_15" but
                        ' not "3_1_15". Keys for the other parts point at creditor datasets that
                        ' the loop above has already written.
                        If Me.isFirstCalMeetImported Then
                            Dim prefixKey As String = "_3_"
                            For Each key As String In Me.dictClaim.Keys
                                Me.ProcArgs.Position += 1
                                If key.Contains(prefixKey) Then
                                    Dim ds As CreditorDataSet = DirectCast(Me.dictClaim.Item(key), CreditorDataSet)
                                    Try
                                        If ds.CreditorClaim.Count > 0 Then
                                            BO.CreditorClaimBO.CreateImportData(ds, manProcRow, True)
                                        End If
                                    Catch ex As Exception
                                        If DirectCast(ds.CreditorRegistry, DataTable).Rows.Count > 0 Then
                                            _log.WriteLogText(String.Format("Ошибка в кредиторе {0} или в его требованиях",
                                                                             ds.CreditorRegistry(0).creditor_no))
                                        Else
                                            _log.WriteLogText(String.Format("Ошибка в требовании по процентам {0}",
                                                                             ds.CreditorClaim(0).claim_no))
                                        End If
                                        log.Error(ex)
                                    End Try
                                End If
                            Next
                        End If
                    End If

                    ' Runs after the saves because both claims of each link are read back by id. A
                    ' link within one queue and part updates the previous and next ids, while a
                    ' link across queues or parts only updates the status of the earlier claim.
                    For Each pair In Me.dictPrevClaim
                        Me.ProcArgs.Position += 1

                        Dim prevClaimId As Guid = pair.Key
                        Dim claimId As Guid = pair.Value

                        Dim claimPrev = BO.CreditorClaimBO.GetById(prevClaimId, Nothing)
                        Dim claimCur = BO.CreditorClaimBO.GetById(claimId, Nothing)

                        If claimPrev._queue = claimCur._queue AndAlso claimPrev._part = claimCur._part Then
                            BO.CreditorClaimBO.UpdateClaimNextAndPrevIdForImport(prevClaimId, claimId, Nothing)
                        Else
                            BO.CreditorClaimBO.UpdateClaimStatusForImport(prevClaimId, Nothing)
                        End If

                    Next
                
                End If
            End If

            ' Returns True on every path; errors surface as exceptions caught by StartImport or as
            ' lines in the report.
            Return True
        End Function

    End Class

End Namespace
