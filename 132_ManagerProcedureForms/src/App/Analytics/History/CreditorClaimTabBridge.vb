' Supplies the creditor claim tab's callbacks: alerts, claim property editing, revocation marks,
' creditor selection and, mainly, entering EFRSB message data for inclusion (isFirst) or receiving
' notices. For those notices, claim ids are ordered from the selected claim onward and a dialog is
' shown for each. Each confirmed dialog queues a background task that writes an EfrsbDemand row
' and copies the saved values back to the tab item. At the end every queued save is awaited.
' SaveLock serializes the database and model work between the UI thread and those tasks.
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Forms
Imports GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.DBHelpers
Imports GARTARO.EFRSB.DB.Datasets
Imports GARTARO.MonitoringProcedures.CreditorClaim.Controllers
Imports GARTARO.MonitoringProcedures.CreditorClaim.Interfaces
Imports GARTARO.MonitoringProcedures.CreditorClaim.Models
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorClaim
Imports OBVEVO.Domain.Interfaces


Namespace App.Analytics.History
    Public Class CreditorClaimTabBridge
        Implements IBridgeCreditorClaimTab, IDataMartStatistic

        ''' <summary>
        ''' A "PG" configuration gets a newly opened connection; otherwise the shared one is used.
        ''' Callers dispose the connection only when it is not DB.g_Connection.
        ''' </summary>
        Private Shared Function GetConnectionByConfig() As IDbConnection
            Dim connection = DB.g_Connection
            If DbConnectionUtils.GetConnectionTypeByConfig() = "PG" Then
                connection = DbConnectionUtils.GetAndOpenConnectionByConfig()
            End If
            Return connection
        End Function

        ''' <summary>
        ''' Pending save tasks, shared by all calls. OpenOperationForm waits on them and empties the
        ''' list.
        ''' </summary>
        Private Shared Property TasksDB As New List(Of Task)
        Private Shared ReadOnly SaveLock As New Object
        ''' <summary>
        ''' Caps pending saves at ten. At ten, finished tasks are pruned; if ten remain, it waits
        ''' for any one to end and prunes again before adding.
        ''' </summary>
        Private Shared Sub AddTask(newTask As Task)

            If TasksDB.Count >= 10 Then

                ClearListTaskDb()

                If TasksDB.Count >= 10 Then

                    Task.WaitAny(TasksDB.ToArray)

                    ClearListTaskDb()

                End If

            End If

            TasksDB.Add(newTask)

        End Sub
        Private Shared Sub ClearListTaskDb()
            ' Only saves that ran to completion are removed; failed ones stay so that WaitAll in
            ' OpenOperationForm rethrows their errors.
            TasksDB.RemoveAll(Function(runningTask) runningTask.Status = TaskStatus.RanToCompletion)
        End Sub

        ''' <summary>
        ''' A dialog opens only when both the procedure id and the debtor id are set.
        ''' </summary>
        Private Shared Function IsCheckColumnCorrect(tabItem As TabItemInfo) As Boolean
            Return tabItem IsNot Nothing AndAlso tabItem.ManagerProcedure.ManProcId <> Guid.Empty AndAlso tabItem.ManagerProcedure.DebtorId <> Guid.Empty
        End Function

        ''' <summary>
        ''' Inclusion uses the claim's date-in and receiving uses its receipt date. If that date is
        ''' missing, neither NeedOccurrenceDate nor EstimatedDate is set.
        ''' </summary>
        Private Shared Sub SetManagerProcedureEventDates(messageModel As DataAboutMessageEfrsbModel, tag As TabItemInfo, isFirst As Boolean)
            If isFirst Then
                If tag.Claim.ClaimDateIn IsNot Nothing Then
                    messageModel.NeedOccurrenceDate = tag.Claim.ClaimDateIn
                Else
                    Exit Sub
                End If
            Else
                If tag.Claim.ClaimReceiptDate IsNot Nothing Then
                    messageModel.NeedOccurrenceDate = tag.Claim.ClaimReceiptDate
                Else
                    Exit Sub
                End If
            End If
            messageModel.EstimatedDate = DataAboutMessageEfrsbController.GetEstimatedDate(messageModel.NeedOccurrenceDate, 5)
        End Sub

        Private Shared Function GetOkEfrsbModel(tag As TabItemInfo, isFirst As Boolean) As DataAboutMessageEfrsbModel
            ' isFirst selects the inclusion notice (CreditorsDemandRegistered).
            ' Otherwise the receiving notice is used (ReceivingCreditorDemand).
            Dim efrsbInfo = If(isFirst, tag.CreditorsDemandRegistered, tag.ReceivingCreditorDemand)
            ' Receiving maps to ReceivingCreditorDemand2. The message Guid is stored without
            ' hyphens, so its usual 36-character form becomes 32 hex characters.
            Dim newDataAboutMessageEfrsbForm = New DataAboutMessageEfrsbModel With {
                .DebtorId = tag.ManagerProcedure.DebtorId,
                .ManProcId = tag.ManagerProcedure.ManProcId,
                .ItemId = tag.Claim.ClaimId,
                .ProcedureName = $"{tag.ManagerProcedure.DebtorName}, {tag.ManagerProcedure.ProcedureShortName}",
                .MessageType =
                    If(isFirst, Global.Interop.Elrolor.Model.MessageType.CreditorsDemandRegistered, Global.Interop.Elrolor.Model.MessageType.ReceivingCreditorDemand2),
                .ArbitralDecreeType = Global.Interop.Elrolor.Model.ArbitralDecreeType.None,
                .MessageNumber = efrsbInfo.MessageNumber,
                .MessageDate = efrsbInfo.MessageDate,
                .MessageGuidText = efrsbInfo.MessageGuidText?.ToString().Replace("-", "")
            }
            With newDataAboutMessageEfrsbForm
                .EventName = DataAboutMessageEfrsbController.GetEventName(.MessageType, Global.Interop.Elrolor.Model.ArbitralDecreeType.None)
                ' Must run before the tooltip below, which reads NeedOccurrenceDate and
                ' EstimatedDate set here.
                SetManagerProcedureEventDates(newDataAboutMessageEfrsbForm, tag, isFirst)
                .EventToolTipText = DataAboutMessageEfrsbController.GetCreditorClaimEventToolTipText(.NeedOccurrenceDate,
                                                                                                     .EstimatedDate,
                                                                                                     tag.Creditor.Shortname)
                .MessageTypeName = DataAboutMessageEfrsbController.GetMessageTypeName(.MessageType, .ArbitralDecreeType)
            End With
            Return newDataAboutMessageEfrsbForm
        End Function

        Private Shared Sub AddAdditionDataInfos(aboutMessageEfrsb As FormDataAboutMessageEfrsbSetting,
                                                tag As TabItemInfo)
            ' The list is replaced on every call, so the one settings object reused across the
            ' dialog loop shows the current claim's creditor and claim sum.
            aboutMessageEfrsb.AdditionDataInfos = New List(Of FormDataAboutMessageEfrsbSetting.AdditionDataInfo) _
                                                  From {
                                                      New FormDataAboutMessageEfrsbSetting.AdditionDataInfo _
                                                          With {
                                                              .DisplayName = "Кредитор:",
                                                              .DisplayValue = tag.Creditor.Shortname
                                                          },
                                                      New FormDataAboutMessageEfrsbSetting.AdditionDataInfo _
                                                          With {
                                                              .DisplayName = "Размер и вид обязательства:",
                                                              .DisplayValue = _
                                                                  DataAboutMessageEfrsbController.
                                                                      GetAmountAndTypeOfObligationText(
                                                                          tag.Claim.ClaimSum, String.Empty)
                                                          }
                                                     }
        End Sub

        ''' <summary>
        ''' The claim dataset is loaded onto the shared poster under SaveLock, so the load never
        ''' runs at the same time as a background save.
        ''' </summary>
        Private Shared Sub FillRevocationMark(aboutMessageEfrsb As Approvals.EfrsbMessagePoster, tag As TabItemInfo)
            SyncLock SaveLock
                Dim connection = GetConnectionByConfig()
                Try
                    aboutMessageEfrsb.BridgeCreditorRegistryDS = CreditorClaimBO.GetById(connection, tag.Claim.ClaimId)
                Finally
                    If connection IsNot DB.g_Connection Then connection.Dispose()
                End Try
            End SyncLock
            aboutMessageEfrsb.ManProcId = tag.ManagerProcedure.ManProcId
        End Sub

        Private Shared Sub SetDataInEfrsbDemand(tag As TabItemInfo, messageModel As DataAboutMessageEfrsbModel,
                                                isFirst As Boolean)
            ' A new row with a fresh id is added. If the tab item already has a message id, the
            ' row takes that id, and AcceptChanges moves it to Unchanged, so the values written
            ' next mark it Modified rather than Added.
            Dim dataSetEfrsb = New EfrsbDemandDS
            Dim rowEfrsb = dataSetEfrsb.EfrsbDemand.NewEfrsbDemandRow()
            rowEfrsb.id = Guid.NewGuid
            dataSetEfrsb.EfrsbDemand.AddEfrsbDemandRow(rowEfrsb)
            SyncLock SaveLock
                Dim efrsbId = If(isFirst, tag.CreditorsDemandRegistered.Id, tag.ReceivingCreditorDemand.Id)
                If (efrsbId <> Guid.Empty) Then
                    rowEfrsb.id = efrsbId
                    rowEfrsb.AcceptChanges()
                End If

                DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(rowEfrsb, messageModel)
                Dim connection = GetConnectionByConfig()
                Try
                    EfrsbDemandController.UpdateAll(dataSetEfrsb, connection, Nothing)
                Finally
                    If connection IsNot DB.g_Connection Then connection.Dispose()
                End Try
                ' Runs inside the lock so GetOkEfrsbModel, also locked, never reads the tab item
                ' while it is half updated.
                FillTab(tag, rowEfrsb, isFirst)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Copies the stored row back into the tab item's message info, with null columns becoming
        ''' Nothing. A later dialog for the same claim then starts from the saved values.
        ''' </summary>
        Private Shared Sub FillTab(tag As TabItemInfo, rowEfrsb As EfrsbDemandDS.EfrsbDemandRow,
                                   isFirst As Boolean)
            Dim efrsbInfo = If(isFirst, tag.CreditorsDemandRegistered, tag.ReceivingCreditorDemand)
            efrsbInfo.Id = rowEfrsb.id
            efrsbInfo.MessageNumber = If(rowEfrsb.Ismessage_numberNull, Nothing, rowEfrsb.message_number)
            efrsbInfo.MessageDate = If(rowEfrsb.Ismessage_dateNull, New Date?, rowEfrsb.message_date)
            efrsbInfo.MessageGuidText = If(rowEfrsb.Ismessage_efrsb_identityNull,
                                           New Guid?,
                                           rowEfrsb.message_efrsb_identity)
        End Sub

        ''' <summary>
        ''' Returns True only when the user confirmed and chose to go to the next message. Cancel
        ''' returns False and leaves isUpdated unchanged. The save runs as a task, so the next
        ''' dialog opens without waiting for it.
        ''' </summary>
        Private Shared Function BeginSaveDataAboutMessageEfrsb(efrsbBridge As Approvals.EfrsbMessagePoster,
                                                               dataAboutMessageEfrsb As FormDataAboutMessageEfrsbSetting,
                                                               selectedClaim As TabItemInfo,
                                                               isFirst As Boolean,
                                                               ByRef isUpdated As Boolean,
                                                               Optional parentForm As IWin32Window = Nothing) As Boolean
            AddAdditionDataInfos(dataAboutMessageEfrsb, selectedClaim)
            FillRevocationMark(efrsbBridge, selectedClaim)

            Dim predictiveResult As Boolean
            Dim newDataAboutMessageEfrsbForm As DataAboutMessageEfrsbModel
            SyncLock SaveLock
                newDataAboutMessageEfrsbForm = GetOkEfrsbModel(selectedClaim, isFirst)
            End SyncLock

            Using messageForm = New FormDataAboutMessageEfrsb(newDataAboutMessageEfrsbForm, efrsbBridge,
                                                              dataAboutMessageEfrsb)
                If messageForm.ShowDialog(parentForm) <> DialogResult.OK Then
                    Return False
                End If
                isUpdated = True


                ' The data is read while the form is still open and captured by the task's lambda.
                Dim calldataAboutMessageEfrsb = messageForm.GetDataInfo
                AddTask(Task.Run(Sub() SetDataInEfrsbDemand(selectedClaim, calldataAboutMessageEfrsb, isFirst)))
                predictiveResult = messageForm.IsGoToNext
            End Using

            Return predictiveResult
        End Function

        ''' <summary>
        ''' Walks the claims in map order. A claim not on the current tab is loaded on first use and
        ''' cached in the map. Returns False if a claim cannot be loaded or the user stops. Returns
        ''' True after the last claim, so the caller's loop starts again from the first.
        ''' </summary>
        Private Shared Function SaveDataAboutMessageEfrsb(querySs As QueryInfo,
                                                          items As Dictionary(Of Guid, TabItemInfo),
                                                          efrsbBridge As Approvals.EfrsbMessagePoster,
                                                          dataAboutMessageEfrsb As FormDataAboutMessageEfrsbSetting,
                                                          isFirst As Boolean,
                                                          ByRef isUpdated As Boolean,
                                                          Optional parentForm As IWin32Window = Nothing) As Boolean

            ' Keys are copied to an array so the loop does not enumerate the dictionary while
            ' values are assigned into it.
            For Each itemId In items.Keys.ToArray
                If items(itemId) Is Nothing Then
                    items(itemId) = CreditorClaimTabController.GetTabItem(querySs, itemId)
                    If items(itemId) Is Nothing Then
                        Return False
                    End If
                End If
                If Not BeginSaveDataAboutMessageEfrsb(efrsbBridge, dataAboutMessageEfrsb, items(itemId), isFirst, isUpdated,
                                                      parentForm) Then
                    'Конец работы с текущим заявлением
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Rotates the id list so the selected claim comes first. For example, [A,B,C,D] with C
        ''' selected becomes [C,D,A,B]; index 0 or -1 leaves the order as is. Values start as
        ''' Nothing and are filled only from tab items already loaded.
        ''' </summary>
        Private Shared Function GetForMapItems(querySs As QueryInfo, isFirst As Boolean) As Dictionary(Of Guid, TabItemInfo)
            Dim totalClaimId = CreditorClaimTabController.GetTotalListClaimId(querySs, isFirst)
            Dim index = totalClaimId.FindIndex(Function(s) s = querySs.SelectedTabItem.Claim.ClaimId)
            If index > 0 Then
                Dim sortedListClaimId = New List(Of Guid)
                sortedListClaimId.AddRange(totalClaimId.Skip(index))
                sortedListClaimId.AddRange(totalClaimId.Take(index))
                totalClaimId = sortedListClaimId
            End If
            Dim outItems = totalClaimId.ToDictionary(Function(s) s, Function(s) As TabItemInfo
                                                                        Return Nothing
                                                                    End Function)
            For Each managerTabItem In querySs.TabItems
                If (Not outItems.ContainsKey(managerTabItem.Claim.ClaimId)) Then
                    Continue For
                End If
                outItems(managerTabItem.Claim.ClaimId) = managerTabItem
            Next
            Return outItems
        End Function

        Private Shared Function TrySaveDataAboutMessageEfrsb(querySs As QueryInfo, isFirst As Boolean,
                                                             Optional parentForm As IWin32Window = Nothing) As Boolean
            If Not IsCheckColumnCorrect(querySs.SelectedTabItem) Then Return False

            Dim mapItems = GetForMapItems(querySs, isFirst)

            Dim efrsbBridge = New Approvals.EfrsbMessagePoster
            Dim dataAboutMessageEfrsbForm = DataAboutMessageEfrsbController.GetFormSettings(CreditorClaims.WorkspaceState.MaxSupportDate, Nothing)

            ' The go-to-next button is shown only when there is more than one claim to walk.
            dataAboutMessageEfrsbForm.ShowGoToTheNextMessageBtn = mapItems.Count > 1

            Dim isUpdated = False
            ' Passes over the claims repeat until one ends with False. The result reports whether
            ' any dialog was confirmed.
            While SaveDataAboutMessageEfrsb(querySs,
                                            mapItems,
                                            efrsbBridge,
                                            dataAboutMessageEfrsbForm,
                                            isFirst,
                                            isUpdated,
                                            parentForm)
            End While
            Return isUpdated
        End Function

        Private Shared Function OpenOperationForm(querySs As QueryInfo,
                                                  isFirst As Boolean,
                                                  Optional parentForm As IWin32Window = Nothing) As Boolean


            ' WaitAll rethrows failures of the queued saves, and the list is still cleared in
            ' Finally.
            Dim isSuccess = TrySaveDataAboutMessageEfrsb(querySs, isFirst, parentForm)
            If TasksDB.Any Then
                Try
                    Task.WaitAll(TasksDB.ToArray)
                Finally
                    TasksDB.Clear()
                End Try
            End If
            Return isSuccess
        End Function

        Public Sub AlertInfo(message As String, Optional parentWindow As IWin32Window = Nothing) Implements IBridgeCreditorClaimTab.AlertInfo
            Alert.Info(parentWindow, message)
        End Sub

        Public Function OkCancel(message As String, Optional parentWindow As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.OkCancel
            Return Alert.OkCancel(parentWindow, message)
        End Function

        Public Function AboutReceiving(query As QueryInfo, Optional parentWindow As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.AboutReceiving
            Return OpenOperationForm(query, False, parentWindow)
        End Function

        Public Function AboutInclusion(query As QueryInfo, Optional parentWindow As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.AboutInclusion
            Return OpenOperationForm(query, True, parentWindow)
        End Function

        Public Function OpenClaimProps(tabItem As TabItemInfo, Optional parentWindow As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.OpenClaimProps
            Dim editVisibility = New CreditorClaimForm.SettingFlagsBuilder
            editVisibility.AddFlag(CreditorClaimForm.FormSetting.HidePenaltiesButton). _
                AddFlag(CreditorClaimForm.FormSetting.HideMultiplyAddButton)
            Return ManagerProcedureForms.ClaimWorkflow.EditClaimFromTab(tabItem, editVisibility, parentWindow)
        End Function

        ''' <summary>
        ''' Returns Nothing when the claim is not found or the dialog is cancelled; otherwise it
        ''' returns the saved review_sent value. Loading and saving each open their own connection.
        ''' </summary>
        Private Function OpenRevocationMark(itemId As Guid, Optional parentWindow As IWin32Window = Nothing) As ClaimReviewSent? Implements IBridgeCreditorClaimTab.OpenRevocationMark
            Dim loadConnection = DbConnectionUtils.GetAndOpenConnectionByConfig()
            Dim creditorClaimDs = CreditorClaimBO.GetById(loadConnection, itemId)
            loadConnection.Dispose()
            Dim creditorClaimRow = creditorClaimDs.CreditorClaim.FirstOrDefault
            If creditorClaimRow Is Nothing Then
                Return Nothing
            End If
            Dim beginData = New ManagerProcedureForms.ClaimReviewInfo
            Call ManagerProcedureForms.ClaimWorkflow.FillRevocationMarkData(creditorClaimRow, beginData)
            Using dlg = New ManagerProcedureForms.RevocationMarkForm(beginData)

                If dlg.ShowDialog(parentWindow) <> DialogResult.OK Then
                    Return Nothing
                End If
                ManagerProcedureForms.ClaimWorkflow.ApplyRevocationMarkData(dlg.RevocationMarkData, creditorClaimRow)

                Using saveConnection = DbConnectionUtils.GetAndOpenConnectionByConfig()
                    CreditorClaimBO.UpdateAll(creditorClaimDs, Nothing, saveConnection)
                End Using
            End Using


            Return CType(creditorClaimRow.review_sent, ClaimReviewSent)
        End Function

        Public Sub DoSendStatistic(section As String) Implements IDataMartStatistic.DoSendStatistic
            App.Analytics.CardIndex.DataMartStatisticSender.SendStatisticBySection(section)
        End Sub

        ''' <summary>
        ''' Идентификатор арбитражного управляющего, для ПРО+ Nothing
        ''' </summary>
        Private Function GetGuidParameter() As Guid?
            If Common.g_IsProPlus Then
                Return Nothing
            End If
            Return CreditorClaims.WorkspaceState.CurrentManagerId
        End Function

        ' Открытие формы выбора кредиторов
        Public Sub OpenCreditorSelectForEfsrb(Optional parentForm As IWin32Window = Nothing) Implements IBridgeCreditorClaimTab.OpenCreditorSelectForEfsrb
            Dim managerProcedureId As Guid
            Dim creditorsClaimsForEfrsb As List(Of OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb.CreditorSelectForEfrsbInfo) =
                    Nothing

            Using formCreditorSelectForEfsrb As New GARTARO.Data.CS.EFRSB.Forms.FormCreditorSelectForEfsrb(GetGuidParameter())
                If formCreditorSelectForEfsrb.ShowDialog(parentForm) <> DialogResult.OK Then Exit Sub
                managerProcedureId = formCreditorSelectForEfsrb.SelectedManagerProcedureId
                creditorsClaimsForEfrsb = formCreditorSelectForEfsrb.SelectedCreditorClaims
                ' The section goes out as the text "504", which SendStatisticBySection parses as a
                ' number. It is sent only when the form was confirmed.
                DoSendStatistic(CStr(504))
            End Using

            ' Uses the values read before the form was disposed. The early Exit Sub on cancel
            ' means this call is never reached in that case.
            OBVEVO.Interop.Elrolor.PostDemandMessage(managerProcedureId, creditorsClaimsForEfrsb, parentForm)
        End Sub
    End Class


End Namespace
