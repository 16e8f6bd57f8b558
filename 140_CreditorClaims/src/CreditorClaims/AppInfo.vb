' Holds application-wide values: a shared log4net logger, version strings built from Settings plus
' a fixed release suffix, a helper that shows an exception in an error box, and a flag worked out
' from the Windows version.
Imports OBVEVO.Common

Namespace CreditorClaims

    Friend Module AppInfo

        Public Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AppInfo))
        Private _isTerminal As Boolean? = Nothing

        Public ReadOnly Property ProductVersion() As String
            Get
                ' Both version strings join the setting and ProductRelease with one space; a
                ' setting of "5.2" gives "5.2 " followed by that suffix.
                Return String.Format("{0} {1}", Settings.Instance.PRODUCT_VERSION, ProductRelease)
            End Get
        End Property

        Public ReadOnly Property ProductVersionFull() As String
            Get
                Return String.Format("{0} {1}", Settings.Instance.PRODUCT_VERSION_FULL, ProductRelease)
            End Get
        End Property

        Public ReadOnly Property ProductRelease() As String
            Get
                Return "Про"
            End Get
        End Property

        Public Sub ShowError(ByVal ex As Exception)
            Alert.ShowErrorBox(ex)
        End Sub

        Public ReadOnly Property IsTerminal() As Boolean
            Get
                ' The flag is computed on the first read and cached in _isTerminal, so WinVersion
                ' is asked only once per process. Any server OS counts as terminal whatever its
                ' version number; otherwise it is terminal unless GetWindowsVersion returns 7, 9,
                ' 10 or 11.
                If Not _isTerminal.HasValue Then
                    Dim version As Integer = WinVersion.GetWindowsVersion()
                    _isTerminal = Not (version = 7) And Not (version = 9) And Not (version = 10) And Not (version = 11)
                    _isTerminal = If(WinVersion.IsServer(), True, _isTerminal)
                End If
                Return _isTerminal.Value
            End Get
        End Property

    End Module

End Namespace
