' Shared entry points that call the Russian Post batch API and copy its results into the local
' mail registry and mail-out records. The shared constructor configures tokens once, before any
' member runs. Every call builds a new API client from the configured link. Most methods log the
' original message and throw a new Exception with a fixed Russian text, so callers see only that
' text. SetSendingDate lets API errors through unchanged.
Namespace CreditorClaims
Public Class RussianPostBatchService

    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RussianPostBatchService))

    Shared Sub New()
        RussianPostHelper.ConfigureTokens()
    End Sub

    ''' <summary>
    ''' Sends the identifiers as a JSON array string and the list date as "yyyy-MM-dd". It then
    ''' stores the first returned batch id on the registry.
    ''' </summary>
    Public Shared Function CreateBatch2(wins As List(Of String), registryId As Guid, listWinsDate As DateTime) As OBVEVO.Analytics.RussianPost.Models.BatchResponse
        ' Created up front so the Catch block always has a response object to serialize, even when
        ' the API call throws.
        Dim batchResponse As New OBVEVO.Analytics.RussianPost.Models.BatchResponse
        Try
            Dim winsStringified As String = OBVEVO.Analytics.RussianPost.Models.JsonFunctions.WriteToString(Of List(Of String))(wins)
            batchResponse = GetAPI().CreateBatch(winsStringified, listWinsDate.ToString("yyyy-MM-dd"))

            ' Only the first id is used, and an empty list leaves the registry untouched. A
            ' Nothing list throws and ends in the Catch block.
            If batchResponse.result_ids.Count > 0 Then
                OBVEVO.Data.BO.Mail.MailRegistryBO.UpdateRussianPostIdByRegistryId(batchResponse.result_ids(0).ToString(), registryId)
            End If
        Catch ex As Exception
            Dim responseText = OBVEVO.Analytics.RussianPost.Models.JsonFunctions.WriteToString(Of OBVEVO.Analytics.RussianPost.Models.BatchResponse)(batchResponse)
            Log.ErrorFormat("Ошибка создания партии: {0} {1}", responseText, ex.Message)
            ' The new exception carries no inner exception; the details exist only in the log line
            ' above.
            Throw New Exception("Ошибка создания партии")
        End Try

        Return batchResponse
    End Function

    ''' <summary>
    ''' Returns the API response for the named batch unchanged. The error text refers to preparing
    ''' and sending the F103 electronic form.
    ''' </summary>
    Public Shared Function CheckinBatch(batchName As String) As OBVEVO.Analytics.RussianPost.Models.CheckinResponse
        Try
            Return GetAPI().BatchCheckin(batchName)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при подготовке и отправке электронной формы Ф103: {0}", ex.Message)
            Throw New Exception("Ошибка при подготовке и отправке электронной формы Ф103")
        End Try
    End Function

    ''' <summary>
    ''' Serializes the identifiers to JSON the same way CreateBatch2 does.
    ''' </summary>
    Public Shared Function DeleteShipments(wins As List(Of String)) As OBVEVO.Analytics.RussianPost.Models.ShipmentResponse
        Dim shipmentResponse As New OBVEVO.Analytics.RussianPost.Models.ShipmentResponse
        Try
            Dim winsStringified = OBVEVO.Analytics.RussianPost.Models.JsonFunctions.WriteToString(Of List(Of String))(wins)
            shipmentResponse = GetAPI().DeleteShipmentsFromBatch(winsStringified)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при удалении отправления из партии {0}", ex.Message)
            Throw New Exception("Ошибка при удалении отправления из партии")
        End Try
        Return shipmentResponse
    End Function

    ''' <summary>
    ''' Has no Try, so API exceptions reach the caller as they are.
    ''' </summary>
    Public Shared Sub SetSendingDate(batchName As String, year As Integer, month As Integer, day As Integer)
        GetAPI().SetSendingDateForBatch(batchName, year, month, day)
    End Sub

    Public Shared Function DownloadBatchFiles(registryId As Guid, batchName As String, fileType As String) As Boolean
        Dim filePath As String = String.Empty
        Dim result As Boolean = False

        Dim newFilesPath As String = String.Empty
        Try
            Dim api As OBVEVO.Analytics.RussianPost.RussianPostAPI = GetAPI()
            ' The archive is downloaded into this registry's own folder.
            Dim mailRegistryDir As String = RussianPostHelper.GetRegistryFolderPath(registryId)
            filePath = api.GetZipFilesForBatch(mailRegistryDir, batchName, fileType)

            ' An empty path means no archive came back. The method then returns False without
            ' prompting.
            If filePath <> String.Empty Then
                Dim archivePath As String = filePath
                ' Files are extracted into a subfolder named after the batch, inside the registry
                ' folder.
                newFilesPath = IO.Path.Combine(mailRegistryDir, batchName)
                result = RussianPostHelper.ExtractArchive(archivePath, newFilesPath)

                If result Then
                    ' The archive is deleted only after a successful extraction, so a failed one
                    ' stays on disk.
                    IO.File.Delete(archivePath)
                End If
            End If

            If result Then
                Dim result_text = $"Файлы успешно сохранёны в: {newFilesPath}{vbNewLine}{vbNewLine}Открыть папку с файлами?"
                ' Asks the user whether to open the folder. Process.Start with a directory path
                ' opens it in the system shell.
                Dim openFolder As Boolean = OBVEVO.Common.Alert.YesNo(Nothing, result_text, "")
                If openFolder Then
                    System.Diagnostics.Process.Start(newFilesPath)
                End If
            End If

        Catch ex As Exception
            Log.ErrorFormat("Ошибка получения файлов: {0}", ex.Message)
            Throw New Exception("Ошибка получения файлов")
        End Try
        Return result
    End Function

    Public Shared Function UpdateBatchShipments(batchName As String, number As String, title As String, registryId As Guid) As List(Of OBVEVO.Analytics.RussianPost.Models.ShipmentRequest)
        Dim shipmentRequestList As New List(Of OBVEVO.Analytics.RussianPost.Models.ShipmentRequest)
        Try
            Dim API = GetAPI()
            shipmentRequestList = API.GetShipmentsByBatchName(batchName)

            Dim batch As OBVEVO.Analytics.RussianPost.Models.Batch = API.GetBatchByName(batchName)

            ' Sums the raw API amounts first and divides by 100 once at the end.
            Dim total_rate As Double = 0
            For Each shipmentRequest As OBVEVO.Analytics.RussianPost.Models.ShipmentRequest In shipmentRequestList
                ' The per-shipment amount is the rate without VAT plus the VAT, divided by 100
                ' when stored. For example, 12345 + 2469 = 14814 is stored as 148.14.
                Dim shipment_rate As Double = shipmentRequest.total_rate_wo_vat + shipmentRequest.total_vat
                OBVEVO.Data.BO.MailOutBO.UpdateRussianPostInfoByRussianPostId(shipmentRequest.barcode, shipment_rate / 100, shipmentRequest.id)
                total_rate += shipment_rate
            Next
            total_rate = total_rate / 100

            ' Shows the batch name, post office, list date, shipment count and total. The total is
            ' formatted with the current culture's decimal separator.
            Dim registry_description As String = String.Format("№{0} Сдача в {1} - {2} {3} отправления {4} руб.", batch.batch_name, batch.postoffice_name, batch.list_number_date, batch.shipment_count, total_rate.ToString)
            OBVEVO.Data.BO.Mail.MailRegistryBO.UpdateRussianPostInfoByRegistryId(total_rate, registry_description, number, title, registryId)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка получения заказов партии: {0}", ex.Message)
            Throw New Exception("Ошибка получения заказов партии")
        End Try
        Return shipmentRequestList
    End Function

    Public Shared Function GetShippingPoints() As List(Of OBVEVO.Analytics.RussianPost.Models.UserShippingPoint)
        Try
            Return GetAPI().GetUserShippingPoints()
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении списка отделений приёма: {0}", ex.Message)
            Throw New Exception("Ошибка при получении списка отделений приёма")
        End Try
    End Function

    ''' <summary>
    ''' Returns a new client on each call; no instance is shared between calls.
    ''' </summary>
    Private Shared Function GetAPI() As OBVEVO.Analytics.RussianPost.RussianPostAPI
        Return New OBVEVO.Analytics.RussianPost.RussianPostAPI(OBVEVO.Common.Settings.Instance.RussianPostAPILink)
    End Function


End Class

End Namespace
