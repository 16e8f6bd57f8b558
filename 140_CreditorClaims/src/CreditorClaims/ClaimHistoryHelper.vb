' Helpers for the claim payment history held in a CreditorRegistryDS. A modal picker returns the
' chosen history row, two methods compare a history row with a transaction or another row, one
' copies a transaction's payment into a row, and two aggregate over the CreditorClaimHistory
' table. None of them writes to the database. DescribePaymentChanges tests the same two fields
' that SyncPaymentFromTransaction copies, so calling it before the sync describes what the sync
' will change.
Namespace CreditorClaims

    Public Class ClaimHistoryHelper

        Public Shared Function SelectHistoryRow(ByVal dsCreditorReg As OBVEVO.Data.CreditorRegistryDS, ByVal idCreditor As Guid, Optional histId As Guid = Nothing, Optional owner As IWin32Window = Nothing) As ClaimHistoryState
            ' The form is disposed when the Using block ends, so HistRow and NeedAddOutcome are
            ' copied into the result inside it. Any dialog result other than OK returns Nothing.
            Using vForm As New PaymentHistoryForm(dsCreditorReg, idCreditor, histId)
                If vForm.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                    Return New ClaimHistoryState With {
                        .HistRow = vForm.HistRow,
                         .NeedAddOutcome = vForm.NeedAddOutcome
                    }
                End If
            End Using
            Return Nothing
        End Function
        ''' <summary>
        ''' Assigns each field only when it differs, so an unchanged row gets no assignments. The
        ''' sign of the amount is dropped, so amounts of -5000 and 5000 both set sum_paid to 5000.
        ''' </summary>
        Public Shared Sub SyncPaymentFromTransaction(ByVal rowHist As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow, ByVal rowTran As OBVEVO.Data.AccountDS.AccountTransactionRow)
            If rowHist.sum_paid <> Math.Abs(rowTran.amount) Then
                rowHist.sum_paid = Math.Abs(rowTran.amount)
            End If
            If rowHist.date_paid <> rowTran.payment_date Then
                rowHist.date_paid = rowTran.payment_date
            End If
        End Sub

        ''' <summary>
        ''' Uses the same tests as SyncPaymentFromTransaction but reports the transaction's values,
        ''' joined by a comma. An empty string means nothing differs. A differing amount of -1500
        ''' alone yields the amount text with 1500 shown to two decimals with digit grouping.
        ''' </summary>
        Public Shared Function DescribePaymentChanges(ByVal rowHist As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow, ByVal rowTran As OBVEVO.Data.AccountDS.AccountTransactionRow) As String
            Dim bldr As New System.Text.StringBuilder
            If rowHist.sum_paid <> Math.Abs(rowTran.amount) Then
                bldr.AppendFormat("сумма погашения {0:#,0.00} руб.", Math.Abs(rowTran.amount))
            End If
            If rowHist.date_paid <> rowTran.payment_date Then
                If bldr.Length > 0 Then
                    bldr.Append(", ")
                End If
                bldr.AppendFormat("дата погашения {0}", rowTran.payment_date.ToShortDateString)
            End If
            Return bldr.ToString
        End Function

        ''' <summary>
        ''' Reports rowHistActual's values where they differ from rowHistQuery, in the same wording
        ''' and order as DescribePaymentChanges.
        ''' </summary>
        Public Shared Function DescribeHistoryChanges(ByVal rowHistActual As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow, ByVal rowHistQuery As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) As String
            Dim bldr As New System.Text.StringBuilder
            If rowHistActual.sum_paid <> rowHistQuery.sum_paid Then
                bldr.AppendFormat("сумма погашения {0:#,0.00} руб.", rowHistActual.sum_paid)
            End If
            If rowHistActual.date_paid <> rowHistQuery.date_paid Then
                If bldr.Length > 0 Then
                    bldr.Append(", ")
                End If
                bldr.AppendFormat("дата погашения {0}", rowHistActual.date_paid.ToShortDateString)
            End If
            Return bldr.ToString
        End Function
        Public Shared Function GetTotalPaid(ByVal creditorReg As OBVEVO.Data.CreditorRegistryDS) As Decimal
            'Здесь не учитывается удалённые строки при объединении под требований
            Dim overallSum As Decimal = 0
            For Each row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow In
                From rowHist In creditorReg.CreditorClaimHistory
                Where rowHist.RowState <> DataRowState.Deleted
                overallSum = overallSum + row.sum_paid
            Next
            Return overallSum
        End Function

        Public Shared Function GetEarliestPaymentDate(ByVal creditorReg As OBVEVO.Data.CreditorRegistryDS) As Date?
            ' The Any check is needed because Min over an empty sequence of Date throws. With no
            ' rows, or only deleted ones, the result is Nothing.
            If creditorReg.CreditorClaimHistory.Where(Function(rowHist) rowHist.RowState <> DataRowState.Deleted).Any Then
                Return creditorReg.CreditorClaimHistory.Where(Function(rowHist) rowHist.RowState <> DataRowState.Deleted).Min(Function(rowHist) rowHist.date_paid)
            Else
                Return Nothing
            End If
        End Function
    End Class
End Namespace
