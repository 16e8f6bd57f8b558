' Commits an imported batch of account transactions together with their audit logs in one database
' transaction. DoCommit first creates the account through AccountBO.Create, then walks every
' transaction row. For each row it clears the debtor-repayment flag on income rows, checks whether
' an income payer matches a known debtor of the same procedure, and queues a log entry built by
' DescribeTransaction. Logs are saved and rows updated on the same transaction before it is
' committed, so when any step throws, the base class rolls all of it back.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.BLL
Imports System.Data
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports System.Windows.Forms

Namespace App.CreditorImport
Class AccountTransactionCommit
    Inherits TransactionBase


    Protected _objectsHome As OBVEVO.Interop.ObjectsHome

    Sub New(ByVal home As OBVEVO.Interop.ObjectsHome, ByVal connection As IDbConnection)
        MyBase.New(connection)
        _objectsHome = home
    End Sub

    Protected Overrides Sub DoCommit()
        'Process and insert tr
        AccountBO.Create(_objectsHome.ds_account_tr, 0, _transaction)
        ' Account name and procedure id come from the first Account row, so the dataset must hold
        ' at least one; both are reused for every log entry.
        Dim account_name As String = _objectsHome.ds_account_tr.Account(0).account_name
        Dim manproc_id As Guid = _objectsHome.ds_account_tr.Account(0).manproc_id
        Dim logController As New OBVEVO.Data.LogsController

        'проверка, чтобы получить может ли быть указан счёт дебитора в случае отмены погашения
        Dim deptorDebtsDS As DeptorsDebtDS = DeptorDebtsBO.GetByManProcId(manproc_id, _transaction, Nothing)
        Dim canUseDeptorList As Boolean = False

        For Each row As AccountDS.AccountTransactionRow In _objectsHome.ds_account_tr.AccountTransaction
            If row.transaction_type = DBCommon.AccountingTypeEnum.Income Then
                'полученные денежные средства не погашают дебиторку во всех случаях
                row.is_outcome_on_procedure = False
            End If
            If Not row.IspayerNull AndAlso row.transaction_type = DBCommon.AccountingTypeEnum.Income Then
                ' Matching is an exact comparison of the payer string with DebitorName; a single
                ' hit anywhere in the batch is enough to raise the flag.
                Dim deptorsDebtRow As List(Of DeptorsDebtDS.DeptorsDebtRow) = deptorDebtsDS.DeptorsDebt.Where(Function(r) r.DebitorName = row.payer).ToList()
                If deptorsDebtRow.Count > 0 Then
                    canUseDeptorList = True
                End If
            End If
            Dim _log As String = DescribeTransaction(row, account_name)

            logController.AddLogsToRow(row, "Создана запись ", _log, AccessInspector.Instance.User_Id, manproc_id)

        Next
        ' Logs go through the same transaction as the rows, so they are committed or rolled back
        ' together with them.
        logController.SaveLogsToDB(_transaction)

        ' The notice is shown at most once per batch, however many rows matched, and does not stop
        ' the commit.
        If canUseDeptorList Then
            Alert.Info(Nothing, "Обнаружены поступления денежных средств от контрагентов являющихся дебиторами." + _
                       " Если эти поступления являются погашением дебиторской задолженности, то" + _
                       " укажите информацию в соответствующих объектах конкурсной массы")
        End If

        AccountTransactionBO.Update(CType(_objectsHome.ds_account_tr, AccountDS), _transaction)      'Отметка об обработке транзакций
        ' DoCommit commits itself; the base class Commit then commits only if the transaction
        ' still has a Connection.
        _transaction.Commit()                                                 'Подтверждаем все изменения.
    End Sub

    ''' <summary>
    ''' Builds the log text: the account label first, then each non-null, non-empty field as a
    ''' labelled part joined by commas, with notes appended without a label. For account Main with
    ''' docnum 17 and nothing else set, the result is "Счёт: Main, номер документа: 17".
    ''' </summary>
    Public Function DescribeTransaction(tr As AccountDS.AccountTransactionRow, account_name As String) As String
        Dim res = "Счёт: " & account_name

        If Not tr.IsamountNull Then
            If Not String.IsNullOrEmpty(tr.amount) Then res = res & ", сумма: " & tr.amount
        End If
        If Not tr.IsdocnumNull Then
            If Not String.IsNullOrEmpty(tr.docnum) Then res = res & ", номер документа: " & tr.docnum
        End If

        If Not tr.IsdoctypeNull Then
            If Not String.IsNullOrEmpty(tr.doctype) Then res = res & ", тип документа: " & tr.doctype
        End If

        If Not tr.IscategoryNull Then
            If Not String.IsNullOrEmpty(tr.category) Then res = res & ", категория: " & tr.category
        End If
        If Not tr.Ispayment_dateNull Then
            ' The date is rendered in the current culture's short date format.
            res = res & ", дата оплаты: " & tr.payment_date.ToShortDateString
        End If
        If Not tr.IspayerNull Then
            If Not String.IsNullOrEmpty(tr.payer) Then res = res & ", плательщик: " & tr.payer
        End If
        If Not tr.IsnotesNull Then
            If Not String.IsNullOrEmpty(tr.notes) Then res = res & ", " & tr.notes
        End If
        Return res
    End Function

End Class
End Namespace
