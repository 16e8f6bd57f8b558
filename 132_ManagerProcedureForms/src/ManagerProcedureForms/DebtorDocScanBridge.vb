' Connects the debtor document-scan interface to shared application objects. The debtor's scan
' list is kept as JSON text: it is deserialized on read and serialized on save. Reads log any
' error and return a list instead of failing, while saves log the error and rethrow it, so a
' failed write reaches the caller. The three statistics methods each pass one fixed section to a
' single helper, which forwards it to the main controller when one is present. Each BO call passes
' Nothing for its trailing arguments.
Imports GARTARO.FileStore.Core.Interfaces
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Domain.DocumentScans
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms

    Public Class DebtorDocScanBridge
        Implements IDebtorDocScanBridge
        ''' <summary>
        ''' Shared by both scan-list methods to record failures together with the debtor id.
        ''' </summary>
        Private log As ILog = LogManager.GetLogger(GetType(DebtorDocScanBridge))

        Public Function GetDebtorFolderPath(ByVal dbtId As Guid,
                                            ByVal manProcId As Guid) As String Implements IDebtorDocScanBridge.GetDebtorFolderPath
            ' Passes no transaction.
            Return BO.FileStorageBO.GetDebtorFolderPath(dbtId, manProcId, Nothing)
        End Function

        ''' <summary>
        ''' Never returns Nothing: no stored data or a read or parse failure gives an empty list,
        ''' and failures are only logged.
        ''' </summary>
        Public Function GetDebtorDocumentScanList(ByVal debtorId As Guid) As DocumentScanList Implements IDebtorDocScanBridge.GetDebtorDocumentScanList
            Try
                Dim documentsJson = BO.DeptorBO.GetPersonalDocumentsJSON(debtorId, Nothing, Nothing)
                ' An empty or Nothing string skips deserialization and falls through to the new
                ' empty list below.
                If (Not String.IsNullOrEmpty(documentsJson)) Then
                    ' Malformed JSON makes this call throw, and the Catch below turns that into a
                    ' logged error.
                    Return JsonConvert.DeserializeObject(Of DocumentScanList)(documentsJson)
                End If
            Catch ex As Exception
                log.Error($"Произошла ошибка при загрузке данных о сканах документов должника (ИД: {debtorId}).",
                          ex)
            End Try
            ' Reached when no JSON is stored or after a caught read or parse failure.
            Return New DocumentScanList()
        End Function

        Public Sub SaveDebtorDocumentScanList(ByVal debtorId As Guid,
                                              ByVal documentScans As DocumentScanList) Implements IDebtorDocScanBridge.SaveDebtorDocumentScanList
            Try
                Dim json As String = Nothing
                ' A null list is saved as null JSON.
                If (Not documentScans Is Nothing) Then
                    json = JsonConvert.SerializeObject(documentScans)
                End If
                BO.DeptorBO.SavePersonalDocumentsJSON(json, debtorId, Nothing, Nothing)
            Catch ex As Exception
                log.Error($"Произошла ошибка при сохранении списка документов должника (ИД: {debtorId}).",
                          ex)
                ' A bare Throw keeps the original exception and stack trace, so the caller learns
                ' the save failed.
                Throw
            End Try
        End Sub

        Public Function GetCurrentFMPath() As String Implements IDebtorDocScanBridge.GetCurrentFMPath
            ' Read from the shared settings instance on every call, so a changed root is seen at
            ' the next call.
            Return OBVEVO.Common.Settings.Instance.AConnectedFMRoot
        End Function

        Public Sub SendStatisticsAddPassport() Implements IDebtorDocScanBridge.SendStatisticsAddPassport
            SendStatisticsToDatamart(DMStatisticSections.AddDebtorPassportDocument) '475 DMS_ADD_PASPORT
        End Sub

        Public Sub SendStatisticsAddINN() Implements IDebtorDocScanBridge.SendStatisticsAddINN
            SendStatisticsToDatamart(DMStatisticSections.DebtorAddINNScan) '500 DMS_ADD_INN
        End Sub

        Public Sub SendStatisticsAddSNILS() Implements IDebtorDocScanBridge.SendStatisticsAddSNILS
            SendStatisticsToDatamart(DMStatisticSections.DebtorAddSNILSScan) '501 DMS_ADD_SNILS
        End Sub

        Private Sub SendStatisticsToDatamart(ByVal sectionCode As DMStatisticSections)
            ' Unlike the deals bridge, a controller of another type is skipped silently instead of
            ' throwing.
            Dim amaController = TryCast(AMABaseController.Instance, MainController)
            If (Not amaController Is Nothing) Then
                amaController.DoSendStatisticToDatamart(sectionCode, Nothing)
            End If
        End Sub
    End Class

End Namespace
