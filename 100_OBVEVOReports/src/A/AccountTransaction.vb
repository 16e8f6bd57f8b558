' Loads the claim-linked money operations of one debtor procedure. Get runs the query from
' GetChildGuidsSql with the procedure id as @manproc_id. Each row the reader returns becomes an
' AccountTransaction through the constructor, which maps columns by name. Any failure is rethrown
' as a BOException that keeps the original exception as inner.
Imports OBVEVO.Reports
Imports System.Text
Imports System.Data
Imports OBVEVO.Data

Namespace Global.A
    Friend Class AccountTransaction

        Public Property Id As Guid
        Public Property TransactionType As Integer
        Public Property CurClaimId As Guid?
        Public Property IsConfirmedOutcome As Boolean

        ''' <summary>
        ''' Статус конфимации поступления
        ''' </summary>
        ''' <returns></returns>
        Public Property IsConfirmedIncome As Boolean

        Public Property Amount As Decimal

        ''' <summary>
        ''' The constructor copies only the known, non-null columns. A NULL leaves the default in
        ''' place: Guid.Empty, 0, False, or Nothing for CurClaimId. Unlisted columns are ignored, so
        ''' the extra columns from "act.*" do no harm. transaction_type is read as Int32 and amount
        ''' as Decimal, so the column types must match.
        ''' </summary>
        Public Sub New(reader As IDataReader)

            For i = 0 To reader.FieldCount - 1

                If reader.IsDBNull(i) Then Continue For
                Select Case reader.GetName(i)
                    Case "transaction_id"
                        Id = reader.GetGuid(i)
                    Case "transaction_type"
                        TransactionType = reader.GetInt32(i)
                    Case "cur_claim_id"
                        CurClaimId = reader.GetGuid(i)
                    Case "outcome_is_confirmed"
                        IsConfirmedOutcome = reader.GetBoolean(i)
                    Case "income_is_confirmed"
                        IsConfirmedIncome = reader.GetBoolean(i)
                    Case "amount"
                        Amount = reader.GetDecimal(i)
                    Case Else
                        Continue For
                End Select

            Next

        End Sub

        ''' <summary>
        '''Получение денежных опреаций связанных с требованием по идентификатору процедуры должника
        ''' </summary>
        ''' <param name="connection"></param>
        ''' <param name="manProcId"></param>
        ''' <returns></returns>
        Public Shared Function [Get](connection As IDbConnection, manProcId As Guid) As List(Of AccountTransaction)
            ' The connection is used as given and is never opened or closed here, so the caller
            ' supplies it ready for ExecuteReader.
            Try
                Dim resolt As New List(Of AccountTransaction)
                Using cmd = connection.CreateCommand
                    cmd.CommandText = GetChildGuidsSql()
                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid)
                    ' The reader is disposed before the list is returned. A query with no matching
                    ' rows yields an empty list.
                    Using rdr = cmd.ExecuteReader
                        While rdr.Read()
                            resolt.Add(New AccountTransaction(rdr))
                        End While
                    End Using
                    Return resolt
                End Using
            Catch ex As Exception
                ' Any error, including SQL or type-conversion errors from the constructor, is
                ' wrapped with the same message.
                Throw New BOException("Произошла ошибка при получении денежных операций связанных с требованием", ex)
            End Try

        End Function

        Private Shared Function GetChildGuidsSql() As String
            Dim retSql As New StringBuilder
            retSql.AppendLine("SELECT act.* ")
            retSql.AppendLine("FROM AccountTransaction AS act ")
            ' Because of the manproc_id equality in WHERE, transactions with no matching Account
            ' row never pass the filter.
            retSql.AppendLine("LEFT JOIN Account AS acc ON acc.account_id = act.account_id ")
            ' Rows of transaction type 5 and rows with no current claim are excluded.
            retSql.AppendLine("WHERE act.transaction_type <> 5 AND act.cur_claim_id IS NOT NULL AND acc.manproc_id=@manproc_id")

            Return retSql.ToString
        End Function

    End Class
End Namespace
