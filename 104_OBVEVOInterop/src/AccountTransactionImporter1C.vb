Imports GALRIRIX.Interop.Application1C
Imports GALRIRIX.Interop.Application1C.Interfaces
Imports GALRIRIX.Interop.Application1C.Objects
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.Sys
Imports log4net

Namespace OBVEVO.Interop
    ''' <summary>
    ''' Imports the incomes and expenses of one procedure from the 1C:Enterprise ledger: every entry
    ''' of the period on the chosen 1C account (50.1 cash, 51 bank account, 71 accountable persons)
    ''' becomes an income of the program's account when the 1C account is debited and an expense
    ''' when it is credited. What was imported and skipped is written to the import log.
    ''' </summary>
    Public Class AccountTransactionImporter1C
        Inherits ThreadProc

        ''' <summary>The 1C accounts in the order of the import form's list (its Account1CId is the index).</summary>
        Private Shared ReadOnly Accounts1C As String() = {"50.1", "51", "71"}

        Private ReadOnly log As ILog = LogManager.GetLogger(GetType(AccountTransactionImporter1C))
        Private ReadOnly m_writeLog As New WriteLog
        Private ReadOnly _manProcId As Guid
        Private ReadOnly _debtorId As Guid
        Private m_1C As IServer1C
        Private _dateStart, _dateEnd As Date
        Private _account1C As String
        Private _accountId, _deptorAccountId As Guid
        Private _countIncome, _countOutcome As Integer

        Public Sub New(ByVal manProcId As Guid, ByVal debtorId As Guid)
            _manProcId = manProcId
            _debtorId = debtorId
        End Sub

        Public ReadOnly Property LogFileName() As String
            Get
                Return m_writeLog.LogFileName
            End Get
        End Property

        ''' <summary>
        ''' Opens 1C, reads the entries on the worker thread behind a modal progress dialog and closes
        ''' 1C again. Returns True only when the import ran to its end.
        ''' </summary>
        Public Function Import(ByVal owner As Form, ByVal dateStart As Date, ByVal dateEnd As Date, ByVal account1CId As Long,
                               ByVal accountId As Guid, ByVal deptorAccountId As Guid) As Boolean
            _dateStart = dateStart
            _dateEnd = dateEnd
            _account1C = Accounts1C(CInt(account1CId))
            _accountId = accountId
            _deptorAccountId = deptorAccountId
            m_writeLog.WriteLogText(String.Format("Импорт расходов/доходов из 1С по счету {0} за период с {1:d} по {2:d}:", _account1C, dateStart, dateEnd))
            m_writeLog.WriteLogText("")
            Try
                m_1C = New Server1C()
                If Not m_1C.Initialize(False) Then
                    m_writeLog.WriteLogText("Не удалось инициализировать объект 1С.Предприятие")
                    m_writeLog.WriteLogText("Импорт из 1С закончен.")
                    Return False
                End If
                owner.Update()
                Dim progress As New FormProgress("Импорт расходов/доходов из 1С", Me)
                CurrentThread = New Threading.Thread(AddressOf DoImport)
                Start()
                progress.ShowDialog(owner)
            Catch ex As Exception
                log.Error(ex.Message, ex)
                m_writeLog.WriteLogText(ex.Message)
            Finally
                If m_1C IsNot Nothing Then CType(m_1C, IDisposable).Dispose()
                m_1C = Nothing
            End Try
            Return ProcArgs.State = State.EndProcess
        End Function

        Private Sub DoImport()
            ProcArgs.UseReversInc = True
            ProcArgs.UseAutoInc = True
            ProcArgs.Count = 20
            ProcArgs.Position = 0
            _countIncome = 0
            _countOutcome = 0
            Try
                Dim ds As AccountDS = BO.AccountBO.GetAll(_manProcId, Nothing, Nothing)
                Dim oper As IOperation = m_1C.CreateOperation()
                If oper.SelectOpers(_dateStart, _dateEnd) Then
                    Do While oper.GetOper()
                        oper.SelectEntries()
                        Do While oper.GetEntry()
                            AddEntry(ds, oper)
                        Loop
                    Loop
                End If
                BO.AccountTransactionBO.Update(ds)
                ProcArgs.State = State.EndProcess
            Catch ex As Exception
                Me.ErrorThread(ex)
            Finally
                m_writeLog.WriteLogText("")
                m_writeLog.WriteLogText("Импортировано доходов: " & _countIncome.ToString())
                m_writeLog.WriteLogText("Импортировано расходов: " & _countOutcome.ToString())
                If ProcArgs.State = State.ErrorProcess Then
                    m_writeLog.WriteLogText(Me.ThreadException.Message)
                    m_writeLog.WriteLogText("Импорт из 1С закончен.")
                Else
                    m_writeLog.WriteLogText("Импорт из 1С успешно закончен.")
                End If
            End Try
        End Sub

        ''' <summary>An entry debiting the chosen account is an income, one crediting it an expense; other entries are skipped.</summary>
        Private Sub AddEntry(ByVal ds As AccountDS, ByVal oper As IOperation)
            Dim transactionType As DBCommon.AccountingTypeEnum
            If IsChosenAccount(oper.Debit) Then
                transactionType = DBCommon.AccountingTypeEnum.Income
                _countIncome += 1
            ElseIf IsChosenAccount(oper.Credit) Then
                transactionType = DBCommon.AccountingTypeEnum.Outcome
                _countOutcome += 1
            Else
                Return
            End If
            Dim row As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(ds)
            row.account_id = _accountId
            If _deptorAccountId <> Guid.Empty Then row.deptor_account_id = _deptorAccountId
            row.transaction_type = transactionType
            row.amount = If(transactionType = DBCommon.AccountingTypeEnum.Outcome, -CDec(oper.Sum), CDec(oper.Sum))
            row.transaction_date = oper.OperDate.Date
            row.payment_date = oper.OperDate
            row.payment_basing = oper.Description
            row.author = AccessInspector.Instance.User_Id
            ds.AccountTransaction.AddAccountTransactionRow(row)
            m_writeLog.WriteLogText(String.Format("{0:d} {1} {2:N2} {3}", oper.OperDate,
                                                  If(transactionType = DBCommon.AccountingTypeEnum.Income, "доход", "расход"), oper.Sum, oper.Description))
        End Sub

        ''' <summary>The chosen account and its sub-accounts: "51" matches "51" and "51.1", not "510".</summary>
        Private Function IsChosenAccount(ByVal side As IDebitCredit) As Boolean
            If side Is Nothing OrElse side.Account Is Nothing Then Return False
            Dim code As String = side.Account.Code
            Return code IsNot Nothing AndAlso (code.Trim() = _account1C OrElse code.Trim().StartsWith(_account1C & "."))
        End Function
    End Class
End Namespace
