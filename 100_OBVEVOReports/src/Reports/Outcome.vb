Imports System.Data
Imports OBVEVO.Data

Namespace Global.Reports

''' <summary>
''' An accounting transaction of the procedure as the registry reports weigh the repayments with it:
''' a repayment whose outcome (or, for a transfer, whose income) is not confirmed does not count.
''' </summary>
Public Class Outcome
    Public Property Id As Guid
    Public Property TransactionType As Integer
    Public Property Amount As Decimal
    Public Property IsConfirmedOutcome As Boolean
    Public Property IsConfirmedIncome As Boolean

    ''' <summary>
    ''' The transactions on the accounts of the procedure. A null confirmation reads as not
    ''' confirmed.
    ''' </summary>
    Public Shared Function GetListByManagerProcedure(conn As IDbConnection, manProcId As Guid) As List(Of Outcome)
        Dim result As New List(Of Outcome)
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "SELECT act.transaction_id, act.transaction_type, act.amount, act.outcome_is_confirmed, act.income_is_confirmed " &
                              "FROM AccountTransaction AS act INNER JOIN Account AS acc ON acc.account_id = act.account_id " &
                              "WHERE acc.manproc_id = @manproc_id"
            Dim p = cmd.CreateParameter()
            p.ParameterName = "@manproc_id"
            p.DbType = DbType.Guid
            p.Value = manProcId
            cmd.Parameters.Add(p)
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    result.Add(New Outcome With {
                        .Id = rdr.GetGuid(0),
                        .TransactionType = If(rdr.IsDBNull(1), 0, rdr.GetInt32(1)),
                        .Amount = If(rdr.IsDBNull(2), 0D, rdr.GetDecimal(2)),
                        .IsConfirmedOutcome = Not rdr.IsDBNull(3) AndAlso rdr.GetBoolean(3),
                        .IsConfirmedIncome = Not rdr.IsDBNull(4) AndAlso rdr.GetBoolean(4)})
                End While
            End Using
        End Using
        Return result
    End Function
End Class

End Namespace
