' Implements ISpousePropsBridge for one debtor id and ManProcId pair, fixed at construction. It
' hands out a statistics sender. It also builds a document scan controller rooted at the spouse's
' storage folder, which FileStorageBO resolves from the debtor id, the ManProcId and the spouse's
' id.
Imports GARTARO.Data.CS.Debtor.Model
Imports OBVEVO.Domain.Interfaces
Imports OBVEVO.Data.BO
Imports GARTARO.FileStore.Core.Controllers
Imports OBVEVO.Domain.DebtorFamily.Spouse
Imports App.Analytics.CardIndex

Namespace ManagerProcedureForms
    Public Class SpouseFileBridge
        Implements ISpousePropsBridge


        Private debtor_id As Guid
        Private manprocid As Guid

        Public Sub New(ByVal tDebtorId As Guid,
                       ByVal tManProcId As Guid)
            debtor_id = tDebtorId
            manprocid = tManProcId
        End Sub

        Public Function GetDatamartStatisticsBridge() As IDataMartStatistic _
            Implements ISpousePropsBridge.GetDatamartStatisticsBridge
            ' A new sender is created on each call; none is cached.
            Return New DataMartStatisticSender()
        End Function

        ''' <summary>
        ''' Validates the spouse before any storage lookup: Nothing, an empty ID and an ID that is
        ''' not a GUID each throw. For example, ID "abc" fails TryParse and raises the not-a-GUID
        ''' ArgumentException.
        ''' </summary>
        Public Function GetSpouseDocScanController(ByVal spouseData As Spouse) _
            As SpouseDocScanController _
            Implements ISpousePropsBridge.GetSpouseDocScanController

            If spouseData Is Nothing Then
                Throw New ArgumentNullException("Данные супруга не инициализированы.")
            End If

            Dim spouse_id As Guid = Nothing
            If String.IsNullOrEmpty(spouseData.ID) Then
                Throw New ArgumentException("Идентификатор супруга не указан.")
            Else
                If Guid.TryParse(spouseData.ID, spouse_id) Then
                    spouse_id = New Guid(spouseData.ID)
                Else
                    Throw New ArgumentException("Идентификатор супруга не является GUID'ом.")
                End If
            End If

            Dim folderPath As String =
                    FileStorageBO.GetSpouseFolderPath(debtor_id,
                                                      manprocid,
                                                      spouse_id,
                                                      Nothing)

            Return New SpouseDocScanController(folderPath, spouseData)
        End Function
    End Class
End Namespace
