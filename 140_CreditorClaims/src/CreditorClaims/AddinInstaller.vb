' Runs an installer executable that sits next to this assembly, with "/i" to install or "/u" to
' uninstall, elevated through the shell's runas verb. It reports success as exit code 0. Both
' public methods build the same start info and differ only in the argument.
Namespace CreditorClaims
Public Class AddinInstaller
    ''' <summary>
    ''' Milliseconds ExecuteInstall waits for the installer, so 60000 is one minute.
    ''' </summary>
    Private Const ExecuteTimeout As Integer = 60000

    Public Shared Function InstallAddin() As Boolean
        Dim startInfo As ProcessStartInfo = GetProcessStartInfo()
        startInfo.Arguments = "/i"

        Return ExecuteInstall(startInfo)
    End Function

    Public Shared Function UninstallAddin() As Boolean
        Dim startInfo As ProcessStartInfo = GetProcessStartInfo()
        startInfo.Arguments = "/u"

        Return ExecuteInstall(startInfo)
    End Function

    Private Shared Function ExecuteInstall(startInfo As System.Diagnostics.ProcessStartInfo) As Boolean
        Try
            Using addinInstallProcess As New Process With {
                .StartInfo = startInfo
            }
            addinInstallProcess.Start()
            ' If the installer is still running when the timeout ends, reading ExitCode throws. If
            ' the elevation prompt is refused, Start throws. In both cases the Catch returns
            ' False.
            addinInstallProcess.WaitForExit(ExecuteTimeout)

            Return addinInstallProcess.ExitCode = 0
            End Using
        Catch
            Return False
        End Try
    End Function
    Private Shared Function GetProcessStartInfo() As System.Diagnostics.ProcessStartInfo
        Dim startInfo As New System.Diagnostics.ProcessStartInfo
        Dim processPath As String = GetInstallerPath()
        startInfo.WorkingDirectory = IO.Path.GetDirectoryName(processPath)
        startInfo.FileName = processPath
        startInfo.UseShellExecute = True
        startInfo.Verb = "runas"

        Return startInfo
    End Function

    Private Shared Function GetInstallerPath() As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(AddinInstaller).Assembly.Location), "AMAOfficeAddinInstaller.exe")
    End Function
End Class
End Namespace
