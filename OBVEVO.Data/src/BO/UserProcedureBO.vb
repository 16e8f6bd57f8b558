Namespace BO

    ''' <summary>
    ''' Whether a user may work with a procedure: the user has a role in the working group
    ''' (ProjectGroupUserRole) the procedure belongs to (ManagerProcedure.project_group_id).
    ''' </summary>
    Public NotInheritable Class UserProcedureBO

        Private Sub New()
        End Sub

        Public Shared Function CheckUserProcedure(ByVal userId As Guid, ByVal manProcId As Guid) As Boolean
            Return Convert.ToInt64(New BOQuery().Value(
                "SELECT COUNT(*) FROM ProjectGroupUserRole AS R INNER JOIN ManagerProcedure AS MP ON MP.project_group_id = R.project_group_id " &
                "WHERE R.user_id = @p0 AND MP.manproc_id = @p1", userId, manProcId)) > 0
        End Function

        ''' <summary>True when the user may work with one of the debtor's procedures.</summary>
        Public Shared Function CheckUserDeptor(ByVal userId As Guid, ByVal deptorId As Guid) As Boolean
            Return Convert.ToInt64(New BOQuery().Value(
                "SELECT COUNT(*) FROM ProjectGroupUserRole AS R INNER JOIN ManagerProcedure AS MP ON MP.project_group_id = R.project_group_id " &
                "WHERE R.user_id = @p0 AND MP.deptor_id = @p1", userId, deptorId)) > 0
        End Function

    End Class

End Namespace
