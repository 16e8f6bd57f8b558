Imports System.Data.OleDb
Imports Npgsql
Imports OBVEVO.Common

''' <summary>
''' The program's one global database connection and the checks of the database it points at.
''' The connection is opened from the settings file (DBTYPE "PG": PostgreSQL through Npgsql,
''' DBTYPE "MA": an MS Access file through Jet OLE DB, which has no Linux driver).
''' </summary>
Public Module DB

    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DB))

    ''' <summary>The connection every BO and form works through.</summary>
    Public g_Connection As IDbConnection

    ''' <summary>The kind of server behind a connection or named by the settings.</summary>
    Public Enum DBConnectionType
        None = 0
        MSAccess = 1
        PostgreSQL = 2
    End Enum

    ''' <summary>
    ''' The state of the database the settings point at, as GetStatusDB finds it. Ok and
    ''' UpdateNeeded are the two states the program can work with (the second after the update
    ''' wizard); NewDatabase is a reachable database without the program's tables.
    ''' </summary>
    Public Enum StatusDB
        ConnectionError = 0
        NotExist = 1
        Ok = 2
        NewDatabase = 3
        UpdateNeeded = 4
        OldVersion = 5
        WrongCredentials = 6
        NoAccess = 7
    End Enum

    ''' <summary>The server kind the settings name (DBTYPE).</summary>
    Public ReadOnly Property GConnectionType As DBConnectionType
        Get
            Select Case Settings.Instance.DBConnectionType
                Case "PG" : Return DBConnectionType.PostgreSQL
                Case "MA" : Return DBConnectionType.MSAccess
                Case Else : Return DBConnectionType.None
            End Select
        End Get
    End Property

    Public Function GetConnectionType(ByVal connection As IDbConnection) As DBConnectionType
        If TypeOf connection Is NpgsqlConnection Then Return DBConnectionType.PostgreSQL
        If TypeOf connection Is OleDbConnection Then Return DBConnectionType.MSAccess
        Return DBConnectionType.None
    End Function

    ''' <summary>A new, closed connection built from the settings.</summary>
    Public Function GetConnectionByConfig() As IDbConnection
        Select Case GConnectionType
            Case DBConnectionType.PostgreSQL
                Return New NpgsqlConnection(GetPostgreSqlConnectionString())
            Case DBConnectionType.MSAccess
                Return GetMSAccessConnection(Settings.Instance.AConnectedDBPath)
            Case Else
                Throw New NotSupportedException("Данный тип подключения не поддерживается.")
        End Select
    End Function

    ''' <summary>A new, closed connection to a PostgreSQL database given by its server, port, name, user, password and SSL.</summary>
    Public Function GetPostgresqlConnection(ByVal server As String, ByVal port As String, ByVal database As String, ByVal user As String, ByVal password As String, ByVal ssl As Boolean) As IDbConnection
        Dim builder As New NpgsqlConnectionStringBuilder() With {.Host = server, .Database = database, .Username = user, .Password = password,
            .SslMode = If(ssl, SslMode.Require, SslMode.Disable), .CommandTimeout = 0}
        Dim number As Integer
        If Integer.TryParse(port, number) Then builder.Port = number
        Return New NpgsqlConnection(builder.ToString())
    End Function

    ''' <summary>Makes the program work on a local copy of the MS Access database (the settings' REPLICADBPATH).</summary>
    Public Sub SetLocalDBPath(ByVal dbPath As String)
        Settings.Instance.SetLocalDBPath(dbPath)
    End Sub

    Public Function GetMSAccessConnection(ByVal dbPath As String, Optional ByVal compactMode As Boolean = False) As IDbConnection
        Return New OleDbConnection(GetMSAccessConnectionString(dbPath, compactMode))
    End Function

    Public Sub OpenDbConnection(ByVal connection As IDbConnection)
        If connection.State <> ConnectionState.Open Then connection.Open()
    End Sub

    ''' <summary>
    ''' Opens g_Connection from the settings. Returns False when it cannot be opened and
    ''' throwOnError is False; with throwOnError the failure propagates.
    ''' </summary>
    Public Function OpenDatabaseConnectionBySettingsConfig(Optional ByVal throwOnError As Boolean = True) As Boolean
        Try
            CloseDatabaseConnection()
            g_Connection = GetConnectionByConfig()
            g_Connection.Open()
            Return True
        Catch ex As Exception
            log.Error("Не удалось открыть подключение к базе данных", ex)
            CloseDatabaseConnection()
            If throwOnError Then Throw
            Return False
        End Try
    End Function

    ''' <summary>Opens g_Connection on an Access file (the update works on a copy this way).</summary>
    Public Function OpenMSAccessDataBaseConnection(ByVal dbPath As String, Optional ByVal compactMode As Boolean = False, Optional ByVal throwOnError As Boolean = True) As Boolean
        Try
            CloseDatabaseConnection()
            g_Connection = GetMSAccessConnection(dbPath, compactMode)
            g_Connection.Open()
            Return True
        Catch ex As Exception
            log.Error("Не удалось открыть базу данных " & dbPath, ex)
            CloseDatabaseConnection()
            If throwOnError Then Throw
            Return False
        End Try
    End Function

    ''' <summary>Closes and drops the global connection.</summary>
    Public Sub CloseDatabaseConnection()
        CloseDatabaseConnection(g_Connection)
        g_Connection = Nothing
    End Sub

    Public Sub CloseDatabaseConnection(ByVal connection As IDbConnection)
        If connection Is Nothing Then Return
        Try
            connection.Close()
            connection.Dispose()
        Catch ex As Exception
            log.Warn("Ошибка при закрытии подключения к базе данных", ex)
        End Try
        If connection Is g_Connection Then g_Connection = Nothing
    End Sub

    ''' <summary>True when the database the settings point at is at the program's version.</summary>
    Public Function CheckDatabase() As Boolean
        Return GetStatusDB() = StatusDB.Ok
    End Function

    ''' <summary>
    ''' Opens g_Connection from the settings when it is not open and tells what the database is:
    ''' unreachable, missing, refusing the user, without the program's tables, or at a version
    ''' older, equal to or newer than DBCommon.GetDBMasterVersion.
    ''' </summary>
    Public Function GetStatusDB() As StatusDB
        If g_Connection Is Nothing OrElse g_Connection.State <> ConnectionState.Open Then
            If GConnectionType = DBConnectionType.MSAccess AndAlso Not IO.File.Exists(Settings.Instance.AConnectedDBPath) Then
                Return StatusDB.NotExist
            End If
            Try
                OpenDatabaseConnectionBySettingsConfig(True)
            Catch ex As PostgresException
                Return StatusFromPostgresError(ex.SqlState)
            Catch ex As Exception
                Return StatusDB.ConnectionError
            End Try
        End If

        Dim versionText As String
        Try
            Using command As IDbCommand = g_Connection.CreateCommand()
                command.CommandText = "SELECT Value FROM SystemTable WHERE Key = @key"
                Dim key As IDbDataParameter = command.CreateParameter()
                key.ParameterName = "@key"
                key.Value = "VERSION"
                command.Parameters.Add(key)
                versionText = TryCast(command.ExecuteScalar(), String)
            End Using
        Catch ex As PostgresException When ex.SqlState = "42P01"
            Return StatusDB.NewDatabase
        Catch ex As PostgresException
            Return StatusFromPostgresError(ex.SqlState)
        Catch ex As Exception
            log.Error("Не удалось прочитать версию базы данных", ex)
            Return StatusDB.ConnectionError
        End Try

        Dim dbVersion As Version = Nothing
        If String.IsNullOrEmpty(versionText) OrElse Not Version.TryParse(versionText.Trim(), dbVersion) Then
            Return StatusDB.NewDatabase
        End If
        Dim programVersion As Version = Version.Parse(DBCommon.GetDBMasterVersion())
        If dbVersion < programVersion Then Return StatusDB.UpdateNeeded
        If dbVersion > programVersion Then Return StatusDB.OldVersion
        Return StatusDB.Ok
    End Function

    Private Function StatusFromPostgresError(ByVal sqlState As String) As StatusDB
        Select Case sqlState
            Case "3D000" : Return StatusDB.NotExist               ' invalid_catalog_name
            Case "28P01", "28000" : Return StatusDB.WrongCredentials ' invalid_password, invalid_authorization_specification
            Case "42501" : Return StatusDB.NoAccess               ' insufficient_privilege
            Case Else : Return StatusDB.ConnectionError
        End Select
    End Function

    Private Function GetPostgreSqlConnectionString() As String
        Dim builder As New NpgsqlConnectionStringBuilder()
        builder.Host = Settings.Instance.PGDBServer
        Dim port As Integer
        If Integer.TryParse(Settings.Instance.PGDBPort, port) Then builder.Port = port
        builder.Database = Settings.Instance.PGDBName
        builder.Username = Settings.Instance.PGDBUser
        builder.Password = Settings.Instance.PGDBPassword
        ' The parts that open their own connections take g_Connection.ConnectionString, which keeps the password only so.
        builder.PersistSecurityInfo = True
        builder.SslMode = If(Settings.Instance.PGSSL, SslMode.Require, SslMode.Disable)
        builder.CommandTimeout = 0
        builder.MinPoolSize = 1
        builder.MaxPoolSize = 10
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' The Jet connection string of the program's encrypted .mdb, sent with an empty password.
    ''' </summary>
    Private Function GetMSAccessConnectionString(ByVal dbPath As String, ByVal compactMode As Boolean) As String
        Dim result As New Text.StringBuilder("Provider=Microsoft.Jet.OLEDB.4.0;")
        result.AppendFormat("Data Source=""{0}"";", dbPath)
        If Not compactMode Then result.Append("Mode=Share Deny None;")
        result.Append("Jet OLEDB:Database Password="""";")
        If compactMode Then result.Append("Jet OLEDB:Engine Type=5;")
        result.Append("Jet OLEDB:Encrypt Database=True;")
        Return result.ToString()
    End Function

End Module
