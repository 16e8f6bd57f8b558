Imports OBVEVO.UIBase
Imports OBVEVO.Domain.DocumentScans
Imports OBVEVO.Domain.FileStorage
Imports OBVEVO.Data.CS
Imports OBVEVO.Common
Imports OBVEVO.Domain.Files.MirrorStorage
Imports System.Windows
Imports OBVEVO.Domain.Files
Imports OBVEVO.Domain.Documents
Imports OBVEVO.Domain.Arbitr

Namespace CreditorClaims
Public Class ManagerDocScanBridge : Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge
  Private logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerDocScanBridge))

  ''' <summary>
  ''' Сохраняет список сканов в БД
  ''' </summary>
  Public Sub SaveManagerDocumentScanList(managerId As Guid, documentScanList As DocumentScanList) Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge.SaveManagerDocumentScanList
    ' Any failure in serializing or saving is logged and then passed on to the caller, so the
    ' caller learns that the list was not stored.
    Try
      Dim currentListJSON As String = Nothing

      If documentScanList IsNot Nothing Then
        currentListJSON = Newtonsoft.Json.JsonConvert.SerializeObject(documentScanList)
      End If

      ' A null list is not serialized; Nothing is passed on as the JSON string instead.
      OBVEVO.Data.BO.ManagerBO.SaveAddedDocumentsJSON(currentListJSON, managerId, Nothing, Nothing)
    Catch ex As Exception
      logger.Error(String.Format("Произошла ошибка при сохранении списка документов АУ (ИД: {0}).", managerId), ex)
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Получает путь к папке сканов документов даной заявки
  ''' </summary>
  Public Function GetManagerFolderPath(managerId As Guid) As String Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge.GetManagerFolderPath
    ' Unlike loading, this has no try block, so exceptions reach the caller.
    Return OBVEVO.Data.BO.FileStorageBO.GetManagerDocumentsFolderPath(managerId, Nothing)
  End Function

  ''' <summary>
  ''' Возвращает список сканов для данного заявки
  ''' </summary>
  Public Function GetManagerDocumentScanList(managerId As Guid) As DocumentScanList Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge.GetManagerDocumentScanList
    Try
      Dim savedListJSON As String = OBVEVO.Data.BO.ManagerBO.GetAddedDocumentsJSON(managerId, Nothing, Nothing)
      If Not String.IsNullOrEmpty(savedListJSON) Then
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of DocumentScanList)(savedListJSON)
      End If
    Catch ex As Exception
      logger.Error(String.Format("Произошла ошибка при загрузке данных о сканах документов АУ (ИД: {0}).", managerId), ex)
    End Try

    ' Reached when nothing is stored or when loading or parsing failed, so callers get an empty
    ' list in those cases.
    Return New DocumentScanList()
  End Function

  ''' <summary>
  ''' Возвращает путь к папкам БДС
  ''' </summary>
  Public Function GetCurrentFMPath() As String Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge.GetCurrentFMPath
    Return Settings.Instance.AConnectedFMRoot
  End Function

  ''' <summary>
  ''' Отправляет статистику о добавлении сканов даннных паспорта
  ''' </summary>
  Public Sub SendStatisticsAddPassport() Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge.SendStatisticsAddPassport
    AddStatistic(Interop.Datamart.DMStatisticSections.ManagerDocumentsAddPassport)
  End Sub

  ''' <summary>
  ''' Отправляет статистику о добавлении сканов в раздел ИНН
  ''' </summary>
  Public Sub SendStatisticsAddINN() Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge.SendStatisticsAddINN
    AddStatistic(Interop.Datamart.DMStatisticSections.ManagerDocumentsAddINN)
  End Sub

  ''' <summary>
  ''' Отправляет статистику о добавлении сканов в раздел СНИЛС
  ''' </summary>
  Public Sub SendStatisticsAddSNILS() Implements GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge.SendStatisticsAddSNILS
    AddStatistic(Interop.Datamart.DMStatisticSections.ManagerDocumentsAddSNILS)
  End Sub

  Private Sub AddStatistic(section As Interop.Datamart.DMStatisticSections)
    Dim controller = TryCast(AMABaseController.Instance, MainController)

    ' When the current controller does not implement MainController, the statistic is skipped
    ' without any log entry.
    If controller IsNot Nothing Then
      controller.DoSendStatisticToDatamart(section, Nothing)
    End If
  End Sub

End Class
End Namespace
