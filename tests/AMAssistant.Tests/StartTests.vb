Imports System.Diagnostics
Imports System.Reflection
Imports CreditorClaims
Imports OBVEVO.Data

''' <summary>
''' The program as the README starts it: "AM Assistant.exe" under Mono, with a settings.config that points at a database
''' made from the schema and at a licence server on this machine, where nothing answers.
''' </summary>
<Collection("database")>
Public Class StartTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase("<ServerLicenseUrl>http://127.0.0.1:9/license/</ServerLicenseUrl><TimeoutConnectionForLicense>5000</TimeoutConnectionForLicense>")

    ''' <summary>
    ''' Sub Main gets as far as the login form LoginForm3, whose WPF host (WindowsFormsIntegration's ElementHost) Mono
    ''' cannot load, and ends naming it (README, "Not runnable here"). The steps before it run here in this process:
    ''' Program.Configure sets up the document library in the program's folders (the grid export's document, as
    ''' meta-inf.xml lists it) and registers the lookups' filters; with no licence, the licence load lists the managers
    ''' through the matching that Configure hands on, finds none registered and allows the earliest version, and the
    ''' login's manager check finds no licence for a manager.
    ''' </summary>
    <Fact>
    Public Sub TheStartRunsItsStepsWithoutALicenceAndGetsToTheLoginForm()
        Dim exe = Path.Combine(AppContext.BaseDirectory, "AM Assistant.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .WorkingDirectory = AppContext.BaseDirectory,
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("APPDATA") = _database.AppData
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using started = Process.Start(info)
            Dim output = started.StandardError.ReadToEndAsync()
            Try
                Assert.True(started.WaitForExit(60000), "the program did not end")
                Assert.Contains("ManagerProcedureForms.LoginForm3", output.Result)
                Assert.Contains("WindowsFormsIntegration", output.Result)
            Finally
                If Not started.HasExited Then started.Kill()
            End Try
        End Using

        ' The program's types by name: Mono cannot read the friends of an assembly that names WPF's attributes.
        Dim program = GetType(WorkspaceState).Assembly
        program.GetType("ManagerProcedureForms.Program").GetMethod("Configure", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Assert.Equal(1, OBVEVO.Reports.CS.ReportLib.DocumentFactory.TheInstance.Produce(OBVEVO.Reports.Documents.GridReport, Nothing).GetElements().Count)
        Assert.NotNull(OBVEVO.UIBase.Lookup.LFilters.Creditors)
        WorkspaceState.InitializeLicense()
        Assert.Equal(OBVEVO.WorkContext.StatusRegistred.NotRegistred, WorkspaceState.GetStatusRegistred)
        Assert.Equal(New Version(2, 1, 1, 0), WorkspaceState.LegalVersion.Version)
        Assert.False(CBool(program.GetType("CreditorClaims.LicenseManager2").GetMethod("ManagerExists").Invoke(Nothing, {"Иванов", "Иванович", "Иван"})))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
