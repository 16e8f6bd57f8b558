' Helpers for creditor-claim payment history: they copy a bank transaction's paid amount and date
' into a history row, describe such changes as Russian text, open the payment-history dialog and
' total the non-deleted history rows. The describing functions compare the same fields that
' ApplyPaymentToHistory writes, so BuildPaymentChangeText must run before ApplyPaymentToHistory;
' once the values are copied it finds no difference. All members are shared and keep no state, so
' they work only on the rows and datasets passed in.
Imports OBVEVO.Data
Imports System.Text
Namespace ManagerProcedureForms
''' <summary>
''' Точки входа для методов работы с Журналом изменений.
''' </summary>
Public Class ClaimHistoryHelper

#Region "Сообщение обновления"

    ''' <summary>
    ''' Stores the absolute transaction amount, so a negative amount such as -1500.00 is kept as
    ''' 1500.00. Each field is assigned only when it differs, so a field that already matches is not
    ''' written.
    ''' </summary>
    Public Shared Sub ApplyPaymentToHistory(historyRow As CreditorRegistryDS.CreditorClaimHistoryRow,
                           transactionRow As AccountDS.AccountTransactionRow)

        If historyRow.sum_paid <> Math.Abs(transactionRow.amount) Then
            historyRow.sum_paid = Math.Abs(transactionRow.amount)
        End If

        If historyRow.date_paid <> transactionRow.payment_date Then
            historyRow.date_paid = transactionRow.payment_date
        End If

    End Sub


    ''' <summary>
    ''' Returns an empty string when neither field differs. When both differ, the parts are joined
    ''' with ", ": the amount uses "#,0.00" with the current culture's separators and the date uses
    ''' the current culture's short date format.
    ''' </summary>
    Public Shared Function BuildPaymentChangeText(historyRow As CreditorRegistryDS.CreditorClaimHistoryRow,
                               transactionRow As AccountDS.AccountTransactionRow) As String

        Dim text As New StringBuilder()
        If historyRow.sum_paid <> Math.Abs(transactionRow.amount) Then
            text.AppendFormat("сумма погашения {0:#,0.00} руб.", Math.Abs(transactionRow.amount))
        End If

        If historyRow.date_paid <> transactionRow.payment_date Then
            If text.Length > 0 Then
                text.Append(", ")
            End If
            text.AppendFormat("дата погашения {0}", transactionRow.payment_date.ToShortDateString())
        End If

        Return text.ToString()
    End Function


    ''' <summary>
    ''' Reports historyRow's own values for each field that differs from otherRow, using the same
    ''' wording and order as BuildPaymentChangeText, and returns an empty string when both fields
    ''' match.
    ''' </summary>
    Public Shared Function DescribePaymentDifference(historyRow As CreditorRegistryDS.CreditorClaimHistoryRow,
                               otherRow As CreditorRegistryDS.CreditorClaimHistoryRow) As String

        Dim text As New StringBuilder()
        If historyRow.sum_paid <> otherRow.sum_paid Then
            text.AppendFormat("сумма погашения {0:#,0.00} руб.", historyRow.sum_paid)
        End If

        If historyRow.date_paid <> otherRow.date_paid Then
            If text.Length > 0 Then
                text.Append(", ")
            End If
            text.AppendFormat("дата погашения {0}", historyRow.date_paid.ToShortDateString())
        End If

        Return text.ToString()
    End Function


#End Region


    ''' <param name="registry">Реестр требований.</param>
    Public Shared Function ShowClaimHistoryDialog(registry As OBVEVO.Data.CreditorRegistryDS, claimId As Guid, Optional relatedId As Guid = Nothing, Optional owner As IWin32Window = Nothing) As ClaimHistoryState

        ' relatedId left unset reaches the form as Guid.Empty; the Using block disposes the form
        ' even when the dialog is cancelled.
        Using dialog As New PaymentHistoryForm(registry, claimId, relatedId)
            If dialog.ShowDialog(owner) = DialogResult.OK Then

                Return New ClaimHistoryState With {
                    .HistRow = dialog.HistRow,
                    .NeedAddOutcome = dialog.NeedAddOutcome
                }
            End If
        End Using

        ' Any result other than OK, including closing the window, yields Nothing, so callers must
        ' check for it.
        Return Nothing
    End Function


    ''' <summary>
    ''' Deleted rows are skipped because reading current values from a deleted DataRow throws; with
    ''' no remaining rows the sum is 0.
    ''' </summary>
    Public Shared Function SumPaidAmounts(registry As OBVEVO.Data.CreditorRegistryDS) As Decimal
        Return (From row As CreditorRegistryDS.CreditorClaimHistoryRow In registry.CreditorClaimHistory
         Where Not (row.RowState = DataRowState.Deleted)
         ).Sum(Function(row) row.sum_paid)
    End Function

    Public Shared Function GetEarliestPaymentDate(registry As OBVEVO.Data.CreditorRegistryDS) As Date?
        ' The Any check is needed because Min over an empty sequence of non-nullable dates throws
        ' InvalidOperationException.
        If (From row As CreditorRegistryDS.CreditorClaimHistoryRow In registry.CreditorClaimHistory
            Where Not (row.RowState = DataRowState.Deleted)
            ).Any Then
            Return (From row As CreditorRegistryDS.CreditorClaimHistoryRow In _
                                registry.CreditorClaimHistory Where Not (row.RowState = DataRowState.Deleted)
             ).Min(Function(row) row.date_paid)
        End If
        Return Nothing
    End Function

End Class
End Namespace
