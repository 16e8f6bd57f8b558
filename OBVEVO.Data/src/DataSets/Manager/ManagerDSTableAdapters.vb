Namespace ManagerDSTableAdapters

    ''' <summary>Reads and writes the arbitration managers (Manager rows).</summary>
    Public Class ManagerTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Manager", "SELECT M.* FROM Manager AS M", "manager_id")
        End Sub

        Public Function Fill(ByVal table As ManagerDS.ManagerDataTable) As Integer
            Return FillWhere(table, "ORDER BY M.lastname, M.firstname, M.middlename")
        End Function

        Public Function FillById(ByVal table As ManagerDS.ManagerDataTable, ByVal managerId As Guid) As Integer
            Return FillWhere(table, "M.manager_id = @p0", managerId)
        End Function

        Public Function FillByName(ByVal table As ManagerDS.ManagerDataTable, ByVal firstName As String, ByVal middleName As String, ByVal lastName As String) As Integer
            Return FillWhere(table, "M.firstname = @p0 AND M.middlename = @p1 AND M.lastname = @p2", firstName, middleName, lastName)
        End Function

        Public Function Count() As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Manager"))
        End Function

        Public Function GetColumn(ByVal managerId As Guid, ByVal column As String) As Object
            Return Scalar("SELECT " & column & " FROM Manager WHERE manager_id = @p0", managerId)
        End Function

        Public Function UpdateColumn(ByVal managerId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE Manager SET " & column & " = @p0 WHERE manager_id = @p1", value, managerId)
        End Function

    End Class

End Namespace
