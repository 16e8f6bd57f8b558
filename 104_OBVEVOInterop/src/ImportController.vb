' Imports inventory data from an Excel file on a worker thread that the ThreadProc base class
' holds. StartImport picks a document parser and a matching worker method by import kind: fixed
' assets, materials or debtor debts. It opens the reader and starts the thread only when the
' parser recognises the file layout. Each worker method wraps LoadData, which reads rows through
' the shared line parser into an import business object, logs bad rows, closes the reader and then
' calls AddItems. Progress and State go through ProcArgs, and the readable log goes through
' LogWriter, whose file name LogFileName returns.
Imports OBVEVO.Common.CS
Imports OBVEVO.Common
Imports log4net

Namespace OBVEVO.Interop

    Public Class ImportController : Inherits Sys.ThreadProc
        Implements IDisposable

        ''' <summary>
        ''' Set from the constructor's ManProcID and passed as the first argument to every import
        ''' business object.
        ''' </summary>
        Private m_User As System.Guid
        Private LogWriter As Common.WriteLog
        Private log4 As ILog = LogManager.GetLogger(GetType(ImportController))
        ''' <summary>
        ''' Set by StartImport and then read by the worker thread through LoadData, so StartImport
        ''' must run first. Dispose clears it.
        ''' </summary>
        Private m_LineParser As InventoryImport.KmImport.FromExcel.Inventory.ILineParser

        Private m_ExcelFileName As String

        Private m_ItemAssistantGroup As Data.ItemGroupDS.ItemGroupRow
        Private m_DocParser As InventoryImport.KmImport.FromExcel.Inventory.IDocParser

        Public Sub New(ByVal ManProcID As System.Guid)
            m_User = ManProcID
        End Sub

        ''' <summary>
        ''' LogWriter is created here, so LogFileName only has a log to report once this has been
        ''' called.
        ''' </summary>
        Public Sub StartImport(ByVal ExcelFileName As String, ByVal SelectKmType As GALRIRIX.KmImport.typeKM, ByVal ItemAssistantGroup As Data.ItemGroupDS.ItemGroupRow)
            ' State stays EndProcess unless the worker thread starts. Only then does it become StartProcess,
            ' which StartImportAndJoin checks.
            MyBase.ProcArgs.State = Sys.State.EndProcess
            LogWriter = New Common.WriteLog
            m_ExcelFileName = ExcelFileName
            m_ItemAssistantGroup = ItemAssistantGroup

            Dim ExcelReader = New InventoryImport.Interop.ExcelReader(ExcelFileName)

            ' Each case pairs a parser with its worker method, so the thread always runs the
            ' import that matches the parser built for the file.
            Select Case SelectKmType
                Case GALRIRIX.KmImport.typeKM.OS
                    m_DocParser = New InventoryImport.KmImport.FromExcel.Inventory.OSDocParser(ExcelReader)
                    MyBase.CurrentThread = New System.Threading.Thread(AddressOf Me.OSImport)

                Case GALRIRIX.KmImport.typeKM.Material
                    m_DocParser = New InventoryImport.KmImport.FromExcel.Inventory.MaterialDocParser(ExcelReader)
                    MyBase.CurrentThread = New System.Threading.Thread(AddressOf Me.MaterialImport)

                Case GALRIRIX.KmImport.typeKM.DebtorDepts
                    m_DocParser = New InventoryImport.KmImport.FromExcel.Inventory.DeptorsDebtsDocParser(ExcelReader)
                    MyBase.CurrentThread = New System.Threading.Thread(AddressOf Me.DeptorsDebtsImport)

                Case Else
                    Alert.NotImplemented()
            End Select

            ' Cancelling is turned off, and none of the worker methods check for it.
            MyBase.ProcArgs.CanCanceled = False
            MyBase.ProcArgs.UseReversInc = True
            MyBase.ProcArgs.UseAutoInc = True
            MyBase.ProcArgs.Count = 5
            MyBase.ProcArgs.Position = 0

            Try
                m_DocParser.DocReader.Open()
                m_LineParser = m_DocParser.GetLineParser

                ' GetLineParser returns Nothing for a layout it does not recognise. The reader is
                ' closed here because no worker will run to close it in LoadData.
                If m_LineParser Is Nothing Then
                    LogWriter.WriteLogText(String.Format("Файл '{0}', с данными для импорта, имеет неизвестный формат.", m_DocParser.DocReader.FileName))
                    LogWriter.WriteLogText("Импорт данных инвентаризации не возможен.")
                    m_DocParser.DocReader.Close()
                Else
                    ' State is set before Start, so a caller that checks right after StartImport
                    ' returns, such as StartImportAndJoin, sees StartProcess even if the thread
                    ' has not yet been scheduled.
                    MyBase.ProcArgs.State = Sys.State.StartProcess
                    MyBase.CurrentThread.Start()
                End If

            Catch ex As System.IO.FileLoadException
                ' A file that cannot be loaded is reported as an unknown format. The thread is
                ' never started, so State stays EndProcess.
                log4.Warn(ex.Message, ex)
                LogWriter.WriteLogText(String.Format("Файл '{0}', с данными для импорта, имеет неизвестный формат.", m_DocParser.DocReader.FileName))
                LogWriter.WriteLogText("Импорт данных инвентаризации не возможен.")

            Catch ex As System.IO.FileNotFoundException
                log4.Warn(ex.Message, ex)
                LogWriter.WriteLogText(String.Format("Файл '{0}', с данными для импорта, не найден.", m_DocParser.DocReader.FileName))

            Catch ex As System.ApplicationException
                ' Only the log file records this case, and the thread is not started.
                LogWriter.WriteLogText(String.Format("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине."))

            End Try
        End Sub

        ''' <summary>
        ''' Blocking variant that returns after the worker finishes. Join is only called when the
        ''' thread was started, because joining a thread that never started throws
        ''' ThreadStateException.
        ''' </summary>
        Public Sub StartImportAndJoin(ByVal ExcelFileName As String, ByVal SelectKmType As GALRIRIX.KmImport.typeKM, ByVal ItemAssistantGroup As Data.ItemGroupDS.ItemGroupRow)
            StartImport(ExcelFileName, SelectKmType, ItemAssistantGroup)
            If MyBase.ProcArgs.State = Sys.State.StartProcess Then
                MyBase.CurrentThread.Join()
            End If
        End Sub

        Private Sub OSImport()
            Try
                LogWriter.WriteLogText("Импорт конкурсной массы начат.")

                ' Both the group name and group_id are read, so the fixed-asset and material
                ' imports need a non-null ItemAssistantGroup. The debtor-debts import never reads
                ' it.
                LogWriter.WriteLogText(String.Format("Импорт объектов основныx средств из файла {0} в группу {1}", Me.m_LineParser.DocParser.DocReader.FileName, m_ItemAssistantGroup.name))
                Dim osImportBO = New OBVEVO.Interop.KmImport.OSImportBO(m_User, Me.m_ItemAssistantGroup.group_id, Nothing)

                osImportBO.logReport = LogWriter
                LoadData(osImportBO, "При добавлении импортированных объектов основных средств, произошла ошибка.")

                LogWriter.WriteLogText("Импорт основных средств завершен.")
                LogWriter.WriteLogText("Импорт конкурсной массы завершен.")
            Finally
                ' Runs even if the import throws, so the state always moves off StartProcess when the
                ' worker ends.
                MyBase.ProcArgs.State = Sys.State.CancelProcess
            End Try
        End Sub


        Private Sub DeptorsDebtsImport()
            Try
                LogWriter.WriteLogText("Импорт конкурсной массы начат.")

                LogWriter.WriteLogText(String.Format("Импорт дебиторской задолженности из файла {0}", m_LineParser.DocParser.DocReader.FileName))
                ' This business object takes only the user, with no target group.
                Dim deptorsDebtsImportBO = New OBVEVO.Interop.KmImport.DeptorsDebtsImportBO(m_User)

                deptorsDebtsImportBO.logReport = LogWriter
                LoadData(deptorsDebtsImportBO, "При добавлении импортированной дебиторской задолженности, произошла ошибка.")

                LogWriter.WriteLogText("Импорт дебиторской задолженности завершен.")
                LogWriter.WriteLogText("Импорт конкурсной массы завершен.")
            Finally
                MyBase.ProcArgs.State = Sys.State.CancelProcess
            End Try
        End Sub

        Private Sub MaterialImport()
            Try
                LogWriter.WriteLogText("Импорт конкурсной массы начат.")

                LogWriter.WriteLogText(String.Format("Импорт данных конкурсной массы из файла {0} в группу {1}", Me.m_LineParser.DocParser.DocReader.FileName, m_ItemAssistantGroup.name))

                Dim materialImportBO = New OBVEVO.Interop.KmImport.MaterialImportBO(m_User, Me.m_ItemAssistantGroup.group_id)
                materialImportBO.logReport = LogWriter
                LoadData(materialImportBO, "При добавлении конкурсной массы произошла ошибка.")

                LogWriter.WriteLogText("Импорт конкурсной массы завершен.")
            Finally
                MyBase.ProcArgs.State = Sys.State.CancelProcess
            End Try

        End Sub

        ''' <summary>
        ''' Works in two phases. First it parses rows until Parse returns Nothing, feeding each item
        ''' to AddKmItem. Then, only if parsing did not fail fatally, it calls AddItems.
        ''' </summary>
        Public Sub LoadData(ByVal KMImportBO As KmImport.BaseKmImportBO, ByVal ErrorMsgAddItems As String)
            Dim CountErr As Integer = 0
            Dim objItem As GALRIRIX.KmImport.IKmItem
            Try
                Do
                    ' A missing required field or a bad format skips only the current row: the
                    ' error is logged with CurIndex and the sheet name, counted, and the loop
                    ' moves on to the next Parse. Clearing Message keeps the previous row's name
                    ' from staying on show.
                    Try
                        objItem = Me.m_LineParser.Parse
                        If objItem Is Nothing Then Exit Do
                        MyBase.ProcArgs.Message = objItem.Name
                        KMImportBO.AddKmItem(objItem)

                    Catch ex As InventoryImport.KmImport.FromExcel.Inventory.EmptyRequiredFieldException
                        LogWriter.WriteLogText(String.Format("Ошибка при обработке строки № {0} лист '{1}', в Excel файле, не заполнено обязательное поле '{2}'.",
                                                     Me.m_LineParser.CurIndex, m_LineParser.DocParser.StartRange.Worksheet.Name, ex.NameRequiredField))
                        CountErr += 1
                        MyBase.ProcArgs.Message = String.Empty

                    Catch ex As FormatException
                        log4.Debug(ex.Message, ex)
                        LogWriter.WriteLogText(String.Format("Ошибка при обработке строки № {0} лист '{1}', в Excel файле, неверный формат данных.",
                                                             Me.m_LineParser.CurIndex, m_LineParser.DocParser.StartRange.Worksheet.Name))
                        CountErr += 1
                        MyBase.ProcArgs.Message = String.Empty

                    End Try

                Loop
            Catch ex As Exception
                ' Any other exception stops the whole import. The early Return skips AddItems, so
                ' nothing parsed so far is added. The Finally block still closes the reader first.
                log4.Error(ex.Message, ex)
                LogWriter.WriteLogText(String.Format("Ошибка при обработке строки № {0}.", m_LineParser.CurIndex))
                LogWriter.WriteLogText(String.Format("При импорте данных инвентаризации произошла ошибка."))

                LogWriter.WriteLogText(String.Format("Дальнейшее продолжение импорта не возможно."))
                LogWriter.WriteLogText(String.Format("Импортированные объекты не добавлены."))

                MyBase.ProcArgs.State = Sys.State.CancelProcess
                Return

            Finally
                ' Runs on every exit from the parse phase: end of data, after skipped rows, or the
                ' fatal early return.
                Me.m_LineParser.DocParser.DocReader.Close()

            End Try

            ' Skipped rows are added to the business object's counters before AddItems. For
            ' example, three rows with empty required fields raise CountError by 3.
            KMImportBO.CountError += CountErr
            KMImportBO.CountImport += CountErr

            Try
                LogWriter.WriteLogText("")

                ' An error here is logged with ErrorMsgAddItems and the exception text and is not
                ' rethrown, so the worker method goes on to write its completion lines.
                KMImportBO.AddItems()

                LogWriter.WriteLogText("")
            Catch ex As Exception
                LogWriter.WriteLogText("")
                LogWriter.WriteLogText(ErrorMsgAddItems)
                LogWriter.WriteLogText(ex.Message)
                log4.Error(ex.Message, ex)

                LogWriter.WriteLogText("")
            End Try
        End Sub


        Public ReadOnly Property LogFileName() As String
            Get
                Return LogWriter.LogFileName
            End Get
        End Property

        ''' <summary>
        ''' Only drops the parser references. The reader itself is closed by LoadData or, for an
        ''' unrecognised layout, by StartImport.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.m_LineParser = Nothing
            Me.m_DocParser = Nothing
        End Sub
    End Class

End Namespace
