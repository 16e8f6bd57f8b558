Imports System.Globalization
Imports System.Xml

''' <summary>
''' The program's settings, kept in the XML file settings.config under the user's application
''' data folder (EvvoTo\AMA). Each setting is a child element of the root named after it, with its
''' value as text. The database connection uses the tags DBTYPE, DBPATH, REPLICADBPATH, FMPATH,
''' DBSERVER, DBPORT, DBNAME, DBUSER, DBPASSWORD and SSL, which the other tools of the program read
''' from the same file; every other setting is stored under its property name. A setting the file
''' does not hold reads as its default.
''' </summary>
Partial Public Class Settings

    Public Const SettingsFileName As String = "settings.config"
    Private Const RootElementName As String = "settings"

    ''' <summary>The connection settings, written by the Set methods straight to the file.</summary>
    Private Shared ReadOnly MachineKeys As String() = {"DBTYPE", "DBPATH", "REPLICADBPATH", "FMPATH", "DBSERVER", "DBPORT", "DBNAME", "DBUSER", "DBPASSWORD", "SSL"}

    Private Shared _instance As Settings
    Private Shared ReadOnly InstanceLock As New Object()

    Private _values As New Dictionary(Of String, String)()

    Public Shared ReadOnly Property Instance As Settings
        Get
            SyncLock InstanceLock
                If _instance Is Nothing Then
                    Dim settings As New Settings()
                    settings.Reload()
                    _instance = settings
                End If
                Return _instance
            End SyncLock
        End Get
    End Property

    ''' <summary>%APPDATA%\EvvoTo\AMA\settings.config; where APPDATA is not set, the user's application data folder.</summary>
    Public Shared Function GetSettingsFilePath() As String
        Dim appData As String = Environment.GetEnvironmentVariable("APPDATA")
        If String.IsNullOrEmpty(appData) Then appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Return Path.Combine(appData, "EvvoTo", "AMA", SettingsFileName)
    End Function

#Region "File"

    Private Shared Function ReadFile() As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)()
        Dim filePath As String = GetSettingsFilePath()
        If Not File.Exists(filePath) Then Return values
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        doc.Load(filePath)
        If doc.DocumentElement Is Nothing Then Return values
        For Each node As XmlNode In doc.DocumentElement.ChildNodes
            ' The first element of a name wins, as the other readers of the file take the first.
            If node.NodeType = XmlNodeType.Element AndAlso Not values.ContainsKey(node.Name) Then values(node.Name) = node.InnerText.Trim()
        Next
        Return values
    End Function

    ''' <summary>Writes the given values into the file, keeping every other element it holds.</summary>
    Private Shared Sub WriteFile(values As IEnumerable(Of KeyValuePair(Of String, String)))
        Dim filePath As String = GetSettingsFilePath()
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        If File.Exists(filePath) Then
            doc.Load(filePath)
        End If
        If doc.DocumentElement Is Nothing Then
            doc.RemoveAll()
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            doc.AppendChild(doc.CreateElement(RootElementName))
        End If
        For Each pair In values
            Dim node As XmlNode = doc.DocumentElement.Item(pair.Key)
            If node Is Nothing Then node = doc.DocumentElement.AppendChild(doc.CreateElement(pair.Key))
            node.InnerText = If(pair.Value, String.Empty)
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(filePath))
        doc.Save(filePath)
    End Sub

    ''' <summary>Writes every setting to the file.</summary>
    Public Sub Save()
        SyncLock _values
            WriteFile(_values.ToList())
        End SyncLock
    End Sub

    ''' <summary>Reads every setting again from the file; unsaved changes are lost.</summary>
    Public Sub Reload()
        Dim values = ReadFile()
        SyncLock _values
            _values = values
        End SyncLock
    End Sub

    ''' <summary>Reads the settings again from the file, dropping the values changed since the last save.</summary>
    Public Sub RestoreSettings()
        Reload()
    End Sub

    ''' <summary>Reads the connection settings again from the file.</summary>
    Public Sub RestoreMachineSettings()
        Dim values = ReadFile()
        SyncLock _values
            For Each key In MachineKeys
                If values.ContainsKey(key) Then _values(key) = values(key) Else _values.Remove(key)
            Next
        End SyncLock
    End Sub

    ''' <summary>A copy with the same values; saving the copy writes them to the file.</summary>
    Public Function CloneSettings() As Settings
        Dim copy As New Settings()
        SyncLock _values
            copy._values = New Dictionary(Of String, String)(_values)
        End SyncLock
        Return copy
    End Function

    Private Sub SetMachineValue(key As String, value As String)
        SetValue(key, value)
        WriteFile({New KeyValuePair(Of String, String)(key, value)})
    End Sub

#End Region

#Region "Typed access"

    Protected Function GetValue(key As String, Optional defaultValue As String = "") As String
        Dim value As String = Nothing
        SyncLock _values
            If _values.TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value
        End SyncLock
        Return defaultValue
    End Function

    Protected Sub SetValue(key As String, value As String)
        SyncLock _values
            _values(key) = If(value, String.Empty)
        End SyncLock
    End Sub

    Protected Function GetBoolean(key As String, defaultValue As Boolean) As Boolean
        Dim result As Boolean
        If Boolean.TryParse(GetValue(key, Nothing), result) Then Return result
        Return defaultValue
    End Function

    Protected Sub SetBoolean(key As String, value As Boolean)
        SetValue(key, value.ToString())
    End Sub

    Protected Function GetInteger(key As String, defaultValue As Integer) As Integer
        Dim result As Integer
        If Integer.TryParse(GetValue(key, Nothing), NumberStyles.Integer, CultureInfo.InvariantCulture, result) Then Return result
        Return defaultValue
    End Function

    Protected Sub SetInteger(key As String, value As Integer)
        SetValue(key, value.ToString(CultureInfo.InvariantCulture))
    End Sub

    Protected Function GetDouble(key As String, defaultValue As Double) As Double
        Dim result As Double
        If Double.TryParse(GetValue(key, Nothing), NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
        Return defaultValue
    End Function

    Protected Sub SetDouble(key As String, value As Double)
        SetValue(key, value.ToString("R", CultureInfo.InvariantCulture))
    End Sub

    Protected Function GetDate(key As String, defaultValue As Date) As Date
        Dim result As Date
        If Date.TryParse(GetValue(key, Nothing), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, result) Then Return result
        Return defaultValue
    End Function

    Protected Sub SetDate(key As String, value As Date)
        SetValue(key, value.ToString("o", CultureInfo.InvariantCulture))
    End Sub

#End Region

#Region "Database and file storage"

    ''' <summary>"MA" (MS Access file) or "PG" (PostgreSQL server).</summary>
    Public ReadOnly Property DBConnectionType As String
        Get
            Return GetValue("DBTYPE", "MA").Trim()
        End Get
    End Property

    Public ReadOnly Property PGDBServer As String
        Get
            Return GetValue("DBSERVER")
        End Get
    End Property

    Public ReadOnly Property PGDBPort As String
        Get
            Return GetValue("DBPORT")
        End Get
    End Property

    Public ReadOnly Property PGDBName As String
        Get
            Return GetValue("DBNAME")
        End Get
    End Property

    Public ReadOnly Property PGDBUser As String
        Get
            Return GetValue("DBUSER")
        End Get
    End Property

    Public ReadOnly Property PGDBPassword As String
        Get
            Return GetValue("DBPASSWORD")
        End Get
    End Property

    Public ReadOnly Property PGSSL As Boolean
        Get
            Return GetBoolean("SSL", False)
        End Get
    End Property

    ''' <summary>%PUBLIC%\Documents\LORDATEC\ama.mdb, the database file the program uses when none is set.</summary>
    Public ReadOnly Property ADefaultDBPath As String
        Get
            Dim publicFolder As String = Environment.GetEnvironmentVariable("PUBLIC")
            If String.IsNullOrEmpty(publicFolder) Then publicFolder = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
            Return Path.Combine(publicFolder, "Documents", "LORDATEC", "ama.mdb")
        End Get
    End Property

    ''' <summary>The main (shared) MS Access database file.</summary>
    Public ReadOnly Property ADBPath As String
        Get
            Dim value As String = GetValue("DBPATH")
            Return If(String.IsNullOrEmpty(value), ADefaultDBPath, value)
        End Get
    End Property

    ''' <summary>The root folder of the documents' file storage; by default the database file's folder.</summary>
    Public ReadOnly Property AFMRoot As String
        Get
            Dim value As String = GetValue("FMPATH")
            Return If(String.IsNullOrEmpty(value), Path.GetDirectoryName(ADBPath), value)
        End Get
    End Property

    ''' <summary>The local (offline) copy of the MS Access database, empty while the main one is used.</summary>
    Public ReadOnly Property AReplicaDBPath As String
        Get
            Return GetValue("REPLICADBPATH")
        End Get
    End Property

    ''' <summary>True while the program works on a local copy of the MS Access database.</summary>
    Public ReadOnly Property IsLocalDB As Boolean
        Get
            Return DBConnectionType = "MA" AndAlso Not String.IsNullOrEmpty(AReplicaDBPath)
        End Get
    End Property

    ''' <summary>The database file the program is connected to: the local copy when one is set, else the main file.</summary>
    Public ReadOnly Property AConnectedDBPath As String
        Get
            Return If(IsLocalDB, AReplicaDBPath, ADBPath)
        End Get
    End Property

    ''' <summary>The file storage in use: next to the local copy when one is set, else the main storage.</summary>
    Public ReadOnly Property AConnectedFMRoot As String
        Get
            Return If(IsLocalDB, Path.GetDirectoryName(AReplicaDBPath), AFMRoot)
        End Get
    End Property

    ''' <summary>True when the main MS Access database file is there.</summary>
    Public Function ExistsDB() As Boolean
        Return File.Exists(ADBPath)
    End Function

    Public Sub SetDBType(value As String)
        SetMachineValue("DBTYPE", value)
    End Sub

    Public Sub SetDBPath(value As String)
        SetMachineValue("DBPATH", value)
    End Sub

    Public Sub SetLocalDBPath(value As String)
        SetMachineValue("REPLICADBPATH", value)
    End Sub

    ''' <summary>Leaves the local copy: the main database is used again.</summary>
    Public Sub ResetLocalDBPath()
        SetMachineValue("REPLICADBPATH", String.Empty)
    End Sub

    Public Sub SetFMRoot(value As String)
        SetMachineValue("FMPATH", value)
    End Sub

    Public Sub SetDBServer(value As String)
        SetMachineValue("DBSERVER", value)
    End Sub

    Public Sub SetDBPort(value As String)
        SetMachineValue("DBPORT", value)
    End Sub

    Public Sub SetDBName(value As String)
        SetMachineValue("DBNAME", value)
    End Sub

    Public Sub SetDBUser(value As String)
        SetMachineValue("DBUSER", value)
    End Sub

    Public Sub SetDBPassword(value As String)
        SetMachineValue("DBPASSWORD", value)
    End Sub

    Public Sub SetSSL(value As Boolean)
        SetMachineValue("SSL", value.ToString())
    End Sub

    ''' <summary>Points the program back at the default database file and its folder as file storage.</summary>
    Public Sub ResetDefault()
        SetMachineValue("DBPATH", String.Empty)
        SetMachineValue("FMPATH", String.Empty)
        SetMachineValue("REPLICADBPATH", String.Empty)
    End Sub

#End Region

End Class
