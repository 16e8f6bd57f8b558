Imports System.Diagnostics
Imports System.Runtime.Remoting
Imports GARTARO.MonitoringProcedures.Evrono
Imports GARTARO.MonitoringProcedures.RSKS
Imports OBVEVO.Data

''' <summary>
''' The web-page modules as the program finds them: valvinia.mod.Modules looks in modules\ beside the started EXE
''' (Application.StartupPath), where the program's build puts them (here beside "AM Assistant.exe" in this folder).
''' The test host is started from elsewhere, so each case runs ModulesProbe, this assembly's Sub Main, as an EXE of
''' this folder; nothing calls Modules.set_path.
''' </summary>
<Collection("database")>
Public Class ModulesTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    Private Shared Function Probe(mode As String) As String
        Dim exe = Path.Combine(AppContext.BaseDirectory, "AMAssistant.Tests.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & mode) With {.UseShellExecute = False,
            .WorkingDirectory = Path.GetTempPath(), .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program = Process.Start(info)
            Dim errors = program.StandardError.ReadToEndAsync()
            Dim output = program.StandardOutput.ReadToEnd()
            Assert.True(program.WaitForExit(120000), "the probe did not end")
            Assert.True(program.ExitCode = 0, output & errors.Result)
            Return output
        End Using
    End Function

    ''' <summary>Every seed loads in its own domain; rmyf runs the program's steps before its window (134 m.entrance).</summary>
    <Fact>
    Public Sub EveryModuleLoadsBySeedFromBesideTheProgram()
        Dim output = Probe("modules")
        For Each seed In {"rmyf", "retp", "resk", "evrono", "rsks", "rpss", "rsem", "rosa"}
            Assert.Contains(seed & " proxy", output)
        Next
        Using command = DB.g_Connection.CreateCommand()
            command.CommandText = "SELECT count(*) FROM rmyf_migration"
            Assert.True(CLng(command.ExecuteScalar()) > 0)
        End Using
    End Sub

    ''' <summary>The monitoring window's module tabs: the RSKS tab's address and the АБЭДО tab's page.</summary>
    <Fact>
    Public Sub MonitoringTabsGetTheirPagesFromTheModules()
        Dim output = Probe("tabs")
        Assert.Contains("rsks http://127.0.0.1/rsks?test-mode=true&manager=770000000001&isamascreen=1&token=t&managers_inns=770000000001", output)
        Assert.Contains("evrono page True", output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class

''' <summary>The probe: started by ModulesTests with the test database's settings.config (APPDATA) in its environment.</summary>
Public Module ModulesProbe
    Public Sub Main(args As String())
        DB.OpenDatabaseConnectionBySettingsConfig(False)
        If args(0) = "modules" Then
            For Each seed In valvinia.mod.Modules.Instance.Names.ToList()
                Using d As New valvinia.mod.Modules.disposable(seed)
                    If RemotingServices.IsTransparentProxy(d.module) Then Console.WriteLine(seed & " proxy")
                End Using
            Next
            Using d As New valvinia.mod.Modules.disposable("rmyf")
                ' The settings' connection string (an opened Npgsql connection no longer shows its password).
                d.module.use_db(DB.GetConnectionByConfig().ConnectionString)
                d.module.актуализировать_схему_данных(Nothing)
                Dim rmyf = DirectCast(d.module, valvinia.mod.rmyf.IModule)
            End Using
        Else
            Dim rsks As New KommersPubTabExternal("t", "770000000001", "http://127.0.0.1/rsks/", Nothing, Nothing, Nothing, DB.g_Connection)
            Console.WriteLine("rsks " & rsks.TabHtmlURI.ToString())
            Dim evrono As New EvronoTabExternal(New ManagerProcedureForms.EvronoSessionBridge())
            Console.WriteLine("evrono page " & File.Exists(evrono.TabHtmlURI.LocalPath))
        End If
    End Sub
End Module
