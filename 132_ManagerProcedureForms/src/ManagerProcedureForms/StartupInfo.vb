' Stores the program's licensing state on disk and gathers identifying details about the machine.
' LicenseStore turns strings into UTF-8, encrypts them with a TripleDes encryptor using one fixed
' key and IV, Base64-encodes the result and writes it to a file; each load reverses these steps in
' the opposite order. The files are a license file, a contract file and an XML state file under
' the user's application data folder, plus per-process session files in a folder beside the
' configured database path. An instance's version, manager records and flags go through ToString
' to a small XML document and come back through FromString. BiosInfo, DiskDriveInfo and OsInfo
' query WMI, and a level argument selects which fields are collected and how they are normalized.
' HashCalculator builds a CRC32 checksum from name and date fields, and the remaining classes only
' hold data.
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Management
Imports System.Configuration
Imports GARTARO.ServerLicense.Models

Namespace ManagerProcedureForms
  Friend Class LicenseStore

    Public Shared ReadOnly Property StorageFileNameOld() As String
      Get
        Return Path.Combine(Path.GetDirectoryName(GetType(LicenseStore).Assembly.Location), FileNameOld)
      End Get
    End Property

    ''' <summary>
    ''' Uses the same info.txt name as StorageFileNameOld, but under the application data folder.
    ''' Load and Save keep the encrypted XML state here.
    ''' </summary>
    Public Shared ReadOnly Property StorageFileName() As String
      Get
        Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), FileNameOld)
      End Get
    End Property

    ''' <summary>
    ''' Creates the folder on every access when it is missing, so callers can write into the
    ''' returned path directly.
    ''' </summary>
    Public Shared ReadOnly Property StorageDirectoryUpdate() As String
      Get
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA\Update")
        If Not Directory.Exists(folder) Then
          Directory.CreateDirectory(folder)
        End If
        Return folder
      End Get
    End Property

    ''' <summary>
    ''' Unlike StorageDirectoryUpdate, this property does not create the folder, so the application
    ''' data subfolder must already exist before SaveContract writes here.
    ''' </summary>
    Public Shared ReadOnly Property StorageFileNameContract() As String
      Get
        Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), FileNameContract)
      End Get
    End Property


    Public Shared ReadOnly Property StorageFileNameLicense() As String
      Get
        Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), FileName)
      End Get
    End Property


    ''' <summary>
    ''' Builds a session_access_db folder beside the directory of the configured database path and
    ''' creates it if needed. Until WriteAccessSession assigns FileNameAccessDB, the combined path
    ''' is just the folder.
    ''' </summary>
    Public Shared ReadOnly Property StorageFileNameAccessDB() As String
      Get
        Dim folder As String = IO.Path.GetDirectoryName(OBVEVO.Common.Settings.Instance.ADBPath) & "\session_access_db\"
        Dim filePath As String = Path.Combine(folder, FileNameAccessDB)

        If Not Directory.Exists(folder) Then
          Directory.CreateDirectory(folder)
        End If

        Return filePath
      End Get
    End Property

    ''' <summary>
    ''' Writes a marker file naming this machine and user, so other processes can see who has the
    ''' database open. Failures are logged and not thrown.
    ''' </summary>
    Public Shared Sub WriteAccessSession()
      Try
        ' The name is chosen once per process, as a new GUID with a .txt extension. Later calls
        ' overwrite the same file, and each process gets its own file.
        If FileNameAccessDB = String.Empty Then
          FileNameAccessDB = String.Format("{0}.{1}", Guid.NewGuid(), "txt")
        End If

        ' CreateText replaces any existing content. The JSON is serialized, encrypted with the
        ' shared key and IV, and stored as one Base64 line.
        Dim writer As StreamWriter = File.CreateText(StorageFileNameAccessDB)

        Dim json As String = GARTARO.ServerLicense.Models.JsonFunctions.WriteToString(Of session_access_db)(New session_access_db() With {
                                    .pc_name = Environment.MachineName,
                                    .user_name = Environment.UserName
                                    })


        Dim encryptor As New LicenseEncryptor(CipherAlgorithm.TripleDes)
        encryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
        writer.Write(Convert.ToBase64String(encryptor.Encrypt(Encoding.UTF8.GetBytes(json), Encoding.UTF8.GetBytes(Key))))

        writer.Flush()
        writer.Close()
      Catch ex As Exception
        _logger.ErrorFormat("Ошибка при создании файла сессии бд: {0}", ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Reads every file in the session folder. Each file is decrypted and parsed inside its own
    ''' Try, so an unreadable file is logged and skipped while the rest still load. An empty folder
    ''' yields an empty list.
    ''' </summary>
    Public Shared Function ReadAccessSessions() As List(Of session_access_db)
      ' GetDirectoryName gives the session folder whether or not a file name has been assigned
      ' yet. The listing runs before the Try, so an error here reaches the caller.
      Dim dir = New DirectoryInfo(IO.Path.GetDirectoryName(StorageFileNameAccessDB))
      Dim files = dir.GetFiles

      Dim lst = New List(Of session_access_db)()

      Try
        If files.Count > 0 Then
          For Each sessionFile As FileInfo In files
            Try

            Dim session As New session_access_db()
            Dim reader As StreamReader = sessionFile.OpenText()
            Dim text As String = reader.ReadToEnd()
            reader.Close()

            Dim decryptor As New LicenseDecryptor(CipherAlgorithm.TripleDes)
            decryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
            ' Reverses WriteAccessSession: Base64 text to cipher bytes, decrypt, UTF-8 to a JSON
            ' string, then parse into a session_access_db.
            session = GARTARO.ServerLicense.Models.JsonFunctions.ReadFromString(Of session_access_db)(Encoding.UTF8.GetString(decryptor.Decrypt(Convert.FromBase64String(text), Encoding.UTF8.GetBytes(Key))))

            lst.Add(session)
            Catch ex As Exception
              _logger.ErrorFormat("Ошибка при чтении файлов сессии бд: {0}", ex.Message)
            End Try
          Next
        End If
      Catch ex As Exception
        _logger.ErrorFormat("Ошибка при чтении файлов сессии бд: {0}", ex.Message)
      End Try

      Return lst
    End Function

    ''' <summary>
    ''' Removes only this process's own session file. If WriteAccessSession never ran, the path is
    ''' the folder, File.Exists returns False for it, and nothing is deleted.
    ''' </summary>
    Public Shared Sub DeleteAccessSession()
      Try
        If IO.File.Exists(StorageFileNameAccessDB) Then
          IO.File.Delete(StorageFileNameAccessDB)
        End If
      Catch ex As Exception
        _logger.ErrorFormat("Ошибка при удалении файла сессии бд: {0}", ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Overwrites the license file with the encrypted text. Exceptions, such as a missing folder,
    ''' propagate to the caller.
    ''' </summary>
    Public Shared Sub SaveLicense(license As String)
      Using writer As StreamWriter = File.CreateText(StorageFileNameLicense)

        Dim encryptor As New LicenseEncryptor(CipherAlgorithm.TripleDes)
        encryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
        writer.Write(Convert.ToBase64String(encryptor.Encrypt(Encoding.UTF8.GetBytes(license), Encoding.UTF8.GetBytes(Key))))
      End Using
    End Sub

    ''' <summary>
    ''' Unlike LoadContract, this lets a missing file or bad cipher text throw to the caller instead
    ''' of returning an empty string.
    ''' </summary>
    Public Shared Function LoadLicense() As String
      Dim result As String = String.Empty
      Using reader As StreamReader = IO.File.OpenText(StorageFileNameLicense)
        Dim text As String = reader.ReadToEnd()
        Dim decryptor As New LicenseDecryptor(CipherAlgorithm.TripleDes)
        decryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
        result = Encoding.UTF8.GetString(decryptor.Decrypt(Convert.FromBase64String(text), Encoding.UTF8.GetBytes(Key)))
      End Using
      Return result
    End Function

    Public Shared Sub SaveContract(contract As String)
      Dim writer As StreamWriter = File.CreateText(StorageFileNameContract)

      Dim encryptor As New LicenseEncryptor(CipherAlgorithm.TripleDes)
      encryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
      writer.Write(Convert.ToBase64String(encryptor.Encrypt(Encoding.UTF8.GetBytes(contract), Encoding.UTF8.GetBytes(Key))))

      writer.Flush()
      writer.Close()
    End Sub

    ''' <summary>
    ''' Any failure, including a missing file, is swallowed and returns String.Empty, so callers
    ''' cannot tell an absent contract from an empty one.
    ''' </summary>
    Public Shared Function LoadContract() As String
      Dim result As String = String.Empty
      Try
        Dim reader As StreamReader = IO.File.OpenText(StorageFileNameContract)
        Dim text As String = reader.ReadToEnd()
        reader.Close()
        Dim decryptor As New LicenseDecryptor(CipherAlgorithm.TripleDes)
        decryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
        result = Encoding.UTF8.GetString(decryptor.Decrypt(Convert.FromBase64String(text), Encoding.UTF8.GetBytes(Key)))
      Catch ex As Exception
      End Try
      Return result
    End Function

    ''' <summary>
    ''' Deletes the state, contract and license files but leaves session and update files alone. An
    ''' exception on one delete skips the deletes after it and is swallowed.
    ''' </summary>
    Public Shared Sub DeleteStoredFiles()
      Try
        If My.Computer.FileSystem.FileExists(StorageFileName) Then My.Computer.FileSystem.DeleteFile(StorageFileName)
        If My.Computer.FileSystem.FileExists(StorageFileNameContract) Then My.Computer.FileSystem.DeleteFile(StorageFileNameContract)
        If My.Computer.FileSystem.FileExists(StorageFileNameLicense) Then My.Computer.FileSystem.DeleteFile(StorageFileNameLicense)
      Catch ex As Exception
      End Try
    End Sub
    Private Const FileNameOld As String = "info.txt"
    Private Const FileName As String = "info.dat"
    Private Const FileNameContract As String = "contract.txt"
    ''' <summary>
    ''' Every encrypt and decrypt in this class converts this IV and the Key below to UTF-8 bytes.
    ''' Changing either one makes files already written unreadable, and their byte lengths must be
    ''' ones TripleDes accepts.
    ''' </summary>
    Private Const InitializationVector As String = "IV-PLACE"
    Private Const Key As String = "KEY-PLACEHOLDER-24-BYTES"
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseStore))
    ''' <summary>
    ''' Shared across the process and empty until the first WriteAccessSession call.
    ''' </summary>
    Private Shared FileNameAccessDB As String = String.Empty

    ''' <summary>
    ''' Per-instance state. Only Reset and FromString assign these three fields.
    ''' </summary>
    Private _version As Integer = 0
    Private _managers As ManagerRecordCollection = New ManagerRecordCollection()
    Private _flags As FlagItemCollection = New FlagItemCollection()

    Public ReadOnly Property Version() As Integer
      Get
        Return _version
      End Get
    End Property

    Public ReadOnly Property Managers() As ManagerRecordCollection
      Get
        Return _managers
      End Get
    End Property

    Public ReadOnly Property Flags() As FlagItemCollection
      Get
        Return _flags
      End Get
    End Property

    ''' <summary>
    ''' Construction reads the state file immediately, so a new instance already reflects what is on
    ''' disk.
    ''' </summary>
    Public Sub New()
      Load()
    End Sub

    ''' <summary>
    ''' Reset runs first, so a missing file leaves the default state. Any decrypt or parse error
    ''' resets again, except ConfigurationErrorsException, which is rethrown to the caller.
    ''' </summary>
    Public Sub Load()
      Reset()
      Try
        If File.Exists(StorageFileName) Then
          Dim reader As StreamReader = File.OpenText(StorageFileName)
          Dim text As String = reader.ReadToEnd()
          reader.Close()
          Dim decryptor As New LicenseDecryptor(CipherAlgorithm.TripleDes)
          decryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
          [FromString](Encoding.UTF8.GetString(decryptor.Decrypt(Convert.FromBase64String(text), Encoding.UTF8.GetBytes(Key))))
        End If
      Catch e As Exception
        If TypeOf e Is ConfigurationErrorsException Then Throw e

        Reset()
      End Try
    End Sub

    ''' <summary>
    ''' An empty string from ToString, which is what its error path returns, skips the write, so the
    ''' previous file stays intact.
    ''' </summary>
    Public Sub Save()
      Dim text As String = ToString()
      If String.IsNullOrEmpty(text) Then Return
      Dim writer As StreamWriter = File.CreateText(StorageFileName)
      Dim encryptor As New LicenseEncryptor(CipherAlgorithm.TripleDes)
      encryptor.IV = Encoding.UTF8.GetBytes(InitializationVector)
      writer.Write(Convert.ToBase64String(encryptor.Encrypt(Encoding.UTF8.GetBytes(text), Encoding.UTF8.GetBytes(Key))))
      writer.Flush()
      writer.Close()
    End Sub

    Public Sub Reset()
      _version = 0
      _managers = New ManagerRecordCollection()
      _flags = New FlagItemCollection()
    End Sub

    ''' <summary>
    ''' Produces &lt;p&gt;&lt;v&gt;version&lt;/v&gt;&lt;m&gt;manager XML&lt;/m&gt;&lt;f&gt;flags
    ''' text&lt;/f&gt;&lt;/p&gt;. The managers' output is written raw and must already be
    ''' well-formed XML, while the flags string is escaped as element text. FromString reads the
    ''' parts back in exactly this order.
    ''' </summary>
    Public Overrides Function ToString() As String
      Try
        Dim _xmlSource As New StringWriter()
        Dim _xml As New XmlTextWriter(_xmlSource)
        _xml.WriteStartElement("p")
        _xml.WriteElementString("v", _version)
        _xml.WriteStartElement("m")
        _xml.WriteRaw(_managers.ToString())
        _xml.WriteEndElement()
        _xml.WriteElementString("f", _flags.ToString())
        _xml.WriteEndElement()
        _xml.Close()
        ' Assigning to the function name sets the return value.
        ToString = _xmlSource.ToString()
      Catch e As Exception
        ' Shows the error and returns an empty string, which Save treats as nothing to save.
        AppInfo.ShowError(e)
        Return String.Empty
      End Try
    End Function

    ''' <summary>
    ''' Must read elements in the same order ToString writes them. Any failure except
    ''' ConfigurationErrorsException falls back to Reset, so a partly parsed state is never kept.
    ''' </summary>
    Private Sub [FromString](ByVal text As String)
      Try
        Dim _xml As New XmlTextReader(text, XmlNodeType.Element, Nothing)
        _xml.ReadStartElement("p")
        _version = CInt(_xml.ReadElementString("v"))
        _xml.ReadStartElement("m")
        ' ReadOuterXml takes only the first node inside m and moves past it. ReadEndElement then
        ' needs the m end tag, so the managers' XML must be a single element or parsing falls back
        ' to Reset.
        _managers = ManagerRecordCollection.FromXml(_xml.ReadOuterXml())
        _xml.ReadEndElement()
        ' The flags text is handed to FromBase64Xml, so it must be in the format that
        ' FlagItemCollection.ToString writes.
        _flags = FlagItemCollection.FromBase64Xml(_xml.ReadElementString("f"))
        _xml.ReadEndElement()
        _xml.Close()
      Catch e As Exception
        If TypeOf e Is ConfigurationErrorsException Then Throw e
        Reset()
      End Try
    End Sub
  End Class

  Friend Class HashCalculator
    ''' <summary>
    ''' Builds text in the form D{day} {FIRST} {SURNAME} {PATRONYM} M{month} Y{year}, with month
    ''' placed before year even though year comes first among the parameters. For example, day 7,
    ''' names a, b, c, month 2 and year 1 give "D7 A B C M2 Y1". Upper-casing makes the name parts
    ''' case-insensitive. A null name throws.
    ''' </summary>
    Public Shared Function ComputeChecksum(ByVal day As Integer, ByVal firstName As String, ByVal surname As String, ByVal patronym As String, ByVal year As Integer, ByVal month As Integer) As String
      Dim text As String = String.Format("D{0} {1} {2} {3} M{4} Y{5}", day, firstName.ToUpper(), surname.ToUpper(), patronym.ToUpper(), month, year)
      Dim hash As New ICSharpCode.SharpZipLib.Checksum.Crc32()
      ' Encoding.Default is the system ANSI code page on .NET Framework, so non-ASCII names can
      ' hash differently on machines with other code pages.
      hash.Update(System.Text.Encoding.Default.GetBytes(text))
      ' A CRC32 value fits in 10 decimal digits, so padding always yields exactly 10 characters.
      ' For example, 12345 becomes "0000012345".
      Return hash.Value.ToString().PadLeft(10, "0"c)
    End Function

    ''' <summary>
    ''' Groups the first ten characters as 3-3-4, so "0000012345" becomes "000-001-2345". Characters
    ''' after the tenth are ignored, and input shorter than ten characters throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function FormatSerial(ByVal serial As String) As String
      Return String.Format("{0}-{1}-{2}", serial.Substring(0, 3), serial.Substring(3, 3), serial.Substring(6, 4))
    End Function
  End Class

  Friend Class BiosInfo
    Private ReadOnly _bios_Name As String = String.Empty
    Private ReadOnly _bios_Caption As String = String.Empty
    Private ReadOnly _bios_SerialNumber As String = String.Empty
    Private ReadOnly _bios_SMBIOSBIOSVersion As String = String.Empty
    Private ReadOnly _bios_SMBIOSMajorVersion As String = String.Empty
    Private ReadOnly _bios_SMBIOSMinorVersion As String = String.Empty
    Private ReadOnly _bios_Version As String = String.Empty

    ''' <summary>
    ''' Copies each non-null property from every Win32_BIOS instance, so with several instances the
    ''' last non-null value wins. Only when level is above 2 is an empty or placeholder serial
    ''' replaced from the baseboard.
    ''' </summary>
    Public Sub New(ByVal level As Integer)

      ' информация о BIOS
      Dim sbios As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_BIOS")
      Dim obios As ManagementObject
      For Each obios In sbios.[Get]
        If obios("Name") IsNot Nothing Then _bios_Name = obios("Name").ToString()
        If obios("Caption") IsNot Nothing Then _bios_Caption = obios("Caption").ToString()
        If obios("SerialNumber") IsNot Nothing Then _bios_SerialNumber = obios("SerialNumber").ToString()
        If obios("SMBIOSBIOSVersion") IsNot Nothing Then _bios_SMBIOSBIOSVersion = obios("SMBIOSBIOSVersion").ToString()
        If obios("SMBIOSMajorVersion") IsNot Nothing Then _bios_SMBIOSMajorVersion = obios("SMBIOSMajorVersion").ToString()
        If obios("SMBIOSMinorVersion") IsNot Nothing Then _bios_SMBIOSMinorVersion = obios("SMBIOSMinorVersion").ToString()
        If obios("Version") IsNot Nothing Then _bios_Version = obios("Version").ToString()
      Next

      ' для новых BIOS, в полях серийного номера часто пусто или указано 'System Serial Number'
      ' для таких случаев используем номер материнской платы
      If level > 2 AndAlso (String.IsNullOrEmpty(_bios_SerialNumber) Or _bios_SerialNumber = "System Serial Number") Then

        Dim boardSearcher As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
        Dim board As ManagementObject
        For Each board In boardSearcher.[Get]
          ' Re-checks the same condition on each board, so once a board supplies a usable serial,
          ' later boards leave it alone.
          If board("SerialNumber") IsNot Nothing AndAlso (String.IsNullOrEmpty(_bios_SerialNumber) Or _bios_SerialNumber = "System Serial Number") Then _bios_SerialNumber = board("SerialNumber").ToString()
        Next
      End If
    End Sub

    ''' <summary>
    ''' Rebuilds the object from stored values without querying WMI.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal caption As String, ByVal serialNumber As String, ByVal smbiosBiosVersion As String, ByVal smbiosMajorVersion As String, ByVal smbiosMinorVersion As String, ByVal version As String)
      _bios_Name = name
      _bios_Caption = caption
      _bios_SerialNumber = serialNumber
      _bios_SMBIOSBIOSVersion = smbiosBiosVersion
      _bios_SMBIOSMajorVersion = smbiosMajorVersion
      _bios_SMBIOSMinorVersion = smbiosMinorVersion
      _bios_Version = version
    End Sub

    Public ReadOnly Property Name() As String
      Get
        Return _bios_Name
      End Get
    End Property

    Public ReadOnly Property Caption() As String
      Get
        Return _bios_Caption
      End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
      Get
        Return _bios_SerialNumber
      End Get
    End Property

    Public ReadOnly Property SMBIOSBIOSVersion() As String
      Get
        Return _bios_SMBIOSBIOSVersion
      End Get
    End Property

    Public ReadOnly Property SMBIOSMajorVersion() As String
      Get
        Return _bios_SMBIOSMajorVersion
      End Get
    End Property

    Public ReadOnly Property SMBIOSMinorVersion() As String
      Get
        Return _bios_SMBIOSMinorVersion
      End Get
    End Property

    Public ReadOnly Property Version() As String
      Get
        Return _bios_Version
      End Get
    End Property
  End Class

  Friend Class DiskDriveInfo

    Private _diskdrive_Models As ArrayList = New ArrayList()
    Private _diskdrive_DeviceIDs As ArrayList = New ArrayList()

    ''' <summary>
    ''' Collects nothing at level 3 or higher, which leaves DiskDriveCount at 0. Otherwise only
    ''' drives whose MediaType contains "Fixed" are considered.
    ''' </summary>
    Public Sub New(ByVal level As Integer)
      If level < 3 Then
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
        Dim drive As ManagementObject
        For Each drive In searcher.[Get]
          If drive("MediaType") IsNot Nothing AndAlso drive("MediaType").ToString().IndexOf("Fixed") >= 0 Then
            ' From level 1 upward, models whose text contains USB or Removable are left out. At
            ' level 0 every model is kept.
            If level >= 1 Then
              Dim _Model As Object = drive("Model")
              If _Model IsNot Nothing Then
                If _Model.ToString().IndexOf("USB") = -1 AndAlso _Model.ToString().IndexOf("Removable") = -1 Then _diskdrive_Models.Add(_Model.ToString())
              Else
                _diskdrive_Models.Add(String.Empty)
              End If
            Else
              _diskdrive_Models.Add(IIf(drive("Model") IsNot Nothing, drive("Model").ToString(), String.Empty))
            End If
            ' The device ID is added for every fixed drive, including those whose model was
            ' skipped above, so the two lists are filled independently.
            _diskdrive_DeviceIDs.Add(IIf(drive("DeviceID") IsNot Nothing, drive("DeviceID").ToString(), String.Empty))
          End If
        Next
      End If
    End Sub

    Public Sub New(ByVal models As ArrayList, ByVal deviceIDs As ArrayList)
      _diskdrive_Models.AddRange(models)
      _diskdrive_DeviceIDs.AddRange(deviceIDs)
    End Sub

    ''' <summary>
    ''' The count comes from the model list only.
    ''' </summary>
    Public ReadOnly Property DiskDriveCount() As Integer
      Get
        Return _diskdrive_Models.Count
      End Get
    End Property

    Default Public ReadOnly Property Model(ByVal index As Integer) As String
      Get
        Return CType(_diskdrive_Models(index), String)
      End Get
    End Property

    Public Function GetDeviceId(ByVal index As Integer) As String
      Return CType(_diskdrive_DeviceIDs(index), String)
    End Function
  End Class

  Friend Class OsInfo
    Private ReadOnly _os_BootDevice As String = String.Empty
    Private ReadOnly _os_Name As String = String.Empty
    Private ReadOnly _os_InstallDate As DateTime
    Private ReadOnly _os_RegisteredUser As String = String.Empty
    Private ReadOnly _os_SerialNumber As String = String.Empty
    Private ReadOnly _os_SystemDirectory As String = String.Empty

    ''' <summary>
    ''' Values come from each Win32_OperatingSystem instance. Name is pipe-separated, as in
    ''' "Edition|C:\WINDOWS|\Device\Harddisk0\Partition2".
    ''' </summary>
    Public Sub New(ByVal level As Integer)
      Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
      Dim os As ManagementObject
      For Each os In searcher.[Get]
        If os("Name") IsNot Nothing Then _os_Name = os("Name").ToString()
        If os("CSDVersion") IsNot Nothing AndAlso os("CSDVersion").ToString() <> String.Empty Then
          ' Puts the service pack text just before the first pipe, giving for example "Edition
          ' SP|C:\WINDOWS|...".
          Dim spIndex As Integer = _os_Name.IndexOf("|"c)
          If spIndex > -1 Then _os_Name = _os_Name.Insert(spIndex, " " + os("CSDVersion").ToString())
        End If

        If level >= 1 Then
          ' From level 1 upward, everything from the second pipe onward is dropped, so
          ' "Edition|C:\WINDOWS|\Device\Harddisk0\Partition2" becomes "Edition|C:\WINDOWS".
          Dim iFirst As Integer = _os_Name.IndexOf("|"c)
          If iFirst > -1 AndAlso iFirst + 1 < _os_Name.Length Then
            Dim iSecond As Integer = _os_Name.IndexOf("|"c, iFirst + 1)
            If iSecond > -1 Then _os_Name = _os_Name.Substring(0, iSecond)
          End If
        End If

        If os("SerialNumber") IsNot Nothing Then _os_SerialNumber = os("SerialNumber").ToString()
        ' Install date, registered user and system directory are read only below level 3, and the
        ' boot device only at level 0. Otherwise they keep their defaults.
        If level < 3 Then
          If level < 1 AndAlso os("BootDevice") IsNot Nothing Then _os_BootDevice = os("BootDevice").ToString()
          _os_InstallDate = InstallDateParser.ParseInstallDate(os("InstallDate").ToString())

          If os("RegisteredUser") IsNot Nothing Then _os_RegisteredUser = os("RegisteredUser").ToString()
          If os("SystemDirectory") IsNot Nothing Then _os_SystemDirectory = os("SystemDirectory").ToString()
        End If

        ' Upper-casing from level 2 upward makes these values compare the same regardless of case.
        If level >= 2 Then
          _os_Name = _os_Name.ToUpper()
          _os_SerialNumber = _os_SerialNumber.ToUpper()
          _os_SystemDirectory = _os_SystemDirectory.ToUpper()
        End If
      Next
    End Sub

    Public Sub New(ByVal MI_Os_BootDevice As String, ByVal MI_Os_Name As String, ByVal MI_Os_InstallDate As DateTime, ByVal MI_Os_RegisteredUser As String, ByVal MI_Os_SerialNumber As String, ByVal MI_Os_SystemDirectory As String)
      _os_BootDevice = MI_Os_BootDevice
      _os_Name = MI_Os_Name
      _os_InstallDate = MI_Os_InstallDate
      _os_RegisteredUser = MI_Os_RegisteredUser
      _os_SerialNumber = MI_Os_SerialNumber
      _os_SystemDirectory = MI_Os_SystemDirectory
    End Sub

    Public ReadOnly Property BootDevice() As String
      Get
        Return _os_BootDevice
      End Get
    End Property

    Public ReadOnly Property Name() As String
      Get
        Return _os_Name
      End Get
    End Property

    Public ReadOnly Property InstallDate() As DateTime
      Get
        Return _os_InstallDate
      End Get
    End Property

    Public ReadOnly Property RegisteredUser() As String
      Get
        Return _os_RegisteredUser
      End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
      Get
        Return _os_SerialNumber
      End Get
    End Property

    Public ReadOnly Property SystemDirectory() As String
      Get
        Return _os_SystemDirectory
      End Get
    End Property
  End Class

  Friend Module InstallDateParser
    ''' <summary>
    ''' WMI dates start with the fourteen digits yyyyMMddHHmmss, followed by fractions and a UTC
    ''' offset that are ignored here. Input shorter than 14 characters or not in this form throws.
    ''' </summary>
    Public Function ParseInstallDate(ByVal value As String) As DateTime
      Return DateTime.ParseExact(value.Substring(0, 14), "yyyyMMddHHmmss", Nothing)
    End Function
  End Module

  ''' <summary>
  ''' ToString returns Title, so lists and combo boxes that display this object show the title.
  ''' </summary>
  Public Class LicenseRecord
    Public Comment As String = String.Empty
    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used.
    ''' </summary>
    Public _ids As LicenseIds = Nothing
    Public Title As String

    Public Sub New()
    End Sub

    Public Sub New(title As String, firstId As Guid, secondId As Guid, thirdId As Guid, fourthId As Guid, comment As String)
      Me.Title = title
      Me._ids = New LicenseIds(firstId, secondId, thirdId, fourthId)
      Me.Comment = comment
    End Sub

    Public Overrides Function ToString() As String
      Return Title
    End Function
  End Class

  Public Class LicenseIds
    Public FirstId As Guid = Guid.Empty
    Public SecondId As Guid = Guid.Empty
    Public ThirdId As Guid = Guid.Empty
    Public FourthId As Guid = Guid.Empty
    Public Sub New(ByVal firstId As Guid, ByVal secondId As Guid, ByVal thirdId As Guid, ByVal fourthId As Guid)
      Me.FirstId = firstId
      Me.SecondId = secondId
      Me.ThirdId = thirdId
      Me.FourthId = fourthId
    End Sub
  End Class

  Public Class FilterPair
    Public Property First() As GARTARO.Filters.Core.NamedCustomDBFilter
    Public Property Second() As GARTARO.Filters.Core.NamedCustomDBFilter
    ''' <summary>
    ''' Returns an empty string when First is missing, even if Second is set. With both set, names
    ''' "A" and "B" give "A;B".
    ''' </summary>
    Public ReadOnly Property Name() As String
      Get
        If First Is Nothing Then Return String.Empty
        If Second Is Nothing Then Return First.Name
        Return String.Join(";", First.Name, Second.Name)
      End Get
    End Property
    Public Sub New()
    End Sub
  End Class

End Namespace
