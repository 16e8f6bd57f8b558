Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports CreditorClaims
Imports Npgsql
Imports OBVEVO.Common
Imports OBVEVO.Data

''' <summary>
''' The program as the README starts it: "AM Assistant.exe" under Mono, with a settings.config that points at a
''' PostgreSQL database made from the schema (server from AMA_TEST_PG*); and in this process the start's steps that run
''' without WPF, on that database.
''' </summary>
<Collection("database")>
Public Class StartTests
    Implements IDisposable

    Private Shared Function Env(name As String, fallback As String) As String
        Dim value = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    Private ReadOnly _host As String = Env("AMA_TEST_PGHOST", "localhost")
    Private ReadOnly _port As String = Env("AMA_TEST_PGPORT", "5432")
    Private ReadOnly _user As String = Env("AMA_TEST_PGUSER", "postgres")
    Private ReadOnly _password As String = Env("AMA_TEST_PGPASSWORD", "postgres")
    Private ReadOnly _database As String = "ama_start_" & Guid.NewGuid().ToString("N")
    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-start-" & Guid.NewGuid().ToString("N"))

    Private Function Server(database As String) As String
        Return New NpgsqlConnectionStringBuilder() With {.Host = _host, .Port = Integer.Parse(_port), .Username = _user,
            .Password = _password, .Database = database, .Pooling = False}.ToString()
    End Function

    Private Sub Execute(database As String, sql As String)
        Using connection As New NpgsqlConnection(Server(database))
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub New()
        Execute("postgres", "CREATE DATABASE " & _database)
        Execute(_database, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "ama-pg.sql")))
        Dim folder = Path.Combine(_appData, "EvvoTo", "AMA")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "settings.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><settings>" &
            "<DBTYPE>PG</DBTYPE><DBSERVER>" & _host & "</DBSERVER><DBPORT>" & _port & "</DBPORT>" &
            "<DBNAME>" & _database & "</DBNAME><DBUSER>" & _user & "</DBUSER>" &
            "<DBPASSWORD>" & _password & "</DBPASSWORD><SSL>False</SSL>" &
            "<ServerLicenseUrl>http://127.0.0.1:9/license/</ServerLicenseUrl><TimeoutConnectionForLicense>5000</TimeoutConnectionForLicense></settings>")
    End Sub

    ''' <summary>
    ''' Sub Main shows the login form LoginForm3. Mono has no WPF: the start gets as far as LoginForm3, whose WPF host
    ''' (WindowsFormsIntegration's ElementHost) it cannot load, and ends naming it (README, "Not runnable here").
    ''' </summary>
    <Fact>
    Public Sub TheStartGetsToTheLoginFormOnADatabaseFromTheSchema()
        Dim exe = Path.Combine(AppContext.BaseDirectory, "AM Assistant.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .WorkingDirectory = AppContext.BaseDirectory,
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("APPDATA") = _appData
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program = Process.Start(info)
            Dim output = program.StandardError.ReadToEndAsync()
            Try
                Assert.True(program.WaitForExit(60000), "the program did not end")
                Assert.Contains("ManagerProcedureForms.LoginForm3", output.Result)
                Assert.Contains("WindowsFormsIntegration", output.Result)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' LoginForm3 cannot be created here (its WPF host), so the order of its start is read from its own PrepareStartup: the
    ''' licence check, the data move, the licence load, then the database update for each registration state (as its twin
    ''' LoginForm2 does). The steps that run without WPF then run in that order on the database, with no licence (the
    ''' licence server is this machine, where nothing answers): the licence load lists the managers through the matching
    ''' that the start hands on, finds none registered and allows the earliest version, which the update's check reads;
    ''' the login's manager check finds no licence for a manager.
    ''' </summary>
    <Fact>
    Public Sub TheStartChecksTheLicenceLoadsItThenUpdatesAndMatchesNoManagerWithoutALicence()
        ' The program's types by name: LoginForm3 itself does not load here, nor do the Friend members (Mono cannot read the
        ' friends of an assembly that names WPF's attributes).
        Dim program = GetType(WorkspaceState).Assembly
        Dim steps = {"CheckLicense", "get_IsMoveData", "InitializeLicense", "CheckUpdate", "ShowRegistrationDialog"}
        Assert.Equal({"CheckLicense", "get_IsMoveData", "InitializeLicense", "CheckUpdate", "CheckUpdate", "CheckUpdate"},
                     CallsOf(program.GetType("ManagerProcedureForms.LoginForm3").GetMethod("PrepareStartup", BindingFlags.NonPublic Or BindingFlags.Instance)).Where(Function(name) steps.Contains(name)))

        Environment.SetEnvironmentVariable("APPDATA", _appData)
        Settings.Instance.Reload()
        DB.CloseDatabaseConnection()
        Assert.True(DB.OpenDatabaseConnectionBySettingsConfig(False))
        program.GetType("ManagerProcedureForms.Program").GetMethod("Configure", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        WorkspaceState.InitializeLicense()
        Assert.Equal(OBVEVO.WorkContext.StatusRegistred.NotRegistred, WorkspaceState.GetStatusRegistred)
        Assert.Equal(New Version(2, 1, 1, 0), WorkspaceState.LegalVersion.Version)
        Assert.False(CBool(program.GetType("CreditorClaims.LicenseManager2").GetMethod("ManagerExists").Invoke(Nothing, {"Иванов", "Иванович", "Иван"})))
        ' The start also set up the document library in the program's folders: the grid export's document, as meta-inf.xml
        ' lists it there, with its element.
        Assert.Equal(1, OBVEVO.Reports.CS.ReportLib.DocumentFactory.TheInstance.Produce(OBVEVO.Reports.Documents.GridReport, Nothing).GetElements().Count)
        ' and registered the lookups' filters (the creditors' list the document forms' callbacks open).
        Assert.NotNull(OBVEVO.UIBase.Lookup.LFilters.Creditors)
    End Sub

    ''' <summary>The names of the methods a method calls, in the order of its code (members of WPF types do not resolve here).</summary>
    Private Shared Function CallsOf(method As MethodInfo) As List(Of String)
        Dim codes = GetType(OpCodes).GetFields().Select(Function(f) CType(f.GetValue(Nothing), OpCode)).ToDictionary(Function(c) CUShort(c.Value And &HFFFF))
        Dim il = method.GetMethodBody().GetILAsByteArray()
        Dim names As New List(Of String)
        Dim i = 0
        While i < il.Length
            Dim value As UShort = il(i)
            If value = &HFE Then i += 1 : value = CUShort(&HFE00 Or il(i))
            Dim code = codes(value)
            i += 1
            Select Case code.OperandType
                Case OperandType.InlineNone
                Case OperandType.ShortInlineBrTarget, OperandType.ShortInlineI, OperandType.ShortInlineVar : i += 1
                Case OperandType.InlineVar : i += 2
                Case OperandType.InlineI8, OperandType.InlineR : i += 8
                Case OperandType.InlineSwitch : i += 4 + 4 * BitConverter.ToInt32(il, i)
                Case Else
                    If code.OperandType = OperandType.InlineMethod Then
                        Try
                            names.Add(method.Module.ResolveMethod(BitConverter.ToInt32(il, i)).Name)
                        Catch ex As Exception
                        End Try
                    End If
                    i += 4
            End Select
        End While
        Return names
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        DB.CloseDatabaseConnection()
        Execute("postgres", "DROP DATABASE IF EXISTS " & _database & " WITH (FORCE)")
        Try
            Directory.Delete(_appData, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
