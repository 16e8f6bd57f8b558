Imports OBVEVO.Data.UserDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The users of the program (UserList): login check, the users of a manager (Pro editions)
    ''' and those without one (the enterprise users of the working groups), their settings.
    ''' </summary>
    Public NotInheritable Class UserBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As UserTableAdapter
            Return New UserTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Public Shared Function GetById(ByVal userId As Guid) As UserDS
            Return GetById(userId, CType(Nothing, IDbTransaction))
        End Function

        Public Shared Function GetById(ByVal userId As Guid, ByVal connection As IDbConnection) As UserDS
            Dim result As New UserDS()
            Adapter(Nothing, connection).FillById(result.User, userId)
            Return result
        End Function

        Public Shared Function GetById(ByVal userId As Guid, ByVal transaction As IDbTransaction) As UserDS
            Dim result As New UserDS()
            Adapter(transaction).FillById(result.User, userId)
            Return result
        End Function

        Public Shared Function GetAll(Optional ByVal connection As IDbConnection = Nothing) As UserDS
            Dim result As New UserDS()
            Adapter(Nothing, connection).Fill(result.User)
            Return result
        End Function

        Public Shared Function GetByLogin(ByVal login As String) As UserDS
            Dim result As New UserDS()
            Adapter().FillByLogin(result.User, login)
            Return result
        End Function

        Public Shared Function GetByManagerId(ByVal managerId As Guid) As UserDS
            Dim result As New UserDS()
            Adapter().FillByManagerId(result.User, managerId)
            Return result
        End Function

        ''' <summary>The users of the working groups: those without a manager of their own.</summary>
        Public Shared Function GetEnterpriseUsers() As UserDS
            Dim result As New UserDS()
            Adapter().FillByHavingManager(result.User, False)
            Return result
        End Function

        ''' <summary>The users each tied to a manager (the single-manager editions).</summary>
        Public Shared Function GetProUsers() As UserDS
            Dim result As New UserDS()
            Adapter().FillByHavingManager(result.User, True)
            Return result
        End Function

        ''' <summary>True when a user has this login and this password hash.</summary>
        Public Shared Function IsValidLoginPassword(ByVal login As String, ByVal passwordHash As String) As Boolean
            If String.IsNullOrEmpty(login) OrElse String.IsNullOrEmpty(passwordHash) Then Return False
            Return Adapter().CountByLoginAndPassword(login, passwordHash) > 0
        End Function

        ''' <summary>A new user row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewContactRow(ByVal ds As UserDS) As UserDS.UserRow
            Dim row As UserDS.UserRow = ds.User.NewUserRow()
            row.user_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Saves the new user of the data set (its first row) and returns its id.</summary>
        Public Shared Function Create(ByVal ds As UserDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As UserDS.UserRow = ds.User(0)
            If row.RowState = DataRowState.Detached Then ds.User.AddUserRow(row)
            If row.user_id = Guid.Empty Then row.user_id = Guid.NewGuid()
            Adapter(transaction).Update(ds.User)
            Return row.user_id
        End Function

        Public Shared Sub Update(ByVal ds As UserDS, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(transaction, connection).Update(ds.User)
        End Sub

        Public Shared Sub Delete(ByVal userId As Guid)
            Dim ds As UserDS = GetById(userId)
            For Each row As UserDS.UserRow In ds.User.ToList()
                row.Delete()
            Next
            Adapter().Update(ds.User)
        End Sub

        ''' <summary>Keeps the user's data exchange settings (the serialized settings text).</summary>
        Public Shared Sub UpdateUserDataExchangeOptions(ByVal userId As Guid, ByVal settings As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumn(userId, "data_exchange_settings", settings)
        End Sub

        ''' <summary>Keeps the moment the user's last data exchange ended.</summary>
        Public Shared Sub UpdateDataExchangeFinish(ByVal finish As Date, ByVal userId As Guid, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(Nothing, connection).UpdateColumn(userId, "data_exchange_finish", finish)
        End Sub

        ''' <summary>Whether saving an outcome opens the form of a new current claim for the user.</summary>
        Public Shared Sub SetOpenCreateFormClaimCur(ByVal userId As Guid, ByVal open As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumn(userId, "open_create_form_claim_cur", open)
        End Sub

    End Class

End Namespace
