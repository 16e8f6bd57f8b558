' Keeps the program's license, contract, settings and database-session records as files. Each file
' holds a UTF-8 string encrypted with Triple DES under the class's fixed key and IV, then written
' as Base64 text. Shared members handle the license, contract and session files directly. An
' instance holds a version number, a manager list and flags; Load decrypts them from the settings
' file and Save writes them back through ToString. ParseString reads exactly the XML layout that
' ToString writes, so the two must change together.
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Configuration

Namespace CreditorClaims
Friend Class LicenseStorage
#Region "Constants"

    ''' <summary>
    ''' Settings file name, resolved both beside the assembly (older location) and under the
    ''' per-user application data folder.
    ''' </summary>
    Private Const InfoFileName As String = "info.txt"
    Private Const LicenseFileName As String = "info.dat" 'файл лицензии
    Private Const ContractFileName As String = "contract.txt" 'файл договора
    ''' <summary>
    ''' Both constants are turned into bytes with UTF-8 at every encrypt and decrypt call in this
    ''' class, so changing either makes all existing files here unreadable.
    ''' </summary>
    Private Const CryptIV As String = "IV_8BYTE"
    Private Const CryptKey As String = "KEY_PLACEHOLDER_24_BYTES"

#End Region

#Region "Fields"

    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseStorage))
    Private _version As Integer
    Private _managers As ProfileSettingsList
    Private _flags As FlagItemCollection
    ''' <summary>
    ''' Empty until WriteAccessDbSession assigns a GUID-based name. It then lasts for the process,
    ''' so one process writes and deletes a single session file.
    ''' </summary>
    Private Shared _sessionFileName As String = String.Empty 'имя файла сессии с БД

#End Region

#Region "Properties"

    ''' <summary>
    ''' Возвращает полное имя файла информации прежней версии информации разработчика на диске
    ''' </summary>
    ''' <returns>Полное имя файла информации на диске</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property StorageFileNameOld() As String
        Get
            'Возвращаем путь к файлу
            Return Path.Combine(Path.GetDirectoryName(GetType(LicenseStorage).Assembly.Location), InfoFileName)
        End Get
    End Property

    ''' <summary>
    ''' Возвращает полное имя файла информации на диске
    ''' </summary>
    ''' <returns>Полное имя файла информации на диске</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property StorageFileName() As String
        Get
            'Возвращаем путь к файлу
            Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), InfoFileName)
        End Get
    End Property

    ''' <summary>
    ''' Возвращает путь к папке обновлений
    ''' </summary>
    ''' <returns>Путь к папке обновлений на диске</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property StorageDirectoryUpdate() As String
        Get
            'Возвращаем путь к папке
            Dim loResult As String = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), "Update")

            ' Creates the update folder on first read, so callers can write into the returned path
            ' without checking it.
            If Not Directory.Exists(loResult) Then Directory.CreateDirectory(loResult)

            Return loResult
        End Get
    End Property

    ''' <summary>
    ''' Возвращает полное имя файла договора на диске
    ''' </summary>
    ''' <returns>Полное имя файла договора на диске</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property StorageFileNameContract() As String
        Get
            'Возвращаем путь к файлу
            Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), ContractFileName)
        End Get
    End Property

    ''' <summary>
    ''' Возвращает полное имя файла лицензии
    ''' </summary>
    ''' <returns>Полное имя файла лицензии на диске</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property StorageFileNameLicense() As String
        Get
            'Возвращаем путь к файлу
            Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), LicenseFileName)
        End Get
    End Property

    ''' <summary>
    ''' имя файла сессии с БД
    ''' </summary>
    Public Shared ReadOnly Property StorageFileNameAccessDB() As String
        Get
            ' Session files go in a session_access_db subfolder next to the database file named by
            ' the shared settings' ADBPath.
            Dim loFolderPath As String = String.Format("{0}\session_access_db\", Path.GetDirectoryName(OBVEVO.Common.Settings.Instance.ADBPath))
            ' Before any session is written the name is empty and the result is just the folder
            ' with its trailing backslash. Path.GetDirectoryName still yields the folder from
            ' that, so ReadAccessDbSessions works before any write.
            Dim loResultFilePath As String = Path.Combine(loFolderPath, _sessionFileName)

            ' Creating the folder here means every caller, reading or writing, finds it present.
            If Not Directory.Exists(loFolderPath) Then Directory.CreateDirectory(loFolderPath)

            Return loResultFilePath
        End Get
    End Property

    ''' <summary>
    ''' создаем файл сессии с БД
    ''' </summary>
    Public Shared Sub WriteAccessDbSession()
        Try
            ' The name is made once per process as a new GUID plus ".txt"; later calls overwrite
            ' that same file instead of adding another.
            If _sessionFileName = String.Empty Then
                _sessionFileName = String.Format("{0}", Guid.NewGuid.ToString + "." + "txt")
            End If

            Dim loWriter As StreamWriter = File.CreateText(StorageFileNameAccessDB)
            ' The record holds only the machine name and user name, serialized to JSON before
            ' encryption.
            Dim lojs As String = GARTARO.ServerLicense.Models.JsonFunctions.WriteToString(New GARTARO.ServerLicense.Models.session_access_db() With {.pc_name = System.Environment.MachineName, .user_name = System.Environment.UserName})
            Dim loTripleDes As New LicenseEncryptor(CipherAlgorithm.TripleDes)
            loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)

            ' Encrypts the UTF-8 bytes, then Base64-encodes the result so the file stays plain
            ' text; ReadAccessDbSessions undoes these steps in reverse order.
            loWriter.Write(Convert.ToBase64String(loTripleDes.Encrypt(System.Text.Encoding.UTF8.GetBytes(lojs), System.Text.Encoding.UTF8.GetBytes(CryptKey))))
            loWriter.Flush()
            loWriter.Close()
        Catch ex As Exception
            ' Failures are only logged, not rethrown, so the caller continues even if no session
            ' file was written.
            _log.ErrorFormat("Ошибка при создании файла сессии бд: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' читаем все файлы сессии с БД
    ''' </summary>
    Public Shared Function ReadAccessDbSessions() As List(Of GARTARO.ServerLicense.Models.session_access_db)
        'список файлов в заданной дериктории
        Dim d As IO.DirectoryInfo = New IO.DirectoryInfo(Path.GetDirectoryName(StorageFileNameAccessDB))
        ' Every file in the folder is treated as a session file, whatever its name.
        Dim Files() As FileInfo = d.GetFiles() 'Getting all files

        Dim loResult_list As New List(Of GARTARO.ServerLicense.Models.session_access_db)

        Try
            If Files.Count > 0 Then
                For Each loFile As FileInfo In Files
                    Dim loRes_item As New GARTARO.ServerLicense.Models.session_access_db
                    Dim loReder As StreamReader = loFile.OpenText()
                    Dim loCryptInfo As String = loReder.ReadToEnd
                    loReder.Close()
                    Dim loTripleDes As New LicenseDecryptor(CipherAlgorithm.TripleDes)
                    loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)
                    ' Each file goes back through Base64 decoding, decryption, UTF-8 decoding and
                    ' JSON parsing. An exception in any file ends the whole loop, and sessions
                    ' already read stay in the list.
                    loRes_item = GARTARO.ServerLicense.Models.JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.session_access_db)(System.Text.Encoding.UTF8.GetString(loTripleDes.Decrypt(Convert.FromBase64String(loCryptInfo), System.Text.Encoding.UTF8.GetBytes(CryptKey))))

                    loResult_list.Add(loRes_item)
                Next
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при чтении файлов сессии бд: {0}", ex.Message)
        End Try

        ' Empty when the folder has no files or the first file fails to read.
        Return loResult_list
    End Function

    ''' <summary>
    ''' удаляем файл сессии с БД
    ''' </summary>
    Public Shared Sub DeleteAccessDbSession()
        Try
            ' Removes only this process's file. If no session was written, the path is the folder
            ' itself; File.Exists returns False for a directory, so nothing is deleted.
            If File.Exists(StorageFileNameAccessDB) Then
                File.Delete(StorageFileNameAccessDB)
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при удалении файла сессии бд: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the license file with Sum, encoded the same way as the other files; any error
    ''' propagates to the caller.
    ''' </summary>
    Public Shared Sub SaveLicense(ByVal Sum As String)
        Using loWriter As StreamWriter = File.CreateText(StorageFileNameLicense)

            Dim loTripleDes As New LicenseEncryptor(CipherAlgorithm.TripleDes)
            loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)
            loWriter.Write(Convert.ToBase64String(loTripleDes.Encrypt(System.Text.Encoding.UTF8.GetBytes(Sum), System.Text.Encoding.UTF8.GetBytes(CryptKey))))
        End Using
    End Sub
    ''' <summary>
    ''' Reverses SaveLicense. A missing file or bad content throws to the caller, unlike
    ''' LoadContract.
    ''' </summary>
    Public Shared Function LoadLicense() As String
        Dim loResult As String = String.Empty

        Using loReder As StreamReader = File.OpenText(StorageFileNameLicense)
            Dim loCriptoStr As String = loReder.ReadToEnd
            Dim loTripleDes As New LicenseDecryptor(CipherAlgorithm.TripleDes)
            loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)

            loResult = System.Text.Encoding.UTF8.GetString(loTripleDes.Decrypt(Convert.FromBase64String(loCriptoStr), System.Text.Encoding.UTF8.GetBytes(CryptKey)))
        End Using

        Return loResult
    End Function

    ''' <summary>
    ''' Same encoding as SaveLicense, written to the contract file, with no error handling.
    ''' </summary>
    Public Shared Sub SaveContract(ByVal ldmr As String)
        Dim loWriter As StreamWriter = File.CreateText(StorageFileNameContract)

        Dim loTripleDes As New LicenseEncryptor(CipherAlgorithm.TripleDes)
        loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)
        loWriter.Write(Convert.ToBase64String(loTripleDes.Encrypt(System.Text.Encoding.UTF8.GetBytes(ldmr), System.Text.Encoding.UTF8.GetBytes(CryptKey))))
        loWriter.Flush()
        loWriter.Close()
    End Sub
    ''' <summary>
    ''' Any failure, including a missing file, leaves the result empty, so an empty return covers
    ''' both no contract and an empty one.
    ''' </summary>
    Public Shared Function LoadContract() As String
        Dim loResult As String = String.Empty
        Try
            Dim loReder As StreamReader = File.OpenText(StorageFileNameContract)
            Dim loCryptInfo As String = loReder.ReadToEnd

            loReder.Close()

            Dim loTripleDes As New LicenseDecryptor(CipherAlgorithm.TripleDes)
            loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)

            loResult = System.Text.Encoding.UTF8.GetString(loTripleDes.Decrypt(Convert.FromBase64String(loCryptInfo), System.Text.Encoding.UTF8.GetBytes(CryptKey)))
        Catch ex As Exception

        End Try

        Return loResult
    End Function

    ''' <summary>
    ''' удаляем файлы информации, договора и лицензии
    ''' </summary>
    Public Shared Sub DeleteStorageFiles()
        Try
            ' Only the per-user settings file is removed; the older copy beside the assembly is
            ' left. An error ends the sequence quietly, so a failure on an earlier file leaves the
            ' later ones in place.
            If My.Computer.FileSystem.FileExists(StorageFileName) Then
                My.Computer.FileSystem.DeleteFile(StorageFileName)
            End If
            If My.Computer.FileSystem.FileExists(StorageFileNameContract) Then
                My.Computer.FileSystem.DeleteFile(StorageFileNameContract)
            End If
            If My.Computer.FileSystem.FileExists(StorageFileNameLicense) Then
                My.Computer.FileSystem.DeleteFile(StorageFileNameLicense)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public ReadOnly Property Version() As Integer
        Get
            Return _version
        End Get
    End Property

    ''' <summary>
    ''' Возвращает Managers
    ''' </summary>
    ''' <value>Список Менеджеров</value>
    ''' <returns>список менеджеров</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Managers() As ProfileSettingsList
        Get
            Return _managers
        End Get
    End Property

    Public ReadOnly Property Flags() As FlagItemCollection
        Get
            Return Me._flags
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Инициализация класса
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me._version = 0
        Me._managers = New ProfileSettingsList
        Me._flags = New FlagItemCollection
        ' Load resets these fields again. A ConfigurationErrorsException from Load escapes the
        ' constructor.
        Me.Load()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Считывание информации о конфигурации из шифрованного файла
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Load()
        ' Starts from defaults, so a missing file leaves version 0 and empty collections.
        Me.ResetState()

        Try
            If File.Exists(StorageFileName) Then
                'Файл есть
                'Считаем информацию о параметрах
                Dim loReder As StreamReader = File.OpenText(StorageFileName)
                Dim loCryptInfo As String = loReder.ReadToEnd

                loReder.Close()

                Dim loTripleDes As New LicenseDecryptor(CipherAlgorithm.TripleDes)
                loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)

                ' ParseString has its own catch, so most parse errors reset state there instead of
                ' reaching this handler.
                Call ParseString(System.Text.Encoding.UTF8.GetString(loTripleDes.Decrypt(Convert.FromBase64String(loCryptInfo), System.Text.Encoding.UTF8.GetBytes(CryptKey))))
            End If
        Catch ex As Exception
            'Если грохнулись на считывании файла, то пробрасываем исключение дальше
            If TypeOf ex Is ConfigurationErrorsException Then
                ' Only configuration errors pass through. Every other error, such as bad Base64 or
                ' failed decryption, is treated as if no file existed.
                Throw ex
            End If

            'Иначе инициализируем переменные и считаем что файла нет
            ResetState()
        End Try
    End Sub

    ''' <summary>
    '''  сохранение информацию о конфигурации в файл
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Save()
        ' Saves whatever ToString returns. If ToString fails it returns an empty string, which is
        ' still encrypted and saved, and Load later reads that back as defaults.
        Dim lowriter As StreamWriter = File.CreateText(StorageFileName)
        Dim loTripleDes As New LicenseEncryptor(CipherAlgorithm.TripleDes)
        loTripleDes.IV = System.Text.Encoding.UTF8.GetBytes(CryptIV)

        lowriter.Write(Convert.ToBase64String(loTripleDes.Encrypt(System.Text.Encoding.UTF8.GetBytes(ToString), System.Text.Encoding.UTF8.GetBytes(CryptKey))))

        lowriter.Flush()
        lowriter.Close()
    End Sub

    ''' <summary>
    ''' Сбрасывание переменных в начальное значение
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetState()
        Me._version = 0
        Me._managers = New ProfileSettingsList
        Me._flags = New FlagItemCollection
    End Sub

    ''' <summary>
    ''' Преобразование всего класса в строковый вид
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Try
            Dim lsw_Stream As New System.IO.StringWriter
            Dim lxw_Writer As New System.Xml.XmlTextWriter(lsw_Stream)

            ' Layout is <p><v>version</v><m>managers XML</m><f>flags text</f></p>; for example,
            ' version 3 starts <p><v>3</v>.
            lxw_Writer.WriteStartElement("p")
            lxw_Writer.WriteElementString("v", CStr(Me._version))

            lxw_Writer.WriteStartElement("m")
            ' WriteRaw inserts the managers' XML unescaped so ParseString can read it back as
            ' markup with ReadOuterXml, whereas the flags are written as escaped element text.
            lxw_Writer.WriteRaw(Me._managers.ToString)

            lxw_Writer.WriteEndElement()
            lxw_Writer.WriteElementString("f", Me._flags.ToString)

            lxw_Writer.WriteEndElement()

            lxw_Writer.Close()
            Return lsw_Stream.ToString
        Catch ex As Exception
            AppInfo.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Перевод строки в тип
    ''' </summary>
    ''' <param name="Value">Строка</param>
    ''' <remarks></remarks>
    Private Sub ParseString(ByVal Value As String)
        Try
            Dim llst_List As New ProfileSettingsList
            Dim lxtr_Reader As XmlTextReader = New XmlTextReader(Value, XmlNodeType.Element, Nothing)

            ' Reads in the exact order ToString writes. A missing or out-of-order element throws,
            ' and the catch resets all fields, including any already read.
            lxtr_Reader.ReadStartElement("p")

            ' A non-numeric v value makes the conversion throw, which also lands in the catch and
            ' resets state.
            Me._version = CType(lxtr_Reader.ReadElementString("v"), Integer)


            lxtr_Reader.ReadStartElement("m")

            ' ReadOuterXml takes the element inside m and moves past it, leaving the reader on the
            ' closing m tag that ReadEndElement consumes next.
            Me._managers = ProfileSettingsList.FromXml(lxtr_Reader.ReadOuterXml())

            lxtr_Reader.ReadEndElement()


            ' The flags text is handed to FlagItemCollection.Deserialize, the counterpart of the
            ' flags ToString written above.
            Me._flags = FlagItemCollection.Deserialize(lxtr_Reader.ReadElementString("f"))

            lxtr_Reader.ReadEndElement()

            lxtr_Reader.Close()

        Catch ex As Exception
            'Если грохнулись на считывании файла, то пробрасываем исключение дальше
            If TypeOf ex Is ConfigurationErrorsException Then
                Throw ex
            End If

            ResetState()
        End Try
    End Sub

#End Region

End Class
End Namespace
