Namespace ManagerProcedureTeamDSTableAdapters

    ''' <summary>Reads and writes the specialists the manager engaged in a procedure (ManagerProcedureTeam rows).</summary>
    Public Class ManagerProcedureTeamTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ManagerProcedureTeam", "SELECT T.* FROM ManagerProcedureTeam AS T", "team_id")
        End Sub

        Public Function FillByManProcId(ByVal table As ManagerProcedureTeamDS.ManagerProcedureTeamDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "T.manproc_id = @p0 ORDER BY T.starting_date, T.lastname, T.fullname", manProcId)
        End Function

        Public Function FillById(ByVal table As ManagerProcedureTeamDS.ManagerProcedureTeamDataTable, ByVal teamId As Guid) As Integer
            Return FillWhere(table, "T.team_id = @p0", teamId)
        End Function

        Public Function UpdateColumn(ByVal teamId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE ManagerProcedureTeam SET " & column & " = @p0 WHERE team_id = @p1", value, teamId)
        End Function

    End Class

End Namespace
