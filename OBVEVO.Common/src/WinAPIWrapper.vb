Imports Microsoft.Win32

''' <summary>The few calls into the operating system the program makes.</summary>
Public NotInheritable Class WinAPIWrapper

    Private Sub New()
    End Sub

    ''' <summary>Opens the file or address with the program the system has for it.</summary>
    Public Shared Sub ShellExecute(fileName As String)
        Process.Start(New ProcessStartInfo(fileName) With {.UseShellExecute = True})
    End Sub

    Public Shared Sub ShellExecute(fileName As String, arguments As String)
        Process.Start(New ProcessStartInfo(fileName) With {.Arguments = arguments, .UseShellExecute = True})
    End Sub

    ''' <summary>The system's icon for the kind of message.</summary>
    Public Shared Function GetSystemIcon(icon As MessageBoxIcon) As Icon
        Select Case icon
            Case MessageBoxIcon.Error : Return SystemIcons.Error
            Case MessageBoxIcon.Warning : Return SystemIcons.Warning
            Case MessageBoxIcon.Question : Return SystemIcons.Question
            Case MessageBoxIcon.Information : Return SystemIcons.Information
            Case Else : Return SystemIcons.Application
        End Select
    End Function

    ''' <summary>True on a server edition of Windows.</summary>
    Public Shared Function IsWindowsServer() As Boolean
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return False
        Dim installationType = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "InstallationType", Nothing)
        Return String.Equals(CStr(installationType), "Server", StringComparison.OrdinalIgnoreCase)
    End Function
End Class
