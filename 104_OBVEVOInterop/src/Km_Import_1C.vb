' Imports balances of a procedure's asset pool from a running 1C:Enterprise application into local
' business objects. Import opens 1C, and a dialog lets the user pick a type, a date and a target
' group. SetImportData then picks a reader (engine) for that type, and a type-specific method
' builds the receiving object (recipient). Run(message) starts the parameterless Run on a worker
' thread that moves items from engine into recipient while a modal progress dialog blocks the
' caller, and Cancel can pause that worker through _inPause and PauseSignal. After a run that was
' not cancelled, ExcecptionHandle commits the collected items, and once the selection dialog has
' closed, 1C is closed on every path.
Imports OBVEVO.Interop.KmImport
Imports GALRIRIX.KmImport
Imports OBVEVO.Common
Imports GALRIRIX.Interop
Imports OBVEVO.Data
Imports OBVEVO.Common.CS.Sys
Imports System.Threading
Namespace OBVEVO.Interop
    Public Class Km_Import_1c
        Inherits ThreadProc : Implements IDisposable
        ''' <summary>
        ''' One provider per instance; CloseApp1C disposes it at the end of Import.
        ''' </summary>
        Private provider As New App1CProvider
        ''' <summary>
        ''' Reader for the chosen type, set by SetImportData and replaced by ImportCashMoney for its
        ''' second pass.
        ''' </summary>
        Private engine As GALRIRIX.KmImport.BaseImporter
        Private ReadOnly ManProcID As Guid

        Private logRep As New OBVEVO.Common.WriteLog
        Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Km_Import_1c))

        ''' <summary>
        ''' Target group row chosen in the dialog; the material, work-in-process, NDS and OS imports
        ''' read its group_id and, for logging, its name.
        ''' </summary>
        Private dtItemGroup As ItemGroupDS.ItemGroupRow
        Private date_import As Date
        Private Owner As Object
        ''' <summary>
        ''' Receiving object for the current pass: the worker hands it each item through AddKmItem,
        ''' and ExcecptionHandle then calls AddItems on it.
        ''' </summary>
        Private recipient As KmImport.BaseKmImportBO
        ''' <summary>
        ''' Copy of date_import made by Run(message) and read by the worker thread when it calls
        ''' engine.DoQuery.
        ''' </summary>
        Private operationDate As Date

        ''' <summary>
        ''' View is kept as Owner and cast to Form whenever a dialog is shown, so it must be a Form
        ''' or Nothing for those casts to succeed.
        ''' </summary>
        Public Sub New(ByVal View As Object, ByVal ManProcID As Guid)
            Me.ManProcID = ManProcID
            Me.Owner = View
        End Sub
        ''' <summary>
        ''' The result mirrors provider.IsOpen after the attempt; connection errors never escape and
        ''' are only logged.
        ''' </summary>
        Private Function OpenApp1C() As Boolean
            ConnectToApp1C()
            Return provider.IsOpen
        End Function
        ''' <summary>
        ''' Every failure is caught here. An InitializeApp1CException logs its message plus a hint
        ''' that 1C must be installed and not already running; any other exception logs a generic
        ''' start error. Callers learn of the failure only through provider.IsOpen.
        ''' </summary>
        Private Sub ConnectToApp1C()
            Try
                provider.OpenApp1C()
            Catch exp As GALRIRIX.Interop.InitializeApp1CException
                log.Error(exp)
                logRep.WriteLogText(exp.Message)
                logRep.WriteLogText("Проверьте, что программа 1С установлена на компьютере")
                logRep.WriteLogText("и в данный момент не запущена.")
            Catch ex As Exception
                log.Error(ex)
                logRep.WriteLogText("Ошибка при запуске программы 1С.Предприятие!")
            End Try

        End Sub
        ''' <summary>
        ''' Closes only an open session, but disposes the provider in every case, including after a
        ''' failed open.
        ''' </summary>
        Private Sub CloseApp1C()
            If provider.IsOpen Then
                provider.CloseApp1C()
            End If
            provider.Dispose()
        End Sub
        Public Sub Import()
            ' These progress settings are made once per Import and stay in place for every Run
            ' pass that follows.
            ProcArgs.CanCanceled = True
            ProcArgs.UseReversInc = True
            ProcArgs.UseAutoInc = True
            ProcArgs.Count = 5
            ProcArgs.Position = 0

            logRep.WriteLogText("Импорт конкурсной массы из 1С.Предприятие")
            logRep.WriteLogText("")

            ' If 1C did not open, or the group list could not be read, Import returns without
            ' showing the selection dialog.
            OpenApp1C()
            If provider.IsOpen = True Then
                Dim groupList As IList = GetGroupOS()
                If Not groupList Is Nothing Then
                    ' The procedure start date for ManProcID is taken from the first
                    ' ManagerProcedure row and given to the dialog.
                    Dim _start As Date = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(Me.ManProcID).ManagerProcedure(0).procedure_start
                    Dim Frm As New FormMassaImport1C(_start, ManProcID)
                    Frm.Fill1cGroup(groupList)
                    Frm.EndCalculatedРеriod = WorkEndCalculatedPeriod()
                    logRep.WriteLogText("")
                    If Frm.ShowDialog(CType(Owner, Form)) = DialogResult.Cancel Then
                        logRep.WriteLogText("Импорт отменен пользователем.")
                        CloseApp1C()
                        Exit Sub
                    Else
                        Me.date_import = Frm.SelectDate
                        Me.dtItemGroup = Frm.SelectItemAssistantGroup()
                        Try
                            ' SetImportData must run first so that engine is in place before the
                            ' type method calls Run. An unsupported type throws there and lands in
                            ' the Catch below, as do errors from the type methods, and Finally
                            ' then closes 1C.
                            SetImportData(Frm.TypeKmForImport)
                            Select Case Frm.TypeKmForImport
                                Case typeKM.OS : ImportOS(Frm.SelectItem1cGroup)
                                Case typeKM.Money : ImportCashMoney()
                                Case typeKM.Material : NalDS()
                                Case typeKM.WorkInProcess : WorkInProc()
                                Case typeKM.NDS : ImportNDS()
                                Case typeKM.DebtorDepts : DeptorsDebts()
                                Case Else : Alert.NotImplemented()
                            End Select
                        Catch ex As Exception
                            logRep.WriteLogText("В процессе импорта конкурсной массы, произошла ошибка.")
                            logRep.WriteLogText("")
                            logRep.WriteLogText(ex.Message)
                            log.Error(ex.Message, ex)
                        Finally
                            CloseApp1C()
                        End Try
                    End If

                End If
            End If
        End Sub
        Private Function WorkEndCalculatedPeriod() As Date
            ' Reads the end date of the computed accounting totals from the 1C server object;
            ' Import hands it to the selection dialog.
            Dim dt As Date = provider.Server1C.EndOfCalculatedPeriodBT
            logRep.WriteLogText("Получена дата расчитанных бухгалтерских итогов: " + dt.ToLongDateString())

            Return dt
        End Function
        ' Определяет список элементов из 1С прочтение перечеления
        Public Function GetGroupOS() As GALRIRIX.KmImport.IEnumItem()

            ' Reads the 1C enumeration "ГруппыОС" as enum items for the dialog. A COM error is
            ' logged and yields Nothing, which makes Import stop before the dialog.
            Try
                Return GALRIRIX.KmImport.EnumImport1C.ImportEnum("ГруппыОС", Me.provider.Server1C)
            Catch exp As System.Runtime.InteropServices.COMException
                logRep.WriteLogText("Произошла ошибка!")
                logRep.WriteLogText("")
                logRep.WriteLogText(exp.Message)
                logRep.WriteLogText("")
                log.Error(exp.Message, exp)
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Maps each of the six supported types to its reader. Any other value throws
        ''' ApplicationException, which Import catches and logs.
        ''' </summary>
        Public Sub SetImportData(ByVal item As typeKM)
            Select Case item
                Case typeKM.DebtorDepts : Me.engine = New DebtorDeptsImport1C
                Case typeKM.Material : Me.engine = New MaterialImport1C
                Case typeKM.OS : Me.engine = New OSImport1C
                Case typeKM.NDS : Me.engine = New NDSImport1C
                Case typeKM.WorkInProcess : Me.engine = New WorkInProcImport1C
                Case typeKM.Money : Me.engine = New BankMoneyImport1C
                Case Else : Throw New ApplicationException("System error: not supported import argument")
            End Select
        End Sub
        'Импорт денежных средств
        Private Sub ImportCashMoney()
            logRep.WriteLogText("Импорт денежных средств.")
            logRep.WriteLogText("Импорт итогов на " & date_import.ToLongDateString())
            logRep.WriteLogText("")
            Me.recipient = New KmImport.MoneyImportBO(Me.ManProcID, date_import)

            ' The first pass uses the reader set by SetImportData (BankMoneyImport1C). Only if it
            ' returns True does a second pass run with CashMoneyImport1C, and each pass commits
            ' its own items before the next starts.
            Dim retVal As Boolean = Me.Run("денежных средст")
            If retVal Then
                Me.ExcecptionHandle("При добавлении импортированных денежных средств, произошла ошибка.")
                Me.engine = New CashMoneyImport1C
                ' The second pass gets its own receiver instead of reusing the one whose AddItems
                ' just ran.
                Me.recipient = New KmImport.MoneyImportBO(Me.ManProcID, date_import)

                If Me.Run("денежных средст") Then
                    Me.ExcecptionHandle("При добавлении импортированных денежных средств, произошла ошибка.")
                End If
            End If
            logRep.WriteLogText("Импорт денежных средств закончен.")

        End Sub
        ' Импорт Материалов
        Private Sub NalDS()
            logRep.WriteLogText("Импорт материалов.")
            logRep.WriteLogText("Импорт итогов на " + date_import.ToLongDateString())
            logRep.WriteLogText("")

            ' date_import is not passed to this receiver; the date reaches the reader only through
            ' operationDate in Run.
            Me.recipient = New KmImport.MaterialImportBO(Me.ManProcID, Me.dtItemGroup.group_id)

            If Me.Run("материалов") Then
                Me.ExcecptionHandle("При добавлении записи импортированных материалов произошла ошибка.")
            End If

            logRep.WriteLogText("Импорт материалов закончен.")
        End Sub
        ' Импорт объектов незавершенного производства
        Private Sub WorkInProc()

            logRep.WriteLogText("Импорт объектов внеоборотных активов в группу '" & Me.dtItemGroup.name & "'.")
            logRep.WriteLogText("Импорт итогов на " + date_import.ToLongDateString())
            logRep.WriteLogText("")

            Me.recipient = New KmImport.WorkInProcImportBO(Me.ManProcID, Me.dtItemGroup.group_id)

            If Me.Run("внеоборотных активов") Then
                Me.ExcecptionHandle("При добавлении записи о внеоборотных активов произошла ошибка.")
            End If

            logRep.WriteLogText("Импорт внеоборотных активов закончен.")
        End Sub
        Private Sub ImportNDS()
            logRep.WriteLogText(String.Format("Импорт НДС, в группу {0}", Me.dtItemGroup.name))
            logRep.WriteLogText("Импорт итогов на " + date_import.ToLongDateString())
            logRep.WriteLogText("")
            Me.recipient = New KmImport.NDSImportBO(Me.ManProcID, Me.dtItemGroup.group_id)

            If Me.Run("НДС") Then
                Me.ExcecptionHandle("При добавлении записи о НДС, произошла ошибка.")
            End If

            logRep.WriteLogText("Импорт НДС закончен.")
        End Sub
        ' Импорт дебиторской задолженности
        Private Sub DeptorsDebts()
            logRep.WriteLogText("Импорт дебиторской задолженности.")
            logRep.WriteLogText("Импорт итогов на " & date_import.ToLongDateString())
            logRep.WriteLogText("")

            ' Debtor debts take only ManProcID, so neither the chosen group nor date_import is
            ' passed to the receiver.
            Me.recipient = New DeptorsDebtsImportBO(Me.ManProcID)

            If Me.Run("дебиторской задолженности") Then
                Me.ExcecptionHandle("При импорте дебиторской задолженности, произошла ошибка.")
            End If

            logRep.WriteLogText("Импорт дебиторской задолженности закончен.")
        End Sub

        Private Sub ImportOS(ByVal item As GALRIRIX.KmImport.IEnumItem)
            logRep.WriteLogText(String.Format("Импорт объектов основныx средств группы '{0}' из 1С в группу '{1}'", item.Present, Me.dtItemGroup.name))
            logRep.WriteLogText("Импорт итогов на " & date_import.ToLongDateString())
            logRep.WriteLogText("")

            ' The 1C source group picked in the dialog is passed along with the target group.
            Me.recipient = New OSImportBO(Me.ManProcID, Me.dtItemGroup.group_id, item)

            If Me.Run("основных средств") Then
                Me.ExcecptionHandle("При добавлении импортированных объектов основных средств, произошла ошибка.")
            End If

            logRep.WriteLogText("Импорт основных средств закончен.")

        End Sub

        ''' <summary>
        ''' Returns True only when the progress dialog closed without a cancel state and no
        ''' exception was raised in this Try, which covers starting the worker and showing the
        ''' dialog; callers commit the items only on True.
        ''' </summary>
        Private Function Run(ByVal message As String) As Boolean

            ' The receiver writes to the same WriteLog instance, so its messages appear among this
            ' import's lines.
            Me.recipient.logReport = Me.logRep
            Me.operationDate = Me.date_import
            Try
                ' AddressOf Run binds to the parameterless Sub Run, the only overload that fits a
                ' thread start delegate, so the worker loop runs on the new thread.
                CurrentThread = New System.Threading.Thread(AddressOf Run)
                MyBase.Start()

                Dim Frm As New FormProgress("Импорт " & message & " из 1С", Me)
                ' ShowDialog blocks this thread until the dialog closes; the state read next is
                ' whatever the worker's Finally or Cancel set last.
                Frm.ShowDialog(CType(Owner, Form))

                If ProcArgs.State = State.CancelProcess Then
                    logRep.WriteLogText("Импорт " & message & " отменен пользователем.")
                    Return False
                End If
            Catch ex As Exception
                logRep.WriteLogText("При импорте " & message & " произошла ошибка.")
                logRep.WriteLogText("")
                logRep.WriteLogText(ex.Message)
                log.Error(ex.Message, ex)
                logRep.WriteLogText("")
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Gives outside code the WriteLog instance that every message of this import is written
        ''' to.
        ''' </summary>
        Public ReadOnly Property logReport() As OBVEVO.Common.WriteLog
            Get
                Return Me.logRep
            End Get
        End Property

        ''' <summary>
        ''' DoQuery prepares the reader for operationDate, then items are pulled one at a time until
        ''' GetNextKmItem returns Nothing. Pause and cancel are checked both before and after each
        ''' fetch, so an item fetched while a cancel was being confirmed is dropped rather than
        ''' added.
        ''' </summary>
        Private Sub Run()
            Try
                engine.DoQuery(Me.operationDate, provider.Server1C)

                Do
                    If Me._inPause Then
                        Me.PauseSignal.WaitOne()
                    End If
                    If ProcArgs.State = State.CancelProcess Then
                        Exit Sub
                    End If

                    Dim item As GALRIRIX.KmImport.IKmItem = engine.GetNextKmItem()
                    If item Is Nothing Then Exit Do

                    If Me._inPause Then
                        Me.PauseSignal.WaitOne()
                    End If
                    If ProcArgs.State = State.CancelProcess Then
                        Exit Sub
                    End If

                    ProcArgs.Message = item.Name
                    Me.recipient.AddKmItem(item)

                Loop
            Finally
                ' Runs on normal end, cancel and exception alike. A confirmed cancel keeps its
                ' state, so the caller still sees it after the progress dialog closes.
                If ProcArgs.State <> State.CancelProcess Then ProcArgs.State = OBVEVO.Common.CS.Sys.State.EndProcess
            End Try
        End Sub
        ''' <summary>
        ''' Commits the collected items with AddItems. Any failure is logged with the caller's
        ''' message and swallowed, so work goes on: after a failed bank commit, ImportCashMoney
        ''' still runs its cash pass.
        ''' </summary>
        Private Sub ExcecptionHandle(ByVal message As String)
            Try

                logRep.WriteLogText("")
                Me.recipient.AddItems()
                logRep.WriteLogText("")

            Catch exp As Exception
                logRep.WriteLogText(message)
                logRep.WriteLogText("")
                logRep.WriteLogText(exp.Message)
                log.Error(exp.Message, exp)
                logRep.WriteLogText("")
            End Try
        End Sub
        ''' <summary>
        ''' While True, the worker blocks on PauseSignal at its next check, which holds it still
        ''' while Cancel's confirmation dialog is open.
        ''' </summary>
        Private _inPause As Boolean = False
        ''' <summary>
        ''' Shared by all instances; as an AutoResetEvent it lets one WaitOne through per Set and
        ''' then resets.
        ''' </summary>
        Private Shared PauseSignal As EventWaitHandle = New AutoResetEvent(False)

        ''' <summary>
        ''' Pauses the worker, asks for confirmation and, on Yes, sets CancelProcess, so the worker
        ''' exits at its next check and Run(message) returns False. The pause flag is cleared and
        ''' the event set whatever the answer, so a waiting worker resumes.
        ''' </summary>
        Public Overrides Sub Cancel(ByVal form As System.Windows.Forms.Form)
            Me._inPause = True
            Me.ThreadCanceled = Alert.YesNo(form, "Вы действительно хотите прервать процесс?")
            If Me.ThreadCanceled Then
                ProcArgs.State = OBVEVO.Common.CS.Sys.State.CancelProcess
            End If
            Me._inPause = False
            PauseSignal.Set()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

        End Sub
    End Class
End Namespace
