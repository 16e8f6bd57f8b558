Namespace BO

    ''' <summary>The debtors a manager has had (ManagerDeptor: one row per manager and debtor).</summary>
    Public NotInheritable Class ManagerDeptorBO

        Private Sub New()
        End Sub

        Public Shared Function IsExist(ByVal managerId As Guid, ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Boolean
            Return Convert.ToInt64(New BOQuery(transaction).Value("SELECT COUNT(*) FROM ManagerDeptor WHERE manager_id = @p0 AND deptor_id = @p1", managerId, deptorId)) > 0
        End Function

        Public Shared Sub Create(ByVal managerId As Guid, ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("INSERT INTO ManagerDeptor (manager_id, deptor_id) VALUES (@p0, @p1)", managerId, deptorId)
        End Sub

    End Class

End Namespace
