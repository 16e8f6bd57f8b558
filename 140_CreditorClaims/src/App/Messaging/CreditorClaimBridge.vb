' Connects the creditor-claim tab to dialogs for entering data about EFRSB messages, either on
' receiving a creditor's claim or on including it in the register, and to the claim editing forms.
' Both message entry points go through ProcessEfrsb. It orders the claims so the selected one
' comes first, then walks them and shows one dialog per claim. Each accepted dialog saves a demand
' row. With a PG configuration, saves run as thread-pool tasks held in a shared list and are
' awaited between passes and at the end; otherwise they run at once on the global connection.
' Every connection taken from GetConnection is handed back through ReleaseConnection.
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Forms
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.DBHelpers
Imports GARTARO.EFRSB.DB.Datasets
Imports GARTARO.MonitoringProcedures.CreditorClaim.Controllers
Imports GARTARO.MonitoringProcedures.CreditorClaim.Interfaces
Imports GARTARO.MonitoringProcedures.CreditorClaim.Models
Imports Interop.Elrolor.Model
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace App.Messaging
Public Class CreditorClaimBridge
    Implements IBridgeCreditorClaimTab
    ''' <summary>
    ''' Shared by every instance. AddTaskToDb adds and prunes entries, RemoveFinishedTasks drops the
    ''' successful ones, and WaitForSaves blocks on all of them and then empties the list.
    ''' </summary>
    Private Shared Property TasksDB As New List(Of Task)

#Region "private"
    ''' <summary>
    ''' The list is replaced on each call. The single settings object reused across the walk
    ''' therefore always shows the current claim's creditor and its obligation text, which is built
    ''' from the claim sum.
    ''' </summary>
    Private Shared Sub SetAdditionDataInfos(trollerSetting As FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting, eEfrsbSetting As TabItemInfo)
        trollerSetting.AdditionDataInfos = New List(Of FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting.AdditionDataInfo) From {
                    New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting.AdditionDataInfo() _
                        With {.DisplayName = "Кредитор:",
                              .DisplayValue = eEfrsbSetting.Creditor.Shortname},
                    New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting.AdditionDataInfo() _
                        With {.DisplayName = "Размер и вид обязательства:",
                              .DisplayValue = DataAboutMessageEfrsbController.GetAmountAndTypeOfObligationText _
                                              (eEfrsbSetting.Claim.ClaimSum, String.Empty)}
                }
    End Sub

    ''' <summary>
    ''' Loads the claim's dataset by id into the poster that all dialogs share. The connection is
    ''' released in Finally, even if the load throws.
    ''' </summary>
    Private Shared Sub FillPostMessage(postMessage As Global.Approvals.EfrsbMessagePoster, eEfrsbSetting As TabItemInfo)
        Dim connection = GetConnection()
        Try
            postMessage.BridgeCreditorRegistryDS = CreditorClaimBO.GetById(connection, eEfrsbSetting.Claim.ClaimId)
        Finally
            ReleaseConnection(connection)
        End Try
        postMessage.ManProcId = eEfrsbSetting.ManagerProcedure.ManProcId
    End Sub

    ''' <summary>
    ''' Handles one claim. Returns True only if the dialog ends with OK and the user asked to go to
    ''' the next claim; a cancel returns False and stops the walk. cal_group_title is only ever set
    ''' to True here, so once any dialog is accepted it stays True for the rest of the walk.
    ''' </summary>
    Private Shared Function SetEfrsb(postMessage As Global.Approvals.EfrsbMessagePoster, trollerSetting As FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting, eEfrsbSetting As TabItemInfo, isCreditorClaimDemand As Boolean, ByRef cal_group_title As Boolean, Optional parent As IWin32Window = Nothing) As Boolean

        SetAdditionDataInfos(trollerSetting, eEfrsbSetting)
        FillPostMessage(postMessage, eEfrsbSetting)

        Dim dataMessage = GetDataAboutMessageFrom(eEfrsbSetting, isCreditorClaimDemand)
        Using form = New FormDataAboutMessageEfrsb(dataMessage, postMessage, trollerSetting)
            ' Returning inside Using still disposes the form.
            If form.ShowDialog(parent) <> DialogResult.OK Then Return False
            cal_group_title = True
            Dim dataInfo = form.GetDataInfo
            ' Form data is read before the form is disposed. With PG configured, saving runs on the
            ' thread pool and changes eEfrsbSetting after this method returns; otherwise it runs here.
            If DbConnectionUtils.GetConnectionTypeByConfig = "PG" Then
                AddTaskToDb(Task.Run(Sub() SaveDataEfrsb(eEfrsbSetting, dataInfo, isCreditorClaimDemand)))
            Else
                SaveDataEfrsb(eEfrsbSetting, dataInfo, isCreditorClaimDemand)
            End If
            ' QueryForEfrsb uses this value to decide whether to move on to the next claim.
            Return form.IsGoToNext
        End Using
    End Function

    ''' <summary>
    ''' The row starts with a fresh Guid in the Added state, so the save inserts it. When the tab
    ''' item already holds a non-empty demand id, the row takes that id and AcceptChanges marks it
    ''' Unchanged. The field values set afterwards then make it Modified, so the save updates the
    ''' existing record instead of adding a second one.
    ''' </summary>
    Private Shared Sub SaveDataEfrsb(eEfrsbSetting As TabItemInfo, dataInfo As DataAboutMessageEfrsbModel, isCreditorClaimDemand As Boolean)
        Dim ds As New EfrsbDemandDS
        Dim demandRow = ds.EfrsbDemand.NewEfrsbDemandRow
        demandRow.id = Guid.NewGuid
        ds.EfrsbDemand.AddEfrsbDemandRow(demandRow)
        Dim demandId = If(isCreditorClaimDemand,
                          eEfrsbSetting.CreditorsDemandRegistered.Id,
                          eEfrsbSetting.ReceivingCreditorDemand.Id)
        If demandId <> Guid.Empty Then
            demandRow.id = demandId
            demandRow.AcceptChanges()
        End If

        ' Runs after AcceptChanges so that the values count as changes and are written.
        DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(demandRow, dataInfo)
        Dim connection = GetConnection()
        Try
            EfrsbDemandController.UpdateAll(ds, connection, Nothing)
        Finally
            ReleaseConnection(connection)
        End Try
        ' Copies the saved values back to the in-memory tab item. On a later pass the dialog then
        ' shows them, and the demand id is reused for an update.
        SetEfrsbSetting(eEfrsbSetting, demandRow, isCreditorClaimDemand)

    End Sub

    ''' <summary>
    ''' Picks the same demand info that SaveDataEfrsb used for its id. Database nulls become
    ''' Nothing.
    ''' </summary>
    Private Shared Sub SetEfrsbSetting(eEfrsbSetting As TabItemInfo, demandRow As EfrsbDemandDS.EfrsbDemandRow, isCreditorClaimDemand As Boolean)
        Dim eEfrsbDemandInfo = If(isCreditorClaimDemand, eEfrsbSetting.CreditorsDemandRegistered, eEfrsbSetting.ReceivingCreditorDemand)
        eEfrsbDemandInfo.Id = demandRow.id
        eEfrsbDemandInfo.MessageNumber = If(demandRow.Ismessage_numberNull, Nothing, demandRow.message_number)
        eEfrsbDemandInfo.MessageDate = If(Not demandRow.Ismessage_dateNull, CType(demandRow.message_date, DateTime?), Nothing)
        eEfrsbDemandInfo.MessageGuidText = If(Not demandRow.Ismessage_efrsb_identityNull,
                                              CType(demandRow.message_efrsb_identity, Guid?),
                                              Nothing)
    End Sub

    ''' <summary>
    ''' Builds the dialog model from the tab item and from whichever demand the message type
    ''' selects. The existing number, date and identifier pre-fill the dialog.
    ''' </summary>
    Private Shared Function GetDataAboutMessageFrom(eEfrsbSetting As TabItemInfo, isCreditorClaimDemand As Boolean) As DataAboutMessageEfrsbModel

        Dim efrsbDemand = If(isCreditorClaimDemand,
                             eEfrsbSetting.CreditorsDemandRegistered,
                             eEfrsbSetting.ReceivingCreditorDemand)
        Dim toReturn = New DataAboutMessageEfrsbModel With {
            .DebtorId = eEfrsbSetting.ManagerProcedure.DebtorId,
            .ManProcId = eEfrsbSetting.ManagerProcedure.ManProcId,
            .ItemId = eEfrsbSetting.Claim.ClaimId,
            .ProcedureName = $"{eEfrsbSetting.ManagerProcedure.DebtorName}, {eEfrsbSetting.ManagerProcedure.ProcedureShortName}",
            .MessageType = If(isCreditorClaimDemand, MessageType.CreditorsDemandRegistered, MessageType.ReceivingCreditorDemand),
            .ArbitralDecreeType = ArbitralDecreeType.Unknown,
            .MessageNumber = efrsbDemand.MessageNumber,
            .MessageDate = efrsbDemand.MessageDate,
            .MessageGuidText = If(efrsbDemand.MessageGuidText IsNot Nothing,
                                  efrsbDemand.MessageGuidText.Value.ToString.Replace("-", ""), Nothing)
        }
        With toReturn
            .EventName = DataAboutMessageEfrsbController.GetEventName(.MessageType)
            ' Must run before the tooltip line, because the tooltip reads NeedOccurrenceDate and
            ' EstimatedDate, which this call sets.
            SetNeedOccurrenceDate(toReturn, eEfrsbSetting, isCreditorClaimDemand)
            .EventToolTipText = DataAboutMessageEfrsbController.GetCreditorClaimEventToolTipText(.NeedOccurrenceDate, .EstimatedDate, eEfrsbSetting.Creditor.Shortname)
            .MessageTypeName = DataAboutMessageEfrsbController.GetMessageTypeName(.MessageType, .ArbitralDecreeType)
        End With


        Return toReturn


    End Function

    ''' <summary>
    ''' Inclusion uses ClaimDateIn and receiving uses ClaimReceiptDate. If the chosen date is
    ''' missing, both NeedOccurrenceDate and EstimatedDate stay unset.
    ''' </summary>
    Private Shared Sub SetNeedOccurrenceDate(dataMessage As DataAboutMessageEfrsbModel, eEfrsbSetting As TabItemInfo, isCreditorClaimDemand As Boolean)
        If isCreditorClaimDemand Then
            If eEfrsbSetting.Claim.ClaimDateIn Is Nothing Then Exit Sub
            dataMessage.NeedOccurrenceDate = eEfrsbSetting.Claim.ClaimDateIn
        Else
            If eEfrsbSetting.Claim.ClaimReceiptDate Is Nothing Then Exit Sub
            dataMessage.NeedOccurrenceDate = eEfrsbSetting.Claim.ClaimReceiptDate
        End If
        dataMessage.EstimatedDate = DataAboutMessageEfrsbController.GetEstimatedDate(dataMessage.NeedOccurrenceDate.Value, 5)
    End Sub

    ''' <summary>
    ''' Without PG, the shared global connection is returned as it is. With PG, each call opens a
    ''' new connection, so a background save never shares one with the UI thread.
    ''' </summary>
    Private Shared Function GetConnection() As IDbConnection
        Dim connection = OBVEVO.Data.DB.g_Connection
        If DbConnectionUtils.GetConnectionTypeByConfig = "PG" Then
            connection = DbConnectionUtils.GetAndOpenConnectionByConfig
        End If

        Return connection
    End Function

    ''' <summary>
    ''' Pairs with GetConnection. Only connections other than the global one are disposed, so the
    ''' shared connection stays open.
    ''' </summary>
    Private Shared Sub ReleaseConnection(connection As IDbConnection)
        If connection IsNot OBVEVO.Data.DB.g_Connection Then connection.Dispose()
    End Sub

    ''' <summary>
    ''' WaitAll throws an AggregateException if any task faulted. Finally clears the list even then,
    ''' so the same failures are not raised again on the next wait.
    ''' </summary>
    Private Shared Sub WaitForSaves()
        Try
            Task.WaitAll(TasksDB.ToArray)
        Finally
            TasksDB.Clear()
        End Try
    End Sub

    Private Shared Sub AddTaskToDb(newTask As Task)
        ' At most 10 saves are tracked. Successfully finished ones are pruned first; failed ones
        ' stay so their errors surface later. If all 10 are still running, the calling thread
        ' blocks until one ends.
        If TasksDB.Count >= 10 Then
            RemoveFinishedTasks()
            If TasksDB.Count >= 10 Then
                Task.WaitAny(TasksDB.ToArray)
                RemoveFinishedTasks()
            End If
        End If
        TasksDB.Add(newTask)
    End Sub

    ''' <summary>
    ''' Only tasks that ran to completion are removed. Faulted or cancelled tasks stay until
    ''' WaitForSaves raises their errors.
    ''' </summary>
    Private Shared Sub RemoveFinishedTasks()
        TasksDB.RemoveAll(Function(t) t.Status = TaskStatus.RanToCompletion)
    End Sub

    ''' <summary>
    ''' The dialog needs the selected tab item, a manager procedure id and a debtor id. Without them
    ''' nothing is shown and the caller gets False.
    ''' </summary>
    Private Shared Function CanSetEfrsb(eEfrsbSetting As TabItemInfo) As Boolean
        Return eEfrsbSetting IsNot Nothing AndAlso
                eEfrsbSetting.ManagerProcedure.ManProcId <> Guid.Empty AndAlso
                eEfrsbSetting.ManagerProcedure.DebtorId <> Guid.Empty
    End Function

    ''' <summary>
    ''' Waits for any saves still pending before returning, so their data is written and their
    ''' exceptions reach the caller.
    ''' </summary>
    Private Shared Function ProcessEfrsb(creditorClaimQuery As QueryInfo, isCreditorClaimDemand As Boolean, Optional parent As IWin32Window = Nothing) As Boolean

        Dim result = SetEfrsb(creditorClaimQuery, isCreditorClaimDemand, parent)
        If TasksDB.Any() Then
            WaitForSaves()
        End If

        Return result

    End Function

    ''' <summary>
    ''' Keys are copied to an array because the loop assigns dictionary entries. Tab items not
    ''' loaded yet are fetched on demand; if one cannot be loaded, the walk ends with False. The
    ''' result is True only if every claim's dialog ended with go to next, so the caller starts
    ''' another pass.
    ''' </summary>
    Private Shared Function QueryForEfrsb(creditorClaimQuery As QueryInfo,
                                          tabItems As Dictionary(Of Guid, TabItemInfo),
                                          dataMessage As Global.Approvals.EfrsbMessagePoster,
                                          trollerSetting As FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting,
                                          isCreditorClaimDemand As Boolean,
                                          ByRef cal_group_title As Boolean,
                                          Optional parent As IWin32Window = Nothing) As Boolean

        For Each claimId In tabItems.Keys.ToArray
            If tabItems(claimId) Is Nothing Then
                tabItems(claimId) = CreditorClaimTabController.GetTabItem(creditorClaimQuery, claimId)
                If tabItems(claimId) Is Nothing Then Return False
            End If
            If Not SetEfrsb(dataMessage, trollerSetting, tabItems(claimId), isCreditorClaimDemand, cal_group_title, parent) Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' Rotates the claim list so the selected claim comes first. For example, [A,B,C,D] with C
    ''' selected at index 2 becomes [C,D,A,B]. An index of 0, or -1 when the claim is not found,
    ''' leaves the order as it is. ToDictionary throws on duplicate ids.
    ''' </summary>
    Private Shared Function GetTabItems(creditorClaimQuery As QueryInfo, isCreditorClaimDemand As Boolean) As Dictionary(Of Guid, TabItemInfo)
        Dim listClaimIds = CreditorClaimTabController.GetTotalListClaimId(creditorClaimQuery, isCreditorClaimDemand)
        Dim index = listClaimIds.FindIndex(Function(a) a = creditorClaimQuery.SelectedTabItem.Claim.ClaimId)
        If index > 0 Then
            Dim listClaimIds2 = New List(Of Guid)
            listClaimIds2.AddRange(listClaimIds.Skip(index))
            listClaimIds2.AddRange(listClaimIds.Take(index))
            listClaimIds = listClaimIds2
        End If
        ' Every id starts as Nothing. The loop below fills in tab items that are already loaded,
        ' and QueryForEfrsb loads the others on demand.
        Dim tabItems = listClaimIds.ToDictionary(Function(a) a, Function(b) CType(Nothing, TabItemInfo))
        For Each item In creditorClaimQuery.TabItems
            If tabItems.ContainsKey(item.Claim.ClaimId) Then tabItems(item.Claim.ClaimId) = item
        Next
        Return tabItems
    End Function

    ''' <summary>
    ''' One poster and one settings object serve every dialog in the walk. The next-message button
    ''' appears only when there are at least two claims. The loop repeats while a full pass ends
    ''' with go to next, which wraps back to the first claim. Returns whether any dialog was
    ''' accepted.
    ''' </summary>
    Private Shared Function SetEfrsb(creditorClaimQuery As QueryInfo, isCreditorClaimDemand As Boolean, Optional parent As IWin32Window = Nothing) As Boolean

        If Not CanSetEfrsb(creditorClaimQuery.SelectedTabItem) Then Return False

        Dim tabItems = GetTabItems(creditorClaimQuery, isCreditorClaimDemand)

        Dim postMessage = New Global.Approvals.EfrsbMessagePoster
        Dim trollerSetting = DataAboutMessageEfrsbController.GetFormSettings(Global.CreditorClaims.WorkspaceState.MaxSupportDate, Nothing)
        trollerSetting.ShowGoToTheNextMessageBtn = tabItems.Count > 1
        Dim wasAdded As Boolean = False
        Do While QueryForEfrsb(creditorClaimQuery, tabItems, postMessage, trollerSetting, isCreditorClaimDemand, wasAdded, parent)
            ' Saves from the previous pass finish before the walk repeats.
            WaitForSaves()
        Loop

        Return wasAdded

    End Function

#End Region
    ''' <summary>
    ''' Passes the message to the shared Alert helper, with the parent as owner.
    ''' </summary>
    Public Sub AlertInfo(message As String, Optional parent As IWin32Window = Nothing) Implements IBridgeCreditorClaimTab.AlertInfo
        Alert.Info(parent, message)
    End Sub

    ''' <summary>
    ''' Returns the OK/Cancel choice from the shared Alert helper.
    ''' </summary>
    Public Function OkCancel(message As String, Optional parent As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.OkCancel
        Return Alert.OkCancel(parent, message)
    End Function

    Public Function AboutReceiving(creditorClaimQuery As QueryInfo, Optional parent As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.AboutReceiving
        ' False selects the receiving message and the ReceivingCreditorDemand record.
        Return ProcessEfrsb(creditorClaimQuery, False, parent)
    End Function

    Public Function AboutInclusion(creditorClaimQuery As QueryInfo, Optional parent As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.AboutInclusion
        ' True selects the inclusion message and the CreditorsDemandRegistered record.
        Return ProcessEfrsb(creditorClaimQuery, True, parent)
    End Function

    ''' <summary>
    ''' Opens the claim editor with the penalties and multiply-add buttons hidden. The result comes
    ''' from TryShowClaimEditor.
    ''' </summary>
    Public Function OpenClaimProps(eEfrsbSetting As TabItemInfo, Optional parent As IWin32Window = Nothing) As Boolean Implements IBridgeCreditorClaimTab.OpenClaimProps
        Dim formParameters = New Global.CreditorClaims.CreditorClaimForm.SettingFlagsBuilder
        formParameters.AddFlag(Global.CreditorClaims.CreditorClaimForm.FormSetting.HidePenaltiesButton).AddFlag(Global.CreditorClaims.CreditorClaimForm.FormSetting.HideMultiplyAddButton)
        Return Global.CreditorClaims.CreditorClaimService2.TryShowClaimEditor(eEfrsbSetting, formParameters, parent)
    End Function

    ''' <summary>
    ''' Loads the claim row and shows it in StatedClaimForm. On OK, the whole dataset is saved on a
    ''' newly opened connection. Returns Nothing if the row is missing or the dialog is cancelled.
    ''' Each connection here opens from configuration and is released through ReleaseConnection.
    ''' </summary>
    Private Function OpenRevocationMark(claimId As Guid, Optional parent As IWin32Window = Nothing) As OBVEVO.Domain.CreditorClaim.ClaimReviewSent? Implements IBridgeCreditorClaimTab.OpenRevocationMark
        Dim connection As IDbConnection = DbConnectionUtils.GetAndOpenConnectionByConfig()
        Dim dataSet As CreditorRegistryDS
        Try
            dataSet = CreditorClaimBO.GetById(connection, claimId)
        Finally
            ReleaseConnection(connection)
        End Try
        Dim claimRow As CreditorRegistryDS.CreditorClaimRow = dataSet.CreditorClaim.FirstOrDefault
        If claimRow Is Nothing Then Return Nothing
        Using form = New Global.CreditorClaims.StatedClaimForm(claimRow)
            If form.ShowDialog(parent) <> DialogResult.OK Then Return Nothing
            connection = DbConnectionUtils.GetAndOpenConnectionByConfig
            Try
                CreditorClaimBO.UpdateAll(dataSet, Nothing, connection)
            Finally
                ReleaseConnection(connection)
            End Try
        End Using

        ' Reads review_sent after the form has edited the row and the save has run.
        Return CType(claimRow.review_sent, OBVEVO.Domain.CreditorClaim.ClaimReviewSent)
    End Function

    ''' <summary>
    ''' Forwards the given name to the data-mart statistics sender.
    ''' </summary>
    Public Sub DoSendStatistic(Sum As String) Implements IBridgeCreditorClaimTab.DoSendStatistic
        Global.Addresses.DataMartStatistic.SendStatisticByName(Sum)
    End Sub

End Class
End Namespace
