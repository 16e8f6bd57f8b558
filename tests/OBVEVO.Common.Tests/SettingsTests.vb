Imports System.Xml
Imports OBVEVO.Common

''' <summary>The settings file: what the program reads from it and what it writes back.</summary>
<Collection("settings file")>
Public Class SettingsTests
    Implements IDisposable

    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "obvevo-common-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _oldAppData As String = Environment.GetEnvironmentVariable("APPDATA")

    Public Sub New()
        Environment.SetEnvironmentVariable("APPDATA", _appData)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("APPDATA", _oldAppData)
        If Directory.Exists(_appData) Then Directory.Delete(_appData, True)
    End Sub

    Private ReadOnly Property FilePath As String
        Get
            Return Path.Combine(_appData, "EvvoTo", "AMA", "settings.config")
        End Get
    End Property

    Private Sub WriteSettingsFile(content As String)
        Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        File.WriteAllText(FilePath, content)
    End Sub

    Private Function ReadTag(tag As String) As String
        Dim doc As New XmlDocument()
        doc.Load(FilePath)
        Dim nodes = doc.GetElementsByTagName(tag)
        Return If(nodes.Count = 0, Nothing, nodes(0).InnerText)
    End Function

    <Fact>
    Public Sub ReadsThePostgresConnectionFromTheFile()
        WriteSettingsFile("<?xml version=""1.0"" encoding=""utf-8""?><settings><DBTYPE>PG</DBTYPE><DBSERVER>db.local</DBSERVER><DBPORT>5433</DBPORT>" &
                          "<DBNAME>ama</DBNAME><DBUSER>manager</DBUSER><DBPASSWORD>secret</DBPASSWORD><SSL>True</SSL><FMPATH>/srv/ama/files</FMPATH></settings>")
        Dim settings = OBVEVO.Common.Settings.Instance
        settings.Reload()

        Assert.Equal("PG", settings.DBConnectionType)
        Assert.Equal("db.local", settings.PGDBServer)
        Assert.Equal("5433", settings.PGDBPort)
        Assert.Equal("ama", settings.PGDBName)
        Assert.Equal("manager", settings.PGDBUser)
        Assert.Equal("secret", settings.PGDBPassword)
        Assert.True(settings.PGSSL)
        Assert.Equal("/srv/ama/files", settings.AFMRoot)
        Assert.False(settings.IsLocalDB)
    End Sub

    <Fact>
    Public Sub FallsBackToTheDefaultsWithoutAFile()
        Dim settings = OBVEVO.Common.Settings.Instance
        settings.Reload()

        Assert.Equal("MA", settings.DBConnectionType)
        Assert.Equal(settings.ADefaultDBPath, settings.ADBPath)
        Assert.Equal(Path.GetDirectoryName(settings.ADBPath), settings.AFMRoot)
        Assert.True(settings.ShowWarningAboutCheckingDataReport)
        Assert.Equal(-1, settings.ATplWindowLeft)
    End Sub

    <Fact>
    Public Sub ConnectionSettersWriteTheFileOtherToolsRead()
        WriteSettingsFile("<?xml version=""1.0"" encoding=""utf-8""?><settings><DBTYPE>MA</DBTYPE><FOREIGN>kept</FOREIGN></settings>")
        Dim settings = OBVEVO.Common.Settings.Instance
        settings.Reload()

        settings.SetDBType("PG")
        settings.SetDBServer("localhost")
        settings.SetDBPort("5432")
        settings.SetSSL(True)

        Assert.Equal("PG", ReadTag("DBTYPE"))
        Assert.Equal("localhost", ReadTag("DBSERVER"))
        Assert.Equal("5432", ReadTag("DBPORT"))
        Assert.Equal("True", ReadTag("SSL"))
        Assert.Equal("kept", ReadTag("FOREIGN"))
    End Sub

    <Fact>
    Public Sub SavedOptionsComeBackAfterReload()
        Dim settings = OBVEVO.Common.Settings.Instance
        settings.Reload()
        Dim manager As Guid = Guid.NewGuid()
        Dim nextRun As New Date(2030, 5, 17, 8, 30, 0)

        settings.ASaveLog = True
        settings.AProxyPort = 3128
        settings.APageTop = 2.5
        settings.ALastManager = manager
        settings.NextMaintenanceRunDate = nextRun
        settings.EnvelopeFrom = OBVEVO.Common.Settings.EnvelopeFromEnum.ManagerSRO
        settings.Save()
        settings.ASaveLog = False
        settings.Reload()

        Assert.True(settings.ASaveLog)
        Assert.Equal(3128, settings.AProxyPort)
        Assert.Equal(2.5, settings.APageTop)
        Assert.Equal(manager, settings.ALastManager)
        Assert.Equal(nextRun, settings.NextMaintenanceRunDate)
        Assert.Equal(OBVEVO.Common.Settings.EnvelopeFromEnum.ManagerSRO, settings.EnvelopeFrom)
    End Sub

    <Fact>
    Public Sub RestoreSettingsDropsUnsavedChanges()
        Dim settings = OBVEVO.Common.Settings.Instance
        settings.Reload()
        settings.AUseProxy = True
        settings.Save()

        settings.AUseProxy = False
        settings.RestoreSettings()

        Assert.True(settings.AUseProxy)
    End Sub

    <Fact>
    Public Sub TheLocalCopyReplacesTheMainDatabaseUntilReset()
        Dim replica As String = Path.Combine(_appData, "offline", "ama.mdb")
        WriteSettingsFile("<?xml version=""1.0"" encoding=""utf-8""?><settings><DBTYPE>MA</DBTYPE><DBPATH>/srv/ama/ama.mdb</DBPATH>" &
                          "<REPLICADBPATH>" & replica & "</REPLICADBPATH></settings>")
        Dim settings = OBVEVO.Common.Settings.Instance
        settings.Reload()

        Assert.True(settings.IsLocalDB)
        Assert.Equal(replica, settings.AConnectedDBPath)
        Assert.Equal(Path.GetDirectoryName(replica), settings.AConnectedFMRoot)

        settings.ResetLocalDBPath()
        settings.RestoreMachineSettings()

        Assert.False(settings.IsLocalDB)
        Assert.Equal("/srv/ama/ama.mdb", settings.AConnectedDBPath)
        Assert.Equal("", ReadTag("REPLICADBPATH"))
    End Sub

    <Fact>
    Public Sub StoredObjectsKeepTheirType()
        Dim settings = OBVEVO.Common.Settings.Instance
        settings.Reload()
        settings.UnionPacketRequestSettings = New PacketOptions With {.Recipient = "Банк", .Copies = 2}
        settings.Save()
        settings.Reload()

        Dim restored = Assert.IsType(Of PacketOptions)(settings.UnionPacketRequestSettings)
        Assert.Equal("Банк", restored.Recipient)
        Assert.Equal(2, restored.Copies)
    End Sub

    Public Class PacketOptions
        Public Property Recipient As String
        Public Property Copies As Integer
    End Class
End Class
