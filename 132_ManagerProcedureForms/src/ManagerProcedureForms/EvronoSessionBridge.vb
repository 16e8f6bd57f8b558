Imports log4net
Imports GARTARO.MonitoringProcedures.Evrono
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms
	''' <summary>
	''' Мост между КА Сопровождение процедуры и модулем АБЭДО
	''' </summary>
	Public Class EvronoSessionBridge : Implements IEvronoTabBridge

		Private ReadOnly Log As ILog = LogManager.GetLogger(GetType(EvronoSessionBridge))

		''' <summary>
		''' Сессия работы с модулем АБЭДО.
		''' </summary>
		Private _webSession As valvinia.[mod].evrono.[Module].ВебСессия

		''' <summary>
		''' Полный путь к корневой директории веб ресурсов.
		''' </summary>
		''' <returns></returns>
		Public Function GetWebRoot() As String Implements IEvronoTabBridge.GetWebRoot
			Return valvinia.[mod].evrono.[Module].ПутьКВебРесурсам()
		End Function

		''' <summary>
		''' Открыть новую веб сессию.
		''' </summary>
		''' <param name="owner">Объект ввода, в рамках которого выполняется работа с модулем АБЭДО.</param>
		''' <returns>Последний расчет отчетности.</returns>
		Public Function OpenSession(owner As Form) As String Implements IEvronoTabBridge.OpenSession
			' Any earlier session is closed first, so reopening never leaves two sessions alive.
			CloseSession()
			_webSession = valvinia.[mod].evrono.binded.[Module].ОткрытьВебСессиюPackage(DB.g_Connection.ConnectionString, owner, Guid.Empty)
			Return _webSession.Открыть()
		End Function

		''' <summary>
		''' Обновить данные в веб сессии.
		''' </summary>
		''' <returns>Последний расчет отчетности.</returns>
		Public Function RefreshSession(manProcId As Guid?) As String Implements IEvronoTabBridge.RefreshSession
			' Refresh and requests need OpenSession to have run first.
			If _webSession Is Nothing Then
				Throw New InvalidOperationException("Сессия работы с модулем АБЭДО не открыта.")
			End If
			Return _webSession.Обновить(GetManagersJson(manProcId))
		End Function

		''' <summary>
		''' Запрос данных по веб сервису.
		''' </summary>
		''' <param name="domain">Домен запроса.</param>
		''' <param name="path">Путь к веб ресурсу.</param>
		''' <param name="query">Строка параметров запроса.</param>
		''' <returns>Результат выполнения запроса.</returns>
		Public Function WebRequest(domain As String, path As String, query As String) As String Implements IEvronoTabBridge.WebRequest
			If _webSession Is Nothing Then
				Throw New InvalidOperationException("Сессия работы с модулем АБЭДО не открыта.")
			End If
			Return _webSession.Запрос(domain, path, query)
		End Function

		''' <summary>
		''' Закрыть веб сессию.
		''' </summary>
		Public Sub CloseSession() Implements IEvronoTabBridge.CloseSession
			If _webSession IsNot Nothing Then
				' Errors while disposing are logged and swallowed. The reference is cleared either
				' way, so the next OpenSession starts afresh.
				Try
					_webSession.Dispose()
				Catch ex As Exception
					Log.Error("Ошибка при закрытии сессии модуля АБЭДО.", ex)
				End Try
				_webSession = Nothing
			End If
		End Sub

		''' <summary>
		''' Отправить статистику.
		''' </summary>
		Public Sub DoSendStatistic(code As String) Implements IEvronoTabBridge.DoSendStatistic
			Global.App.Analytics.CardIndex.DataMartStatisticSender.SendStatisticBySection(code)
		End Sub

		''' <summary>
		''' Получить JSON ИНН и ФИО в соответствии с реквизитами манагера.
		''' </summary>
		''' <returns>JSON ИНН и ФИО в соответствии с реквизитами манагера.</returns>
		Private Function GetManagersJson(manProcId As Guid?) As String

			' Produces a JSON array such as [{"inn":"...","Name":"..."}]. It is "[]" when no
			' manager qualifies.
			Dim resultList As New List(Of Object)

			For Each manager In ManagerBO.GetAll(Nothing).Manager
				' When manProcId is given, only the manager whose manager_id equals it is kept.
				' Nothing keeps all managers.
				If manProcId IsNot Nothing AndAlso manager.manager_id <> manProcId Then Continue For
				' Managers without an INN are skipped, and the INN is trimmed.
				If Not manager.IsinnNull AndAlso Not String.IsNullOrWhiteSpace(manager.inn) Then
					resultList.Add(New With {.inn = manager.inn.Trim,
							.Name = ManagerBO.GetManagerName(manager, False)})
				End If
			Next

			Return Newtonsoft.Json.JsonConvert.SerializeObject(resultList)

		End Function

	End Class
End Namespace
