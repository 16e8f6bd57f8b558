' Keeps the license on disk as JSON through LicenseStorage. WriteLicenseFile bundles the envelope,
' the managers list from LicenseManager and a usage date. ReadLicenseFile loads the file back,
' decrypts the envelope and returns the file only when validation passes. A shared DateTime field
' carries the usage date between calls, and the write path and ContainsManager both read the
' stored file afresh each time.
Imports System.IO
Imports log4net
Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class LicenseFileManager
    ''' <summary>
    ''' Set when the type is initialised. It moves to the current time on each accepted write check,
    ''' and to SLFunctions.GetCurrentDate when the two differ by a day or more.
    ''' </summary>
    Private Shared date_time_питавый_перменную_аккумуляция_active_program_минут As DateTime = DateTime.Now
    Private Shared log As ILog = log4net.LogManager.GetLogger(GetType(LicenseFileManager))
    Public Shared Sub WriteLicenseFile(ByVal envelope As license_envelope)
        'Для каждого использования программы(при повторном запуске в эту же минуту время не накапливается)
        Try
            ' A stored usage date later than now stops the write after a warning. A missing, empty
            ' or rejected stored file lets the write proceed.
            If Not JudgeDateUsageProgramDayReturnStateFile() Then
                Return
            End If
            Dim current_date_time_питавый_перменную_аккумуляция_active_program_минут As DateTime = SLFunctions.GetCurrentDate()
            Dim temp_date_time_питавый_перменную_аккумуляция_active_program_минут As TimeSpan = date_time_питавый_перменную_аккумуляция_active_program_минут - current_date_time_питавый_перменную_аккумуляция_active_program_минут
            ' TimeSpan.Days truncates toward zero, so only a gap of 24 hours or more in either
            ' direction replaces the field. For example, 10:00 against 11:00 the next day gives
            ' -25 hours and Days = -1, so the field is replaced; a 5-hour gap gives Days = 0 and
            ' the field is kept.
            If temp_date_time_питавый_перменную_аккумуляция_active_program_минут.Days <> 0 Then
                date_time_питавый_перменную_аккумуляция_active_program_минут = current_date_time_питавый_перменную_аккумуляция_active_program_минут
            End If
            'convert to json
            Dim managers = LicenseManager.ManagersFromServer
            Dim license_file = New license_file() With {
            .managers = managers,
            .license_envelope = envelope,
            .usage_date = date_time_питавый_перменную_аккумуляция_active_program_минут
        }
            Dim json As String = JsonFunctions.WriteToString(license_file)
            LicenseStorage.SaveLicense(json)
        Catch ex As Exception
            ' Every failure here, including parse or decrypt errors raised while reading the
            ' stored file above, is logged by message and not rethrown.
            log.ErrorFormat("Ошибка записи лицензии: {0}", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' With an empty file, ReadLicenseFile logs and returns Nothing, so the next write skips the
    ''' date check.
    ''' </summary>
    Public Shared Sub ClearLicenseFile()
        LicenseStorage.SaveLicense("")
    End Sub

    Private Shared Function JudgeDateUsageProgramDayReturnStateFile() As Boolean
        Dim license_file = ReadLicenseFile()
        If license_file IsNot Nothing Then
            ' Equality counts as not in the future, but a stored date even a moment ahead of the
            ' clock blocks writing.
            If license_file.usage_date <= DateTime.Now Then
                date_time_питавый_перменную_аккумуляция_active_program_минут = DateTime.Now
            Else
                Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой.")
                Return False
            End If
        End If
        Return True
    End Function

    Public Shared Function IsDateNotInFuture(ByVal checkDate As DateTime) As Boolean
        ' The check is inclusive: a checkDate equal to DateTime.Now gives True.
        If checkDate <= DateTime.Now Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function ReadLicenseFile() As license_file
        Try
            Dim content As String = LicenseStorage.LoadLicense()
            If String.IsNullOrEmpty(content) Then
                log.Error("Ошибка чтения лицензии из файла. Файл пуст")
                Return Nothing
            End If
            Dim license_file As license_file = JsonFunctions.ReadFromString(Of license_file)(content)
            ' decrypt
            Dim license_unpacked As license_unpacked = JsonFunctions.ReadFromString(Of license_unpacked)(SLFunctions.DecryptLicenseGARTARO(license_file.license_envelope.license, license_file.license_envelope.license_signature))
            ' проверим структуру уже дешифрованной лицензии
            Dim check As SLFunctions = New SLFunctions()

            ' Validation uses the stored recording date, the active hours and the workspace's
            ' product edition. The unpacked license is attached only on success, so a returned
            ' file always has license_unpacked set.
            If check.IsValidLicenseFromFile(license_unpacked, license_file.date_recording, license_file.hours_active_license, WorkspaceState.ProductEdition) Then
                license_file.license_unpacked = license_unpacked

                Return license_file
            Else
                log.Error("Ошибка чтения лицензии из файла. Не проходит валидация")
                Return Nothing
            End If
        Catch ex As FileNotFoundException
            log.Error("Ошибка чтения лицензии из файла. Файл не найден")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares userName with each manager's Name in a freshly read file. It returns False when
    ''' there is no file, no managers list or no match.
    ''' </summary>
    Public Shared Function ContainsManager(ByVal userName As String) As Boolean
        Dim licenseFile = ReadLicenseFile()
        If licenseFile IsNot Nothing AndAlso licenseFile.managers IsNot Nothing Then
            Dim lic = licenseFile.managers
            For Each s In lic
                If userName = s.Name Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
End Class
End Namespace
