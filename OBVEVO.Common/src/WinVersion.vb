Imports Microsoft.Win32

''' <summary>
''' The Windows version as a code: 6 Windows 2000, 7 XP, 8 Server 2003, 9 Vista, 10 Windows 7,
''' 11 a later one, 0 another system.
''' </summary>
Public Class WinVersion

    Public Enum WindowVersion
        XP = 7
        Vista = 9
        Win7 = 10
    End Enum

    Public Shared Function GetWindowsVersion() As Integer
        Dim os As OperatingSystem = Environment.OSVersion
        If os.Platform <> PlatformID.Win32NT Then Return 0
        Dim v As Version = os.Version
        If v.Major < 5 Then Return 0
        If v.Major = 5 Then Return Math.Min(6 + v.Minor, 8)
        If v.Major = 6 AndAlso v.Minor <= 1 Then Return 9 + v.Minor
        Return 11
    End Function

    ''' <summary>A server edition of Windows.</summary>
    Public Shared Function IsServer() As Boolean
        Dim installationType As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "InstallationType", Nothing)
        Return installationType IsNot Nothing AndAlso CStr(installationType).StartsWith("Server")
    End Function

End Class
