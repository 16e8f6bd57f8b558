Imports GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers
Imports GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
Imports Approvals

Namespace Accounting
    Public Class ProcedureTabBridge
        Implements GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers.IBridgeIntroductionOfTheProcedureTab


#Region "Методы связывающие компоненты вместе: схемы, при вызове будем выполнять согласно им сценарий."
        ''' <summary>
        ''' Коллекция параллельно запущенных задач, будем выполнять их 10 штук, а 11-ую отправлять только после 
        ''' выполнения одной из выполненных.
        ''' </summary>
        Private Shared Property TasksDB As List(Of Task) = New List(Of Task)


        ''' <summary>
        ''' The shared g_Connection is used unless the configured type is "PG", in which case a
        ''' separate connection is opened per call. CloseDbConnect disposes only that separate
        ''' connection, so the two must stay paired.
        ''' </summary>
        Private Shared Function GetDbConnect() As IDbConnection
            Dim conn As IDbConnection = OBVEVO.Data.DB.g_Connection
            If GARTARO.DBHelpers.DbConnectionUtils.GetConnectionTypeByConfig() = "PG" Then
                conn = GARTARO.DBHelpers.DbConnectionUtils.GetAndOpenConnectionByConfig()
            End If
            Return conn
        End Function

        Private Shared Sub CloseDbConnect(conn As IDbConnection)
            If GARTARO.DBHelpers.DbConnectionUtils.GetConnectionTypeByConfig() = "PG" Then
                conn.Dispose()
            End If
        End Sub

        Private Shared Sub AddTaskInTasksDB(task As Task)
            ' Keeps at most 10 background saves. At the limit, finished tasks are dropped first,
            ' and the caller blocks until one ends only if all 10 are still running.
            If TasksDB.Count >= 10 Then
                RemoveTasksEnded()
                If TasksDB.Count >= 10 Then
                    Task.WaitAny(TasksDB.ToArray())
                    RemoveTasksEnded()
                End If
            End If
            TasksDB.Add(task)
        End Sub

        Private Shared Sub RemoveTasksEnded()
            TasksDB.RemoveAll(Function(t) t.IsCompleted OrElse t.IsFaulted OrElse t.IsCanceled)
        End Sub


        ''' <summary>
        ''' Проверяет наличие всех необходимых данных для формирования и публикации сообщения.
        ''' </summary>
        ''' <param name="tabItem">Объект, который нужно проверить.</param>
        ''' <returns>Возвращает результат проверки.</returns>
        Private Shared Function CheckTabItemInfoForExistData(tabItem As TabItemInfo) As Boolean
            ' Both ids must be non-empty; otherwise no dialog is shown and the result is False.
            Return Not tabItem Is Nothing AndAlso
                tabItem.ManagerProcedure.ManProcId <> Guid.Empty AndAlso
                tabItem.ManagerProcedure.DebtorId <> Guid.Empty
        End Function

        ''' <summary>
        ''' Из вкладки получает данные по сообщению ЕФРСБ и возвращает его описание.
        ''' </summary>
        ''' <param name="tabItem">Вкладка, из которой нужно получить данные.</param>
        ''' <returns>Возвращает описание сообщения ЕФРСБ.</returns>
        Private Shared Function GetDataAboutMessageEfrsbModelBy(tabItem As TabItemInfo) As GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel
            Dim publicationDemand As EfrsbDemandInfo = tabItem.PublicationDemand
            Dim ArbitralDecreeType As Interop.Elrolor.Model.ArbitralDecreeType = Nothing
            ArbitralDecreeType = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetArbitralDecreeByProcedure(OBVEVO.Data.DBCommon.GetProcedureType(tabItem.ManagerProcedure.ProcedureId, Nothing))
            Dim dataAboutMessage = New GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel() With {
                .DebtorId = tabItem.ManagerProcedure.DebtorId,
                .ManProcId = tabItem.ManagerProcedure.ManProcId,
                .ProcedureName = String.Format("{0}, {1}", tabItem.ManagerProcedure.DebtorName, tabItem.ManagerProcedure.ProcedureShortName),
                .MessageType = Interop.Elrolor.Model.MessageType.ArbitralDecree,
                .ArbitralDecreeType = ArbitralDecreeType
            }
            With dataAboutMessage
                ' The start date is used only when the resolution date is Nothing.
                .NeedOccurrenceDate = If(tabItem.ManagerProcedure.ProcedureStartResoluteDate, tabItem.ManagerProcedure.ProcedureStartDate)
                .MessageNumber = publicationDemand.MessageNumber
                .MessageDate = publicationDemand.MessageDate
                ' Removing hyphens gives the 32-digit form, the same as ToString("N") in the
                ' creditor bridge. A missing GUID stays Nothing.
                .MessageGuidText = publicationDemand.MessageGuidText?.ToString().Replace("-", "")
                .EstimatedDate = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetEstimatedDateForManagerProcedure(.NeedOccurrenceDate.Value)
                .EventName = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetEventName(.MessageType, Interop.Elrolor.Model.ArbitralDecreeType.None)
                .EventToolTipText = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetEventToolTipText(.NeedOccurrenceDate.Value, .EstimatedDate.Value)
                .MessageTypeName = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetMessageTypeName(.MessageType, .ArbitralDecreeType)
            End With
            Return dataAboutMessage
        End Function

        ''' <summary>
        ''' Устанавливает все данные для формирования сообщения.
        ''' </summary>
        ''' <param name="messagePoster">Сообщение, в котором нужно установить необходимые данные.</param>
        ''' <param name="tabItem">Вкладка из которой брать данные, по которым будем устанавливать данные в сообщение.</param>
        Private Shared Sub SetMainDataInSonDoc(messagePoster As EfrsbMessagePoster, tabItem As TabItemInfo)
            messagePoster.ManProcId = tabItem.ManagerProcedure.ManProcId
        End Sub

        ''' <summary>
        ''' Сохраняет данные в БД по информации о ПЮЛ из интерфейса в БД.
        ''' </summary>
        ''' <param name="tabItem">Вкладка, по которой будем сохранять данные.</param>
        ''' <param name="model">Модель, по которой будем сохранять состояние в БД.</param>
        Private Shared Sub SaveEfrsbDemandToDB(tabItem As TabItemInfo, model As GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel)
            Dim efrsbDemandDS As New GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS
            Dim efrsbDemandRow = efrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow()
            efrsbDemandRow.id = Guid.NewGuid()
            efrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(efrsbDemandRow)
            Dim currentEfrsbDemandId = tabItem.PublicationDemand.Id
            If currentEfrsbDemandId <> Guid.Empty Then
                ' An existing tab id replaces the new one, and AcceptChanges marks the row
                ' Unchanged. The values set next then make it Modified, so UpdateAll updates that
                ' record instead of inserting a second one. Accepting after
                ' SetDataInRowFromDataEfrsbModel would leave nothing to write.
                efrsbDemandRow.id = currentEfrsbDemandId
                efrsbDemandRow.AcceptChanges()
            End If

            GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(efrsbDemandRow, model)
            Dim dbConn = GetDbConnect()
            GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.UpdateAll(efrsbDemandDS, dbConn, Nothing)
            CloseDbConnect(dbConn)

            SetEfrsbDemandDataToTabItem(tabItem, efrsbDemandRow)
        End Sub

        ''' <summary>
        ''' Устанавливает данные из датасета в состояние вкладки.
        ''' </summary>
        ''' <param name="tabItem">Вкладка, в которой нужно устанавливать данные.</param>
        ''' <param name="row">Датасет с данными, иоторые нужно установить.</param>
        Private Shared Sub SetEfrsbDemandDataToTabItem(tabItem As TabItemInfo, row As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS.EfrsbDemandRow)
            With tabItem.PublicationDemand
                .Id = row.id
                .MessageNumber = If(row.Ismessage_numberNull, Nothing, row.message_number)
                .MessageDate = If(row.Ismessage_dateNull, CType(Nothing, Date?), row.message_date)
                .MessageGuidText = If(row.Ismessage_efrsb_identityNull, CType(Nothing, Guid?), row.message_efrsb_identity)
            End With
        End Sub

        ''' <summary>
        ''' Форма для показа пользователю которая позволяет указать все необходимые данные для формирования сообщения.
        ''' </summary>
        ''' <param name="messagePoster">Сообщение, в котором уже должно быть заполнено все необходимые данные.</param>
        ''' <param name="tabItem">Вкладка, по которой показываем форму.</param>
        ''' <returns>Возвращает True, если пользователь подтвердил данные, и False если пользователь отказался от формы.</returns>
        Private Shared Function ShowDialogDataAboutMessageEfrsbFormBy(messagePoster As EfrsbMessagePoster,
                                                                  AFormDataAboutMessageEfrsbSetting As GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting,
                                                                  tabItem As TabItemInfo, ByRef anyConfirmed As Boolean,
                                                                  Optional owner As System.Windows.Forms.IWin32Window = Nothing) As Boolean
            ' One messagePoster is shared by all procedures, so its ManProcId is reassigned before each
            ' dialog.
            SetMainDataInSonDoc(messagePoster, tabItem)
            Dim dataAboutMessageEfrsb = GetDataAboutMessageEfrsbModelBy(tabItem)
            Using formDataAboutMessageEfrsb As New GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb(dataAboutMessageEfrsb, messagePoster, AFormDataAboutMessageEfrsbSetting)
                If formDataAboutMessageEfrsb.ShowDialog(owner) = DialogResult.OK Then
                    ' This is set on any confirmed dialog and never reset, so the final result
                    ' means at least one message was confirmed.
                    anyConfirmed = True
                    Dim modelForSave = formDataAboutMessageEfrsb.GetDataInfo
                    'Сохраняем в БД данные о новой вкладке (тоже заливаем в отдельном потоке).
                    'Я не жду выполнения этой таски, так как это лишь вспомогательные данные, чтобы не загружать сеть, и увеличивать время ожидания отправки сообщения
                    'Итак, мы сейчас закончим отправлять это сообщение, и будет перерисовываться список. Так что можно не торопиться с сохранением состояния в БД по нашей вкладке.
                    AddTaskInTasksDB(Task.Run(Sub() SaveEfrsbDemandToDB(tabItem, modelForSave)))
                    ' False ends the walk; True moves on to the next procedure.
                    Return formDataAboutMessageEfrsb.IsGoToNext
                End If
            End Using
            Return False
        End Function

        Private Shared Function ShowDialogDataAboutMessageEfrsbForms(queryInfo As QueryInfo, itemsByManProcId As Dictionary(Of Guid, TabItemInfo),
                                                                     messagePoster As EfrsbMessagePoster, AFormDataAboutMessageEfrsbSetting As GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting,
                                                                     ByRef anyConfirmed As Boolean,
                                                                     Optional owner As System.Windows.Forms.IWin32Window = Nothing) As Boolean
            ' Keys are copied to an array because the loop assigns into the dictionary, and on
            ' .NET Framework that assignment invalidates a live Keys enumerator.
            For Each manProcId In itemsByManProcId.Keys.ToArray()
                If itemsByManProcId(manProcId) Is Nothing Then
                    ' A tab not yet loaded is fetched once and kept in the dictionary for later
                    ' passes. If it cannot be loaded, the whole walk stops with False.
                    itemsByManProcId(manProcId) = IntroductionOfTheProcedureTabController.GetTabItem(queryInfo, manProcId)
                    If itemsByManProcId(manProcId) Is Nothing Then Return False 'Что то пошло не так, валим с ошибкой из нашей функции.
                End If
                If Not ShowDialogDataAboutMessageEfrsbFormBy(messagePoster, AFormDataAboutMessageEfrsbSetting, itemsByManProcId(manProcId), anyConfirmed, owner) Then Return False
            Next
            Return True
        End Function

        Private Shared Function GetItemsByIdFrom(queryInfo As QueryInfo) As Dictionary(Of Guid, TabItemInfo)
            Dim tasks = IntroductionOfTheProcedureTabController.GetTotalListIds(queryInfo)
            ' Rotates the list so the walk starts at the selected procedure and wraps around. For
            ' example, ids A, B, C, D with C selected (index 2) give C, D, A, B. An index of 0 or
            ' -1 (not found) keeps the original order.
            Dim start = tasks.FindIndex(Function(n) n = queryInfo.SelectedTabItem.ManagerProcedure.ManProcId)
            If start > 0 Then
                Dim newList As New List(Of Guid)
                newList.AddRange(tasks.Skip(start))
                newList.AddRange(tasks.Take(start))
                tasks = newList
            End If
            ' ToDictionary throws on a duplicate id. Every entry starts as Nothing, and only tabs
            ' already loaded are filled in here.
            Dim result = tasks.ToDictionary(Function(n) n, Function(n2) CType(Nothing, TabItemInfo))
            For Each tabItem In queryInfo.TabItems
                If result.ContainsKey(tabItem.ManagerProcedure.ManProcId) Then result(tabItem.ManagerProcedure.ManProcId) = tabItem
            Next
            Return result
        End Function

        Private Shared Function ImplementDoMessageEfrsb(queryInfo As QueryInfo, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As Boolean
            If Not CheckTabItemInfoForExistData(queryInfo.SelectedTabItem) Then Return False
            Dim itemsByManProcId = GetItemsByIdFrom(queryInfo)
            Dim messagePoster As New EfrsbMessagePoster With {
                .FormDataAboutMessageEfrsbSetting = New GARTARO.Data.CS.FedresursMessages.FormFedresursMessagePrepare.FormFedresursMessagePrepareSetting With {
                    .HideFedresursMessageNumber = True,
                    .HidePublishedCheckBox = True
                }
            }
            Dim AFormDataAboutMessageEfrsbSetting = New GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting With {
                .ShowGoToTheNextMessageBtn = If(itemsByManProcId.Count > 1, True, False)
            }
            Dim anyConfirmed As Boolean = False
            ' The inner walk returns True only when every procedure was confirmed with go-to-next,
            ' and then it restarts from the first procedure. It ends only when a dialog is
            ' cancelled or not advanced, or when a tab cannot be loaded.
            Do
            Loop While ShowDialogDataAboutMessageEfrsbForms(queryInfo, itemsByManProcId, messagePoster, AFormDataAboutMessageEfrsbSetting, anyConfirmed, owner) 'До тех пор,
            Return anyConfirmed
        End Function
#End Region

#Region "Implements AMA.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers.IBridgeIntroductionOfTheProcedureTab"
        ''' <summary>
        ''' Обращение к ЕФРСБ, отправка сообщения "8 Запрос сведений для заполнения обязательных данных".
        ''' </summary>
        ''' <param name="queryInfo">Коллекция вкладок закладки.</param>
        ''' <returns>Возвращает True, если успешно обработали все сообщения.</returns>
        Public Function DoMessageEfrsb(queryInfo As QueryInfo, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As Boolean Implements IBridgeIntroductionOfTheProcedureTab.DoMessageEfrsb
            Dim res = ImplementDoMessageEfrsb(queryInfo, owner)
            ' Waits for every pending save before returning so the caller sees stored data. A
            ' failed save surfaces here as an AggregateException from WaitAll.
            If TasksDB.Any() Then
                Task.WaitAll(TasksDB.ToArray)
                TasksDB.Clear()
            End If
            Return res
        End Function

        Public Sub DoSendStatistic(text As String) Implements OBVEVO.Domain.Interfaces.IDataMartStatistic.DoSendStatistic
            App.Analytics.CardIndex.DataMartStatisticSender.SendStatisticBySection(text)
        End Sub
#End Region

    End Class
End Namespace
