' Reads and writes the local license file as JSON. The file holds the license envelope, the
' manager list from the server and a usage date. SaveLicense first checks the stored usage date
' through ReadLicenseFile. It then keeps _lastUsageDate in step with the server date and writes
' the file. ReadLicenseFile decrypts and checks the envelope and returns Nothing when it can't
' produce a valid license. HasManagerNamed builds on that result.
Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models

Namespace ManagerProcedureForms
Public Class LicenseManager
    ''' <summary>
    ''' This shared field holds the usage date that SaveLicense writes to the file. IsUsageDateValid
    ''' and SaveLicense both move it.
    ''' </summary>
    Private Shared _lastUsageDate As DateTime = DateTime.Now
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseManager))

    Public Shared Sub SaveLicense(envelope As license_envelope)
        Try
            ' When the stored usage date lies after the current clock, the user is warned and
            ' nothing is written.
            If Not IsUsageDateValid() Then
                Exit Sub
            End If
            Dim asServerCurrentDate As Date = SLFunctions.GetCurrentDate()
            ' TimeSpan.Days counts only whole days. A 30-hour gap gives 1, so the server date is
            ' taken; a 20-hour gap gives 0, so the local value is kept.
            If (_lastUsageDate - asServerCurrentDate).Days <> 0 Then
                _lastUsageDate = asServerCurrentDate
            End If

            Dim serverManagers = LicenseManager3.ManagersFromServer
            LicenseStore.SaveLicense(JsonFunctions.WriteToString(New license_file With {.managers = serverManagers, .license_envelope = envelope, .usage_date = _lastUsageDate}))
        Catch ex As Exception
            ' Any failure while saving is logged, and the method returns without throwing.
            _log.ErrorFormat("Ошибка записи лицензии: {0}", ex.Message)
        End Try
    End Sub

    Public Shared Sub ClearLicenseFile()
        ' An empty string is written, which ReadLicenseFile then treats as an empty file.
        LicenseStore.SaveLicense("")
    End Sub

    Private Shared Function IsUsageDateValid() As Boolean
        Dim storedLicense = ReadLicenseFile()
        If Not storedLicense Is Nothing Then
            ' A stored date that equals or precedes now passes, and the in-memory usage date is
            ' moved to now.
            If storedLicense.usage_date <= DateTime.Now Then
                _lastUsageDate = DateTime.Now
            Else
                OBVEVO.Common.Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой.")
                Return False
            End If
        End If

        Return True
    End Function

    Public Shared Function IsDateNotInFuture(value As DateTime) As Boolean
        If value > DateTime.Now Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function ReadLicenseFile() As license_file
        Try
            Dim fileContent As String = LicenseStore.LoadLicense()
            If String.IsNullOrEmpty(fileContent) Then
                _log.Error("Ошибка чтения лицензии из файла. Файл пуст")
            Else
                Dim licenseFile As license_file = JsonFunctions.ReadFromString(Of license_file)(fileContent)
                ' The envelope's license is decrypted with its signature, then parsed as a second
                ' JSON document.
                Dim licenseUnpacked As license_unpacked = JsonFunctions.ReadFromString(Of license_unpacked)(SLFunctions.DecryptLicenseGARTARO(licenseFile.license_envelope.license, licenseFile.license_envelope.license_signature))
                Dim licenseChecker = New SLFunctions()
                ' Validation also uses the recording date, the active hours and the product
                ' edition stored in the file.
                If licenseChecker.IsValidLicenseFromFile(licenseUnpacked, licenseFile.date_recording, licenseFile.hours_active_license, WorkspaceState.ProductEdition) Then
                    licenseFile.license_unpacked = licenseUnpacked
                    Return licenseFile
                Else
                    _log.Error("Ошибка чтения лицензии из файла. Не проходит валидация")
                End If
            End If
        Catch ex As IO.FileNotFoundException
            ' Only a missing file is caught here; other exceptions reach the caller.
            _log.Error("Ошибка чтения лицензии из файла. Файл не найден")
        End Try
        ' The method returns Nothing for an empty file, a failed validation or a missing file.
        Return Nothing
    End Function

    Public Shared Function HasManagerNamed(name As String) As Boolean
        Dim license = ReadLicenseFile()
        If license IsNot Nothing AndAlso license.managers IsNot Nothing Then
            For Each manager As managers In license.managers
                ' A match needs the name to be equal to a manager's Name, and the first match ends
                ' the search.
                If name = manager.Name Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

End Class
End Namespace
