' Connects the manager document-scan interface to the business-object layer, application settings
' and the main controller. Each manager's scan list is stored as a single JSON string through
' BO.ManagerBO: saving serializes the list and loading deserializes the same text. Errors are
' handled asymmetrically: save logs and rethrows, while load logs, swallows the error and returns
' an empty list. The statistics methods only pick a section and pass it to the controller.
Imports log4net
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.DocumentScans
Imports GARTARO.FileStore.Core.Interfaces
Imports gartaro.mod
Imports OBVEVO.UIBase


Namespace ManagerProcedureForms

	Public Class ManagerDocumentScanBridge
		Implements IManagerDocScanBridge
		Private _log As ILog = LogManager.GetLogger(GetType(ManagerDocumentScanBridge))

		Public Sub SaveManagerDocumentScanList(ByVal managerId As Guid, ByVal scanList As DocumentScanList) Implements IManagerDocScanBridge.SaveManagerDocumentScanList
			' Failures are logged and then rethrown, so the caller learns that the save did not
			' happen.
			Try
				' A Nothing list is stored as Nothing instead of serialized text, so a later load
				' takes the empty-list path.
				Dim tJson As String = Nothing
				If scanList IsNot Nothing Then
					tJson = JsonConvert.SerializeObject(scanList)
				End If
				BO.ManagerBO.SaveAddedDocumentsJSON(tJson, managerId, Nothing, Nothing)
			Catch ex As Exception
				_log.Error(String.Format("Произошла ошибка при сохранении списка документов АУ (ИД: {0}).", managerId), ex)
				Throw
			End Try
		End Sub


		Public Function GetManagerFolderPath(ByVal managerId As Guid) As String Implements IManagerDocScanBridge.GetManagerFolderPath
			Return BO.FileStorageBO.GetManagerDocumentsFolderPath(managerId, Nothing)
		End Function


		Public Function GetManagerDocumentScanList(ByVal managerId As Guid) As DocumentScanList Implements IManagerDocScanBridge.GetManagerDocumentScanList
			Try
				Dim sJson As String = BO.ManagerBO.GetAddedDocumentsJSON(managerId, Nothing, Nothing)
				' Missing or empty JSON, and any deserialization or storage error, fall through to
				' a new empty list.
				If Not String.IsNullOrEmpty(sJson) Then
					Return JsonConvert.DeserializeObject(Of DocumentScanList)(sJson)
				End If
			Catch ex As Exception
				_log.Error(String.Format("Произошла ошибка при загрузке данных о сканах документов АУ (ИД: {0}).", managerId), ex)
			End Try

			Return New DocumentScanList()
		End Function

		Public Function GetCurrentFMPath() As String Implements IManagerDocScanBridge.GetCurrentFMPath
			' This path comes from the shared Settings instance and does not depend on any
			' manager.
			Return Settings.Instance.AConnectedFMRoot
		End Function

#Region "Отправка статистики"

		Public Sub SendStatisticsAddPassport() Implements IManagerDocScanBridge.SendStatisticsAddPassport
			SendStatistic(DMStatisticSections.ManagerDocumentsAddPassport)
		End Sub

		Public Sub SendStatisticsAddINN() Implements IManagerDocScanBridge.SendStatisticsAddINN
			SendStatistic(DMStatisticSections.ManagerDocumentsAddINN)
		End Sub

		Public Sub SendStatisticsAddSNILS() Implements IManagerDocScanBridge.SendStatisticsAddSNILS
			SendStatistic(DMStatisticSections.ManagerDocumentsAddSNILS)
		End Sub

		Private Sub SendStatistic(ByVal section As DMStatisticSections)
			' Statistics are sent only when the shared controller is a MainController; otherwise
			' the call does nothing.
			Dim controller = TryCast(AMABaseController.Instance, MainController)
			If controller IsNot Nothing Then
				controller.DoSendStatisticToDatamart(section, Nothing)
			End If
		End Sub

#End Region

	End Class
End Namespace
