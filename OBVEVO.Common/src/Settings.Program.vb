Imports System.Net
Imports System.Reflection
Imports Newtonsoft.Json

''' <summary>
''' The program's own values: version, contacts, the addresses of the services it calls, its
''' folders and messages. The addresses are read from settings.config under their own names, so a
''' run can point each service at another host; the defaults are the program's.
''' </summary>
Partial Public Class Settings

    ''' <summary>Who is named as the sender on printed envelopes.</summary>
    Public Enum EnvelopeFromEnum
        Manager = 0
        Deptor = 1
        ManagerDeptor = 2
        DeptorManager = 3
        ManagerDeptor2 = 4
        ManagerSRO = 5
        ManagerDeptor2Short = 6
        ' The same choices under other names.
        PMO = Manager
        DOLZHNIK = Deptor
        PMODOLZHNIK = ManagerDeptor
        PMODOLZHNIKFIO = DeptorManager
        PARTOPROC = ManagerDeptor2
        PROCOPART = ManagerDeptor2Short
        AU = ManagerSRO
        ' The two choices that print the debtor's short name.
        DebtorShortName = ManagerDeptor2
        DebtorShortNameWoINNAndOGRN = ManagerDeptor2Short
        ShortNameKA = ManagerDeptor2
        ShortNameUF = ManagerDeptor2Short
        ParentDebtor = ManagerDeptor2
        DebtorShortSro = ManagerDeptor2Short
        ShortForName = ManagerDeptor2
        LastNameAndInitials = ManagerDeptor2Short
        Header = ManagerDeptor2
        FooterDebtor = ManagerDeptor2Short
        НаименованиеДолжникаКраткое = ManagerDeptor2
        Псевдоним_должника = ManagerDeptor2Short
        Debitor = ManagerDeptor2
        DebitorAddress = ManagerDeptor2Short
    End Enum

    ''' <summary>The queues of the creditors' claims register (the numbers kept in the claims' queue column).</summary>
    Public Enum Queue As Byte
        One = 1
        Two = 2
        Three = 3
        Four = 4
        CreditorPrioritySchedule = 5
        Ten = 10
        FourFirst = 41
        FourSecond = 42
        FourThird = 43
        FourFour = 44
        ''' <summary>The part of a claim not secured by pledged property.</summary>
        WithOutProperty = 2
    End Enum

    Private Shared ReadOnly JsonWithTypes As New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.Objects}

    Public Property AStartUpMode As StartUpMode
        Get
            Return CType(GetInteger("AStartUpMode", StartUpMode.NotDefined), StartUpMode)
        End Get
        Set(value As StartUpMode)
            SetInteger("AStartUpMode", value)
        End Set
    End Property

    Public Property EnvelopeFrom As EnvelopeFromEnum
        Get
            Return CType(GetInteger("EnvelopeFrom", EnvelopeFromEnum.Manager), EnvelopeFromEnum)
        End Get
        Set(value As EnvelopeFromEnum)
            SetInteger("EnvelopeFrom", value)
        End Set
    End Property

    ''' <summary>The font of the manager's report preview; kept as JSON with its type.</summary>
    Public Property ReportPreviewFont As Object
        Get
            Return GetObject("ReportPreviewFont")
        End Get
        Set(value As Object)
            SetObject("ReportPreviewFont", value)
        End Set
    End Property

    ''' <summary>The options of the combined packet requests; kept as JSON with its type.</summary>
    Public Property UnionPacketRequestSettings As Object
        Get
            Return GetObject("UnionPacketRequestSettings")
        End Get
        Set(value As Object)
            SetObject("UnionPacketRequestSettings", value)
        End Set
    End Property

    Private Function GetObject(key As String) As Object
        Dim json As String = GetValue(key)
        If String.IsNullOrEmpty(json) Then Return Nothing
        Return JsonConvert.DeserializeObject(json, JsonWithTypes)
    End Function

    Private Sub SetObject(key As String, value As Object)
        SetValue(key, If(value Is Nothing, String.Empty, JsonConvert.SerializeObject(value, JsonWithTypes)))
    End Sub

    Protected Function GetGuid(key As String) As Guid
        Dim result As Guid
        If Guid.TryParse(GetValue(key), result) Then Return result
        Return Guid.Empty
    End Function

#Region "Version"

    Private Shared Function ProductVersionInfo() As Version
        Dim entry As Assembly = If(Assembly.GetEntryAssembly(), GetType(Settings).Assembly)
        Dim text As String = FileVersionInfo.GetVersionInfo(entry.Location).ProductVersion
        Dim result As Version = Nothing
        If Version.TryParse(text, result) Then Return result
        Return entry.GetName().Version
    End Function

    ''' <summary>The program's version in four parts, e.g. 6.2.0.1.</summary>
    Public ReadOnly Property PRODUCT_VERSION_FULL As String
        Get
            Dim v As Version = ProductVersionInfo()
            Return String.Format("{0}.{1}.{2}.{3}", v.Major, v.Minor, Math.Max(v.Build, 0), Math.Max(v.Revision, 0))
        End Get
    End Property

    ''' <summary>The program's version in three parts, e.g. 6.2.0.</summary>
    Public ReadOnly Property PRODUCT_VERSION As String
        Get
            Dim v As Version = ProductVersionInfo()
            Return String.Format("{0}.{1}.{2}", v.Major, v.Minor, Math.Max(v.Build, 0))
        End Get
    End Property

#End Region

#Region "Contacts and messages"

    Public ReadOnly Property SupportEmail As String
        Get
            Return GetValue("SupportEmail", "support@mailbox.example")
        End Get
    End Property

    Public ReadOnly Property InfoEmail As String
        Get
            Return GetValue("InfoEmail", "info@mailbox.example")
        End Get
    End Property

    Public ReadOnly Property SKBEmail As String
        Get
            Return GetValue("SKBEmail", "skb@mailbox.example")
        End Get
    End Property

    Public ReadOnly Property SupportPhoneNumbers As String()
        Get
            Return GetValue("SupportPhoneNumbers").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        End Get
    End Property

    Public ReadOnly Property DefaultCountryForContact As String
        Get
            Return GetValue("DefaultCountryForContact", "Россия")
        End Get
    End Property

    ''' <summary>The password the program gives the first user of a new licence.</summary>
    Public ReadOnly Property DefaultUserPassword As String
        Get
            Return GetValue("DefaultUserPassword")
        End Get
    End Property

    Public ReadOnly Property ProcedureReadOnlyMessage As String
        Get
            Return "Процедура открыта только для просмотра: изменения в ней не сохраняются."
        End Get
    End Property

    Public ReadOnly Property ProcedureChangeReadOnlyMessage As String
        Get
            Return "Процедура открыта только для просмотра. Изменить её нельзя."
        End Get
    End Property

    Public ReadOnly Property ProcedureWarningOnlyMessage As String
        Get
            Return "Действие недоступно: процедура открыта только для просмотра."
        End Get
    End Property

    ''' <summary>Numeric keys of the system item groups that the reports treat apart.</summary>
    Public ReadOnly Property GR_ALL As Long
        Get
            Return GetInteger("GR_ALL", 1)
        End Get
    End Property

    Public ReadOnly Property GR_NDS As Long
        Get
            Return GetInteger("GR_NDS", 2)
        End Get
    End Property

    Public ReadOnly Property GR_BANKROLL As Long
        Get
            Return GetInteger("GR_BANKROLL", 3)
        End Get
    End Property

#End Region

#Region "Services"

    Public ReadOnly Property ALinkAnalytics As String
        Get
            Return GetValue("ALinkAnalytics", "http://local.test/analytics")
        End Get
    End Property

    Public ReadOnly Property ALinkArbitr As String
        Get
            Return GetValue("ALinkArbitr", "https://kad.arbitr.ru/")
        End Get
    End Property

    Public ReadOnly Property ALinkToDiagnostic As String
        Get
            Return GetValue("ALinkToDiagnostic", "http://local.test/diagnostic/")
        End Get
    End Property

    Public ReadOnly Property AmapLink As String
        Get
            Return GetValue("AmapLink", "http://local.test/amap/")
        End Get
    End Property

    Public ReadOnly Property BaseEfrsbUrl As String
        Get
            Return GetValue("BaseEfrsbUrl", "http://local.test/efrsb/")
        End Get
    End Property

    Public ReadOnly Property DataMartLink As String
        Get
            Return GetValue("DataMartLink", "https://portal.example/datamart")
        End Get
    End Property

    Public ReadOnly Property DatamartAPILink As String
        Get
            Return GetValue("DatamartAPILink", "http://local.test/dm/api.php")
        End Get
    End Property

    Public ReadOnly Property DordadorLink As String
        Get
            Return GetValue("DordadorLink", "https://shop.example")
        End Get
    End Property

    Public ReadOnly Property FedresursLink As String
        Get
            Return GetValue("FedresursLink", "https://old.bankrot.fedresurs.ru")
        End Get
    End Property

    Public ReadOnly Property GoogleCalendarLink As String
        Get
            Return GetValue("GoogleCalendarLink", "https://www.googleapis.com/calendar/v3")
        End Get
    End Property

    Public ReadOnly Property LinkToVotingPremiumAU As String
        Get
            Return GetValue("LinkToVotingPremiumAU", "http://local.test/voting/")
        End Get
    End Property

    Public ReadOnly Property RamsLink As String
        Get
            Return GetValue("RamsLink", "https://rams.example/")
        End Get
    End Property

    Public ReadOnly Property RaltLink As String
        Get
            Return GetValue("RaltLink", "http://local.test/ralt/")
        End Get
    End Property

    Public ReadOnly Property RbnkLink As String
        Get
            Return GetValue("RbnkLink", "http://local.test/rbnk/")
        End Get
    End Property

    Public ReadOnly Property ReskLink As String
        Get
            Return GetValue("ReskLink", "http://local.test/resk/")
        End Get
    End Property

    Public ReadOnly Property RetpLink As String
        Get
            Return GetValue("RetpLink", "https://retp.example/")
        End Get
    End Property

    Public ReadOnly Property RetpManUiLink As String
        Get
            Return GetValue("RetpManUiLink", "https://retp.example/man-ui.php")
        End Get
    End Property

    Public ReadOnly Property RpssLink As String
        Get
            Return GetValue("RpssLink", "https://letters.example/api/ama/")
        End Get
    End Property

    Public ReadOnly Property RRasLink As String
        Get
            Return GetValue("RRasLink", "http://local.test/rras/")
        End Get
    End Property

    Public ReadOnly Property RSKSKommersPubLink As String
        Get
            Return GetValue("RSKSKommersPubLink", "http://local.test/kommers/")
        End Get
    End Property

    Public ReadOnly Property RsitLink As String
        Get
            Return GetValue("RsitLink", "https://rsit.ru")
        End Get
    End Property

    Public ReadOnly Property RsitProfileLink As String
        Get
            Return GetValue("RsitProfileLink", "https://rsit.ru/auth/")
        End Get
    End Property

    Public ReadOnly Property RussianPostLink As String
        Get
            Return GetValue("RussianPostLink", "https://www.pochta.ru/")
        End Get
    End Property

    Public ReadOnly Property RussianPostSendingLink As String
        Get
            Return GetValue("RussianPostSendingLink", "https://otpravka.pochta.ru/")
        End Get
    End Property

    Public ReadOnly Property RussianPostAPILink As String
        Get
            Return GetValue("RussianPostAPILink", "https://otpravka-api.pochta.ru")
        End Get
    End Property

    Public ReadOnly Property RvpsLink As String
        Get
            Return GetValue("RvpsLink", "http://local.test/rvps/")
        End Get
    End Property

    Public ReadOnly Property ServerLicenseUrl As String
        Get
            Return GetValue("ServerLicenseUrl", "http://local.test/license/")
        End Get
    End Property

    ''' <summary>The proxy set in the options when one is used, else the system's.</summary>
    Public ReadOnly Property Proxy As IWebProxy
        Get
            If Not AUseProxy OrElse String.IsNullOrEmpty(AProxyServer) Then Return WebRequest.DefaultWebProxy
            Dim result As New WebProxy(AProxyServer, AProxyPort)
            If Not String.IsNullOrEmpty(AProxyLogin) Then result.Credentials = New NetworkCredential(AProxyLogin, AProxyPassword)
            Return result
        End Get
    End Property

    ''' <summary>True when the address answers; an empty address checks the analytics service.</summary>
    Public Shared Function VerifyingAccessLink(Optional link As String = "") As Boolean
        Return VerifyingAccessLink(link, Instance.Proxy)
    End Function

    ''' <summary>
    ''' The same check through the proxy a settings form shows before it is saved (server, port,
    ''' login and password as typed; no proxy when useProxy is off or the server empty).
    ''' </summary>
    Public Shared Function VerifyingAccessLink(useProxy As Boolean, server As String, port As String, login As String, password As String, Optional link As String = "") As Boolean
        Dim proxy As IWebProxy = WebRequest.DefaultWebProxy
        If useProxy AndAlso Not String.IsNullOrEmpty(server) Then
            Dim portNumber As Integer
            Dim manual = If(Integer.TryParse(port, portNumber), New WebProxy(server, portNumber), New WebProxy(server))
            If Not String.IsNullOrEmpty(login) Then manual.Credentials = New NetworkCredential(login, password)
            proxy = manual
        End If
        Return VerifyingAccessLink(link, proxy)
    End Function

    Private Shared Function VerifyingAccessLink(link As String, proxy As IWebProxy) As Boolean
        If String.IsNullOrEmpty(link) Then link = Instance.ALinkAnalytics
        Try
            Dim request = CType(WebRequest.Create(link), HttpWebRequest)
            request.Method = "HEAD"
            request.Timeout = 10000
            request.Proxy = proxy
            Using response = request.GetResponse()
            End Using
            Return True
        Catch ex As WebException When ex.Response IsNot Nothing
            ' The server answered, if only with an error status.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Folders"

    Private Shared Function EnsureFolder(folder As String) As String
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared ReadOnly Property ProgramFolder As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>The program's folder for temporary files, created on first use.</summary>
    Public ReadOnly Property TempFolder As String
        Get
            Return EnsureFolder(Path.Combine(Path.GetTempPath(), "AMA"))
        End Get
    End Property

    Public ReadOnly Property OldTempFolder As String
        Get
            Return EnsureFolder(Path.Combine(TempFolder, "Old"))
        End Get
    End Property

    Public ReadOnly Property LogoTempFolder As String
        Get
            Return EnsureFolder(Path.Combine(TempFolder, "Logo"))
        End Get
    End Property

    Public ReadOnly Property GoogleCalendarAccessTokensFolder As String
        Get
            Return EnsureFolder(Path.Combine(Path.GetDirectoryName(GetSettingsFilePath()), "GoogleCalendar"))
        End Get
    End Property

    ''' <summary>The XSLT templates of the documents, shipped with the program.</summary>
    Public ReadOnly Property AXsltTemplateRoot As String
        Get
            Return GetValue("AXsltTemplateRoot", Path.Combine(ProgramFolder, "xslt"))
        End Get
    End Property

    ''' <summary>The example document templates shipped with the program.</summary>
    Public ReadOnly Property UserTemplateExampleFolder As String
        Get
            Return Path.Combine(ProgramFolder, "Templates")
        End Get
    End Property

    Public ReadOnly Property EmptyUserTemplateFile As String
        Get
            Return Path.Combine(UserTemplateExampleFolder, "empty.docx")
        End Get
    End Property

    ''' <summary>The users' own document templates, in the file storage in use; created when asked.</summary>
    Public Function UserTemplateFolder(Optional create As Boolean = True) As String
        Dim folder As String = Path.Combine(AConnectedFMRoot, "Templates")
        If create Then Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>The folder of pg_dump and pg_restore.</summary>
    Public ReadOnly Property PgUtilsDir As String
        Get
            Return GetValue("PgUtilsDir", Path.Combine(ProgramFolder, "pgutils"))
        End Get
    End Property

    Public ReadOnly Property PgUtilsLogFolder As String
        Get
            Return Path.Combine(TempFolder, "pgutils")
        End Get
    End Property

    Public ReadOnly Property PgBackupDumpName As String
        Get
            Return "ama_backup.dump"
        End Get
    End Property

#End Region

End Class
