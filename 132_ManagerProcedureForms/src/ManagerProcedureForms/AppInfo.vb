' Holds application-wide details: a logger, version strings built from the shared settings, an
' error-display helper and a lazily cached check for terminal-session mode. Everything is shared
' module state, so the first read of IsTerminal fixes its value for the rest of the process.
Imports OBVEVO.Common

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Сведения о приложении
    ''' </summary>
    Friend Module AppInfo

        ''' <summary>
        ''' One logger for the whole module, keyed by the AppInfo type.
        ''' </summary>
        Public Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AppInfo))
        ''' <summary>
        ''' Nothing means the terminal check has not run yet; IsTerminal fills it on first access.
        ''' </summary>
        Private _isTerminal As Boolean? = Nothing

        Public ReadOnly Property ProductVersion() As String
            Get
                ' The fixed ProductRelease label is always appended after the version from
                ' settings, separated by one space.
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

        ''' <summary>
        ''' Показывает сообщение об ошибке
        ''' </summary>
        Public Sub ShowError(ByVal ex As Exception)
            Alert.ShowErrorBox(ex, Nothing)
        End Sub

        ''' <summary>
        ''' Признак работы в терминальной сессии
        ''' </summary>
        Public ReadOnly Property IsTerminal() As Boolean
            Get
                ' The check runs only once per process, and later reads return the cached value.
                If Not _isTerminal.HasValue Then
                    Dim version As Integer = WinVersion.GetWindowsVersion()
                    ' True unless the reported version is 7, 9, 10 or 11. For example, version 8
                    ' on a non-server gives True, and version 10 on a non-server gives False.
                    _isTerminal = Not (version = 7) And Not (version = 9) And Not (version = 10) And Not (version = 11)
                    ' Any server edition forces True whatever the version number, so version 10 on
                    ' a server is still True.
                    _isTerminal = If(WinVersion.IsServer(), True, _isTerminal)
                End If
                Return _isTerminal.Value
            End Get
        End Property

    End Module

End Namespace
