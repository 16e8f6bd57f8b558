Namespace UserDSTableAdapters

    ''' <summary>Reads and writes the users of the program (UserList rows).</summary>
    Public Class UserTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("UserList", "SELECT U.* FROM UserList AS U", "user_id")
        End Sub

        Public Function Fill(ByVal table As UserDS.UserDataTable) As Integer
            Return FillWhere(table, "ORDER BY U.login")
        End Function

        Public Function FillById(ByVal table As UserDS.UserDataTable, ByVal userId As Guid) As Integer
            Return FillWhere(table, "U.user_id = @p0", userId)
        End Function

        Public Function FillByLogin(ByVal table As UserDS.UserDataTable, ByVal login As String) As Integer
            Return FillWhere(table, "U.login = @p0", login)
        End Function

        Public Function FillByManagerId(ByVal table As UserDS.UserDataTable, ByVal managerId As Guid) As Integer
            Return FillWhere(table, "U.manager_id = @p0 ORDER BY U.login", managerId)
        End Function

        ''' <summary>The users with a manager of their own (withManager) or without one.</summary>
        Public Function FillByHavingManager(ByVal table As UserDS.UserDataTable, ByVal withManager As Boolean) As Integer
            Return FillWhere(table, "U.manager_id IS " & If(withManager, "NOT NULL", "NULL") & " ORDER BY U.login")
        End Function

        Public Function CountByLoginAndPassword(ByVal login As String, ByVal passwordHash As String) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM UserList WHERE login = @p0 AND password = @p1", login, passwordHash))
        End Function

        ''' <summary>Sets one column of a user's row.</summary>
        Public Function UpdateColumn(ByVal userId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE UserList SET " & column & " = @p0 WHERE user_id = @p1", value, userId)
        End Function

    End Class

End Namespace
