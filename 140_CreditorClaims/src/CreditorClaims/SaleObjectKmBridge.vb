' Records the sale of an object as account transactions through a chain of modal dialogs. The user
' first splits the amount in a deposit dialog. The remainder is booked as an income transaction
' and shown in an editor. Only if that editor is confirmed is the deposited part booked as a
' transfer and shown as well. The class also opens an existing transaction in an editor, and shows
' a message box whose Ignore result jumps to the accounting summary section.
Imports GARTARO.Data.CS.DebitorDebt.Model
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class SaleObjectKmBridge : Implements ISaleObjectKMBridge
    Public Function AddTransactionForObjectKM(manProcId As Guid, accountID As Guid, productId As Guid, doAfterSave As Boolean, infoText As String, id As String, documentInfo As String, deposit As Double, Optional isPosted As Boolean = False) As Boolean Implements ISaleObjectKMBridge.AddTransactionForObjectKM
        Using depositForm As New FormWithInputForDepositField(deposit)
        depositForm.ShowDialog()

        ' Ignore counts as going on, just like OK, and any other result returns False with nothing
        ' created. For example, a deposit of 1000 with 200 entered as the deposit gives an income
        ' of 800 and a transfer of 200.
        If depositForm.DialogResult = DialogResult.OK OrElse depositForm.DialogResult = DialogResult.Ignore Then
            Dim incomeSumm As Double = Convert.ToDouble(deposit) - depositForm.SummDeposit

            Dim Details As String = infoText
            Dim incomeDetails As String = String.Empty
            ' With infoText "Lot", id "5" and documentInfo "1000", Details becomes "Lot (5, 1000)". The
            ' transfer text keeps only the id, as " (5)".
            If Not String.IsNullOrEmpty(id) OrElse Not String.IsNullOrEmpty(documentInfo) Then
                Details &= " ("
                If Not String.IsNullOrEmpty(id) Then
                    Details &= id
                    incomeDetails &= " (" & id & ")"
                End If

                If Not String.IsNullOrEmpty(documentInfo) Then
                    Details &= ", " & documentInfo
                End If

                Details &= ")"
            End If

            ' Инсертим в таблицу транзакций
            Dim accDS As AccountDS = AccountTransactionBO.CreateNewIncomeForSaleObject(manProcId, accountID, incomeSumm, Details, productId, doAfterSave, isPosted)
            ' Row 0 is the income transaction created just above, and its own transaction type
            ' sets the editor's mode.
            Using accountTransactionEditor As New AccountTransactionForm(manProcId, accDS.AccountTransaction(0), accDS.AccountTransaction(0).transaction_type, False, False, False, True, Nothing)

            accountTransactionEditor.ShowDialog()
            If accountTransactionEditor.DialogResult = DialogResult.OK Then
                ' The transfer is created only after the income editor returns OK, and only when
                ' the deposit part is positive.
                If depositForm.SummDeposit > 0 Then
                    Dim accTransferDS As AccountDS = AccountTransactionBO.CreateNewTransferForSaleObject(manProcId, accountID, depositForm.SummDeposit, productId, doAfterSave, incomeDetails, isPosted)
                    ' One transfer row opens the editor on that row, several rows open the editor
                    ' on the whole dataset, and zero rows open nothing.
                    If accTransferDS.AccountTransaction.Count = 1 Then
                        Using AccTrEditor As New AccountTransactionForm(manProcId, accTransferDS.AccountTransaction(0), accTransferDS.AccountTransaction(0).transaction_type, False, False, False, True, Nothing)
                        AccTrEditor.ShowDialog()
                        End Using
                    ElseIf accTransferDS.AccountTransaction.Count > 1 Then
                        Using AccTrEditor2 As New AccountTransactionForm(manProcId, accTransferDS, accTransferDS.AccountTransaction(0).transaction_type, False, False, False, True, Nothing)
                        AccTrEditor2.ShowDialog()
                        End Using
                    End If
                End If
            End If
            End Using
            ' True is returned once the deposit dialog was accepted, whatever the transaction
            ' editors returned.
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    Public Sub OpenAccountTransactionForm(formID As Guid, transactionRow As AccountDS.AccountTransactionRow) Implements ISaleObjectKMBridge.OpenAccountTransactionForm
        Using editor = New AccountTransactionForm(formID, transactionRow.transaction_id, transactionRow.account_id, transactionRow.transaction_type, False, False, False, False, Nothing, Nothing, True, Nothing, Nothing, Nothing, False)
        editor.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Показать ссылку выхода
    ''' </summary>
    Public Function OpenMessageboxWithLink() As Boolean Implements ISaleObjectKMBridge.OpenMessageboxWithLink
        Using ff As New FormMessageboxWithLink
        ff.ShowDialog()
        ' Ignore switches the main controller to the accounting summary and returns False; every
        ' other result returns True.
        If ff.DialogResult = DialogResult.Ignore Then
            Dim controller As MainController = CType(AMABaseController.Instance, MainController)
            controller.ShowAccountingSummarySection()
            Return False
        End If : Return True
        End Using
    End Function


End Class
End Namespace
