Imports System.Collections
Imports Npgsql

Namespace BO

    ''' <summary>
    ''' Who else works with the database: the computers connected to it and their connections, so
    ''' that a backup, update or compaction is not started under other users.
    ''' </summary>
    Public NotInheritable Class LegacyBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The computers connected to the database (key) with their number of connections
        ''' (value). PostgreSQL reports its sessions on the database; an Access file gives none (its
        ''' user list needs the Jet engine).
        ''' </summary>
        Public Shared Function GetActiveUserList() As SortedList
            Dim result As New SortedList()
            If Not TypeOf DB.g_Connection Is NpgsqlConnection Then Return result
            Dim table As New DataTable()
            Call New BOQuery().Fill(table,
                "SELECT COALESCE(client_hostname, host(client_addr), 'localhost') AS computer, COUNT(*) AS connections " &
                "FROM pg_stat_activity WHERE datname = current_database() GROUP BY 1 ORDER BY 1")
            For Each row As DataRow In table.Rows
                result(CStr(row("computer"))) = Convert.ToInt32(row("connections"))
            Next
            Return result
        End Function

        ''' <summary>How many computers are connected to the database.</summary>
        Public Shared Function GetActiveUserCount() As Integer
            Return GetActiveUserList().Count
        End Function

        ''' <summary>
        ''' The space (MB) compacting the Access file would free; measuring it needs the Jet engine,
        ''' so this throws NotSupportedException.
        ''' </summary>
        Public Shared Function GetReclaimedSpaceAmount() As Double
            Throw New NotSupportedException("Сжатие базы данных MS Access выполняется ядром Jet, которого нет на этом компьютере.")
        End Function

    End Class

End Namespace
