Namespace BO

    ''' <summary>
    ''' The key/value settings of the database (SystemTable): VERSION, IDDATABASE, ISENTERPRISE,
    ''' PATHBACKUP, DATEBACKUP …
    ''' </summary>
    Public NotInheritable Class SystemBO

        Private Sub New()
        End Sub

        ''' <summary>The value of a key; the empty string for a missing key or a NULL value.</summary>
        Public Shared Function GetSystemTableValue(ByVal key As String, Optional ByVal connection As IDbConnection = Nothing) As String
            Try
                Dim result As Object = New BOQuery(Nothing, connection).Value("SELECT Value FROM SystemTable WHERE Key = @p0", key)
                Return If(result Is Nothing, String.Empty, Convert.ToString(result))
            Catch ex As Exception
                Throw New BOException("Произошла ошибка при получении значения из системной таблицы", ex)
            End Try
        End Function

        ''' <summary>Sets a key's value, adding the key when the table has none.</summary>
        Public Shared Sub SetSystemTableValue(ByVal key As String, ByVal value As String)
            Try
                BOQuery.InTransaction(Nothing,
                    Sub(tr)
                        Dim query As New BOQuery(tr)
                        If query.Run("UPDATE SystemTable SET Value = @p0 WHERE Key = @p1", value, key) = 0 Then
                            query.Run("INSERT INTO SystemTable (Key, Value) VALUES (@p0, @p1)", key, value)
                        End If
                    End Sub)
            Catch ex As Exception
                Throw New BOException("Произошла ошибка при записи значения в системную таблицу", ex)
            End Try
        End Sub

    End Class

End Namespace
