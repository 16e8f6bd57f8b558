' Prepares selected estate items for transfer to the data mart for bidding, running the whole flow
' from one call to SendSelectedObjects. It checks the selection, drops items whose group resolves
' to cash or VAT, makes sure the manager has consented to the data mart, and tries to authorize so
' that the list of professional bidding organizers can be offered. It then shows the exposure
' settings dialog and a confirmation, merges the chosen recipients into the stored recipient rows,
' and, when not in local database mode, runs the data transfer dialog and turns on the
' send-for-bidding flags for the user and the procedure. The only state shared between methods is
' the groupParents map: LoadGroupParents must fill it before IsExcludedGroup is called.
Imports gartaro.datamart
Imports GARTARO.Domain
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports Newtonsoft.Json
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Model.DataExchange
Imports OBVEVO.DataExchange
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms

    Public Class DatamartSender

        Private Shared logger As ILog = LogManager.GetLogger(GetType(DatamartSender))

        ''' <summary>
        ''' Maps each item group id of the current procedure to the group used for exclusion checks.
        ''' Refilled at the start of every SendSelectedObjects run, so one instance can be reused
        ''' across procedures.
        ''' </summary>
        Private groupParents As Dictionary(Of Guid, Guid)
        ''' <summary>
        ''' Computed once per process and shared by all instances; IsExcludedGroup compares resolved
        ''' group ids against this and vatGroupId.
        ''' </summary>
        Private Shared ReadOnly cashGroupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)
        Private Shared ReadOnly vatGroupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.NDS)


        Public Sub New()
            groupParents = New Dictionary(Of Guid, Guid)
        End Sub

        ''' <summary>
        ''' Steps run in a fixed order: selection check, group map load, exclusion filter, consent,
        ''' authorization, settings dialog, statistics, confirmation, recipient save, transfer.
        ''' Returning at any of the early checks leaves stored data untouched.
        ''' </summary>
        Public Sub SendSelectedObjects(session As WorkspaceState)
            Dim selectedObjectsIsCorrected As Boolean = HasValidSelection(session)

            If Not selectedObjectsIsCorrected Then
                Alert.Warning(session.MainForm, "Чтобы начать подготовку конкурсной массы к торгам необходимо выбрать объекты в списке.")

                Return
            End If

            ' Must run before the first IsExcludedGroup call below, otherwise every group resolves
            ' to itself and custom subgroups of cash or VAT are not excluded.
            LoadGroupParents(session.ManProcId)

            ' Records that the excluded-groups warning has already been shown, so the all-objects
            ' branch below does not show it a second time.
            Dim alertCloseDeals As Boolean = False

            Dim items As IEnumerable(Of ItemListDS.ItemListRow)
            items = session.SelectedRows.OfType(Of ItemListDS.ItemListRow)()

            Dim hasExcludedSelected As Boolean = items.Any(Function(i) IsExcludedGroup(i))

            If hasExcludedSelected Then
                Call ShowExcludedGroupsWarning(session.MainForm)

                alertCloseDeals = True
            End If

            ' This is a deferred LINQ query, so IsExcludedGroup runs again each time items is
            ' enumerated (Count in the dialogs, the confirmation and the recipient updates),
            ' always against the current groupParents.
            items = From i In items Where Not IsExcludedGroup(i)

            ' Consent comes after the exclusion warning; if the manager declines or has no
            ' exchange record, the run ends before any network call.
            If Not CheckDatamartAccepted() Then
                Return
            End If
            Dim datamartClient As New Client(Settings.Instance.DatamartAPILink)

            Dim recipients As New ExposureRecipients

            ' Failed authorization is not fatal: the user is warned and the flow continues with no
            ' organizer list, which ShowExposureSettings turns into an empty list.
            If Not TryAuthorize(datamartClient) Then
                Alert.Warning(session.MainForm,
                   "Ошибка авторизации на витрине данных. Список профессиональных организаторов торгов не будет загружен.")
            Else
                recipients.SelectedPro = LoadRecipientPros(datamartClient)
            End If

            Dim exposureResult As ExposureSelection = ShowExposureSettings(session, recipients, items)

            ' Nothing means the settings dialog was closed without OK.
            If (exposureResult Is Nothing) Then
                Return
            End If

            Dim app As MainController = DirectCast(AMABaseController.Instance, MainController)

            ' Statistics events are sent for each recipient kind chosen; the pro event needs a
            ' non-empty pro list, not just the flag.
            If Not exposureResult.Recepients.HasNoRecipients() Then
                If exposureResult.Recepients.ToAll Then
                    app.DoSendStatisticToDatamart(DMStatisticSections.KMBiddingPrepareSetAllRecepients, Nothing)
                End If

                If exposureResult.Recepients.ToSelectedPro AndAlso exposureResult.Recepients.SelectedPro IsNot Nothing AndAlso
                   exposureResult.Recepients.SelectedPro.Count > 0 Then
                    app.DoSendStatisticToDatamart(DMStatisticSections.KMBiddingPrepareSetProRecepients, Nothing)
                End If
            End If

            app.DoSendStatisticToDatamart(DMStatisticSections.KMBiddingPrepareOKButtonClick, Nothing)

            ' When the dialog reports that all objects are chosen, the grid's full data source
            ' replaces the user's selection and is filtered again for excluded groups.
            If exposureResult.IsSelectedAllObjects Then
                items = session.GridContentView.DataSource.Rows.OfType(Of ItemListDS.ItemListRow)()

                Dim hasExcludedItems As Boolean = items.Any(Function(i) IsExcludedGroup(i))

                If hasExcludedItems AndAlso Not alertCloseDeals Then
                   Call ShowExcludedGroupsWarning(session.MainForm)
                End If

                items = From i In items Where Not IsExcludedGroup(i)
            End If


            ' Recipients are saved as soon as the user confirms, before the local-mode check, so
            ' they are stored even when the transfer itself cannot run.
            If ConfirmTransfer(session.MainForm, exposureResult.Recepients, items) Then
                app.DoSendStatisticToDatamart(DMStatisticSections.KMBiddingPrepareConfirmClick, Nothing)
                ApplyRecipients(items, exposureResult.Recepients, session.ManProcId)

                If Settings.Instance.IsLocalDB Then
                    Alert.Warning(session.MainForm,
                        "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
                Else
                    ' The transfer dialog is modal; the user and procedure flags are enabled and
                    ' the view is refreshed only after it closes.
                    Call RunDataTransfer(session)

                    EnableUserSendKmForBidding(WorkspaceState.CurrentUser.Id)

                    Call EnableProcedureSendKmForBidding(session.ManProcId)

                    AMABaseController.Instance.DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only the first selected row is checked: it must be an ItemListRow with a non-empty
        ''' item_id. Null or empty selections return False.
        ''' </summary>
        Private Function HasValidSelection(session As WorkspaceState) As Boolean
            If (session.SelectedRows Is Nothing) OrElse (session.SelectedRows.Count = 0) Then Return False

            Dim item As ItemListDS.ItemListRow = TryCast(session.SelectedRows(0), ItemListDS.ItemListRow)

            If (item Is Nothing) Then Return False

            Return item.item_id <> Guid.Empty
        End Function

        ''' <summary>
        ''' Returns False without asking when the manager has no ManagerDataExchange row. When the
        ''' stored flag is False, the consent dialog is shown, and only an acceptance is written
        ''' back, so a refusal is asked again next time.
        ''' </summary>
        Public Function CheckDatamartAccepted() As Boolean
            Dim accept As Boolean = False

            Dim exchangeData As DataExchangeDS = ManagerDataExchangeBO.GetByManagerId(WorkspaceState.CurrentManagerId, Nothing, Nothing)

            If (exchangeData.ManagerDataExchange.Count > 0) Then
                accept = exchangeData.ManagerDataExchange(0).is_accept_data_mart

                If Not accept Then
                    accept = Me.ShowConsentDialog()

                    If accept Then
                        ManagerDataExchangeBO.UpdateIsAcceptDatamart(WorkspaceState.CurrentManagerId, accept)
                    End If
                End If
            End If

            Return accept
        End Function

        ''' <summary>
        ''' Consent counts only if the dialog closes with OK and the form reports acceptance; any
        ''' other close yields False.
        ''' </summary>
        Private Function ShowConsentDialog() As Boolean
            Dim res As Boolean = False

            Using consentDialog = New DatamartOfferForm()

                If (consentDialog.ShowDialog() = DialogResult.OK) Then
                    res = consentDialog.IsAcceptDatamart
                End If
            End Using

            Return res
        End Function

        ''' <summary>
        ''' Password authorization is preferred when the helper says it is possible; otherwise a
        ''' token made from the current license id and default contract number is used. Either
        ''' failure returns False.
        ''' </summary>
        Private Function TryAuthorize(datamartClient As Client) As Boolean
            Dim datamartHelper As New DatamartAuthHelper(DB.g_Connection)

            Dim currentManagerId As Guid = WorkspaceState.CurrentManagerId

            If (datamartHelper.CanAuthByPassword(currentManagerId)) Then
                If Not datamartHelper.TryAuthByPassword(datamartClient, currentManagerId) Then Return False
            Else
                Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
                Dim contractNumber As String = LicenseManager2.DefaultContractNumber

                If Not datamartHelper.TryAuthByTokenWithManagerData(datamartClient, currentManagerId, licenseId,
                    contractNumber) Then Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Any exception from the client is logged and turned into Nothing, so callers must treat a
        ''' Nothing list the same as no organizers.
        ''' </summary>
        Private Function LoadRecipientPros(datamartClient As Client) As List(Of ExposureRecipientPro)
            Try
                Return datamartClient.GetExposureRecipientProList()
            Catch ex As Exception
                logger.Error("Ошибка при получении списка организаторов торгов", ex)
            End Try
            Return Nothing
        End Function


        Private Function ShowExposureSettings(session As WorkspaceState,
                           recipients As ExposureRecipients,
                           selectedItems As IEnumerable(Of ItemListDS.ItemListRow)) As ExposureSelection
            ' The settings object gets the fetched organizer list, or an empty list when there is
            ' none, so the form never receives Nothing as recipients.
            Dim exposureSettings = New Exposure_settings

            If (recipients.SelectedPro IsNot Nothing) AndAlso (recipients.SelectedPro.Count > 0) Then
                exposureSettings.recipients = recipients.SelectedPro
            Else
                exposureSettings.recipients = New List(Of ExposureRecipientPro)
            End If

            exposureSettings.for_start = True
            Dim selection As ExposureSelection = Nothing
            Dim re As New ExposureRecipients
            Using settingsForm As New FormExposureSettings()
                settingsForm.Settings = exposureSettings
                settingsForm.ProcedureName = session.DebtorName
                ' Counting enumerates the deferred filtered query, so this is the number of items
                ' left after excluding cash and VAT groups.
                settingsForm.CountOfSelectedObjects = selectedItems.Count

                ' Only OK builds a selection; the recipients are read from the form through
                ' DataSave, and cancel returns Nothing.
                If settingsForm.ShowDialog(session.MainForm) = DialogResult.OK Then
                    settingsForm.DataSave(re)
                    selection = New ExposureSelection
                    selection.Recepients = re
                    selection.IsSelectedAllObjects = settingsForm.IsSelectedAllObjects
                Else
                    re = Nothing
                End If
            End Using

            Return selection
        End Function

        ''' <summary>
        ''' More than five items gives a summary with counts; five or fewer lists each item. An item
        ''' counts as collateral when claim_id is set and not Guid.Empty. For example, 7 items with
        ''' 2 claim ids give a count message with 7 and 2.
        ''' </summary>
        Private Function ConfirmTransfer(owner As Form, recipients As ExposureRecipients, items As IEnumerable(Of ItemListDS.ItemListRow)) As Boolean
            Dim messageText As String = String.Empty
            Dim itemsCount As Integer = items.Count

            If (itemsCount > 5) Then
               Dim collateralObjectsCount As Integer = Aggregate i In items Where Not i.Isclaim_idNull() AndAlso i.claim_id <> Guid.Empty Into Count()
               messageText = BuildCountMessage(recipients, itemsCount, collateralObjectsCount)
            Else
               messageText = BuildItemListMessage(recipients, items)
            End If

            Dim caption As String = "Подтверждение передачи данных об объектах конкурсной массы"

            Return Alert.YesNo(owner, messageText, caption)
        End Function

        ''' <summary>
        ''' Each line is numbered from 1; names longer than 50 characters are cut to the first 50
        ''' and followed by "..", and missing names get a placeholder text.
        ''' </summary>
        Private Function BuildItemListMessage(recipients As ExposureRecipients, items As IEnumerable(Of ItemListDS.ItemListRow)) As String
            Dim message As New Text.StringBuilder

            AppendRecipientsText(message, recipients)

            message.AppendLine()
            message.AppendLine()

            ' Debtors-debt items never show a quantity, because their quantity is not a count of
            ' goods.
            Dim debitorsDebtsGroupID As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt)

            Dim index As Integer = 0

            For Each item In items
                index += 1

                message.AppendFormat("{0}. ", index)

                If Not String.IsNullOrEmpty(item.name) Then
                    If item.name.Length > 50 Then
                        message.AppendFormat("{0}..", item.name.Substring(0, 50))
                    Else
                      message.AppendFormat("{0}", item.name)
                    End If
                Else
                    message.Append("без названия")
                End If

                ' Quantity appears only when it is set and positive. Trailing dots are trimmed
                ' from the unit before one dot is added, so "шт." and "шт" both print as "шт.".
                If Not item.IsquantityNull AndAlso item.quantity > 0 AndAlso item.group_id <> debitorsDebtsGroupID Then
                    message.AppendFormat(" в кол. {0}", item.quantity)

                    If Not String.IsNullOrEmpty(item.valuta) Then
                        message.AppendFormat(" {0}.", item.valuta.TrimEnd("."c))
                    End If
                End If

                message.Append(", ")

                ' A missing estimate is shown as zero rather than omitted.
                Dim price As Double = 0

                If Not item.Isprice_estimationNull Then
                    price = item.price_estimation
                End If

                message.AppendFormat("оценочная стоимость {0} руб", StringUtils.FormatCurrency(price))

                If Not item.Isclaim_idNull AndAlso item.claim_id <> Guid.Empty Then
                    message.Append(" (объект в залоге)")
                End If

                If (index < 5) Then
                    message.AppendLine(";")
                Else
                    message.AppendLine(".")
                End If
            Next

            message.AppendLine()
            message.Append("Продолжить передачу данных?")

            Return message.ToString()
        End Function

        ''' <summary>
        ''' The verb ending and the noun form are chosen by StringUtils.GetWordEnding from the
        ''' count. The collateral clause is added only when at least one selected item is
        ''' collateral.
        ''' </summary>
        Private Function BuildCountMessage(recipients As ExposureRecipients, itemsCount As Integer, collateralCount As Integer) As String
            Dim message As New Text.StringBuilder
            Dim selectedWordEnding As String

            AppendRecipientsText(message, recipients)

            selectedWordEnding = StringUtils.GetWordEnding(itemsCount, "", "о", "о")

            Dim objectsWord As String
            objectsWord = StringUtils.GetWordEnding(itemsCount, "объект", "объекта", "объектов")

            message.AppendFormat("выбран{0} {1} {2}", selectedWordEnding, itemsCount, objectsWord)

            If (collateralCount > 0) Then
                Dim collateralObjectsWord As String
                collateralObjectsWord = StringUtils.GetWordEnding(collateralCount, "залоговый объект", "залоговых объекта",
                    "залоговых объектов")

                message.Append(" ")
                message.AppendFormat("(в том числе {0} {1}). ", collateralCount, collateralObjectsWord)
            Else
                message.Append(". ")
            End If

            message.AppendLine()
            message.AppendLine()

            message.Append("Продолжить передачу данных?")

            Return message.ToString()
        End Function

        ''' <summary>
        ''' ToAll takes precedence: when it is set, organizer names are not listed even if pros were
        ''' also chosen. Names are quoted and separated by ", ", with no separator after the last.
        ''' </summary>
        Private Sub AppendRecipientsText(ByRef message As Text.StringBuilder, recipients As ExposureRecipients)
            message.Append("Для передачи на Витрину данных LORDATEC")

            If recipients.ToAll Then
                message.Append(", всем заинтересованным лицам, ")

            ElseIf recipients.ToSelectedPro AndAlso recipients.SelectedPro.Count > 0 Then
                message.Append(", лицам, оказывающим услуги по подготовке ")
                message.Append("и проведению торгов на платной основе: ")

                For i = 0 To recipients.SelectedPro.Count - 1
                    Dim pro As ExposureRecipientPro = recipients.SelectedPro(i)

                    message.AppendFormat("""{0}""", pro.name)

                    If (i < recipients.SelectedPro.Count - 1) Then
                        message.Append(", ")
                    End If
                Next

                message.Append(" ")
           Else
              message.Append(" ")
           End If
        End Sub

        ''' <summary>
        ''' The two subsets split on the raw group_id and together cover every item. Each is written
        ''' to its own storage only when it is non-empty, which avoids loading recipient rows for
        ''' nothing.
        ''' </summary>
        Private Sub ApplyRecipients(selectedItems As IEnumerable(Of ItemListDS.ItemListRow), recipients As ExposureRecipients, manProcId As Guid)
            Dim debtorsDebts = Me.GetDebtorsDebtItems(selectedItems)
            Dim otherItems = Me.GetOtherItems(selectedItems)

            If debtorsDebts.Any Then
                UpdateDebtorsDebtRecipients(debtorsDebts, recipients, manProcId)
            End If

            If otherItems.Any Then
                Me.UpdateItemsRecipients(otherItems, recipients, manProcId)
            End If
        End Sub

        ''' <summary>
        ''' Loads every debtors-debt recipient row of the procedure, but changes only rows whose ID
        ''' matches a selected item. The union with the new recipients is written back, and the
        ''' whole table is saved in one call at the end.
        ''' </summary>
        Private Sub UpdateDebtorsDebtRecipients(selectedItems As IEnumerable(Of ItemListDS.ItemListRow), recipients As ExposureRecipients, manProcId As Guid)
            Dim currentItem As ItemsForBiddingDS.DebtorsDebtRecepientsRow

            Dim items As ItemsForBiddingDS.DebtorsDebtRecepientsDataTable = Nothing
            items = DeptorDebtsBO.GetRecepientsInfoByManprocId(manProcId)

            If items.Count = 0 Then Return

            For Each currentItem In items
                Dim currentRow As ItemListDS.ItemListRow = selectedItems.FirstOrDefault(Function(i) i.item_id = currentItem.ID)

                If currentRow Is Nothing Then Continue For

                Dim newRe As New ExposureRecipients
                newRe.ToAll = currentItem.recepients_to_all
                newRe.ToSelectedPro = currentItem.recepients_to_pro

                ' Stored pros are kept as JSON; an empty or missing value leaves SelectedPro as
                ' the ExposureRecipients default.
                If Not String.IsNullOrEmpty(currentItem.recepient_pro_json) Then
                    newRe.SelectedPro = JsonConvert.DeserializeObject(Of List(Of ExposureRecipientPro))(
                        currentItem.recepient_pro_json)
                End If

                Me.MergeRecipients(newRe, recipients)

                currentItem.recepients_to_all = newRe.ToAll
                currentItem.recepients_to_pro = newRe.ToSelectedPro

                ' The JSON is rewritten only when the merged list has entries, so an empty merge
                ' keeps whatever JSON was stored before.
                If (newRe.SelectedPro IsNot Nothing) AndAlso (newRe.SelectedPro.Count > 0) Then
                    currentItem.recepient_pro_json = JsonConvert.SerializeObject(newRe.SelectedPro)
                End If
            Next

            DeptorDebtsBO.UpdateRecepientsInfo(items)
        End Sub

        Private Function GetDebtorsDebtItems(selectedItems As IEnumerable(Of ItemListDS.ItemListRow)) As IEnumerable(Of ItemListDS.ItemListRow)
            If selectedItems Is Nothing Then Return New List(Of ItemListDS.ItemListRow)

            'Дебиторские задолженности заёмников
            Dim debitorsDebtsGroupId As Guid
            debitorsDebtsGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt)

            Return selectedItems.Where(
                Function(i) i.group_id = debitorsDebtsGroupId)
        End Function

        ''' <summary>
        ''' Same merge as UpdateDebtorsDebtRecipients, but against the general item recipient table,
        ''' which has its own column names (item_id, recepient_all, recepient_pro).
        ''' </summary>
        Private Sub UpdateItemsRecipients(selectedItems As IEnumerable(Of ItemListDS.ItemListRow), recipients As ExposureRecipients, manProcId As Guid)
            Dim currentItem As ItemsForBiddingDS.ItemsRecepientsRow

            Dim items As ItemsForBiddingDS.ItemsRecepientsDataTable = Nothing
            items = ItemListBO.GetRecepientsInfoByManprocId(manProcId)

            If items.Count = 0 Then Return

            For Each currentItem In items
                Dim currentRow As ItemListDS.ItemListRow = selectedItems.FirstOrDefault(Function(i) i.item_id = currentItem.item_id)

                If currentRow Is Nothing Then Continue For

                Dim newRe As New ExposureRecipients
                newRe.ToAll = currentItem.recepient_all
                newRe.ToSelectedPro = currentItem.recepient_pro

                If Not String.IsNullOrEmpty(currentItem.recepient_pro_json) Then
                    newRe.SelectedPro = JsonConvert.DeserializeObject(Of List(Of ExposureRecipientPro))(
                        currentItem.recepient_pro_json)
                End If

                Me.MergeRecipients(newRe, recipients)

                currentItem.recepient_all = newRe.ToAll
                currentItem.recepient_pro = newRe.ToSelectedPro

                If (newRe.SelectedPro IsNot Nothing) AndAlso (newRe.SelectedPro.Count > 0) Then
                    currentItem.recepient_pro_json = JsonConvert.SerializeObject(newRe.SelectedPro)
                End If
            Next

            ItemListBO.UpdateRecepientsInfo(items)

        End Sub

        Private Function GetOtherItems(selectedItems As IEnumerable(Of ItemListDS.ItemListRow)) As IEnumerable(Of ItemListDS.ItemListRow)
            If (selectedItems IsNot Nothing) Then
                Dim groupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt)

                Return selectedItems.Where(
                    Function(i) i.group_id <> groupId)
            Else
                Return New List(Of ItemListDS.ItemListRow)
            End If
        End Function

        ''' <summary>
        ''' Merging only adds and never removes: the flags are ORed, so a recipient kind once
        ''' enabled stays enabled. Source pros are added only when the merged ToSelectedPro is True.
        ''' For example, target [A] plus source [A, B] gives [A, B].
        ''' </summary>
        Private Sub MergeRecipients(target As ExposureRecipients, source As ExposureRecipients)
            target.ToAll = target.ToAll Or source.ToAll
            target.ToSelectedPro = target.ToSelectedPro Or source.ToSelectedPro

            If target.ToSelectedPro Then
                For Each pro In source.SelectedPro
                    Me.AddPro(target.SelectedPro, pro)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Two pros are the same when both id and url match; a duplicate leaves the list unchanged,
        ''' and a new one is appended at the end.
        ''' </summary>
        Private Sub AddPro(pros As List(Of ExposureRecipientPro), newPro As ExposureRecipientPro)
            For Each pro In pros
                If (pro.id = newPro.id) AndAlso (pro.url = newPro.url) Then Return
            Next

            pros.Add(newPro)
        End Sub

        ''' <summary>
        ''' Builds settings that turn off every unrelated sync feature and turn on only
        ''' SendKmForBidding, so the transfer dialog sends just the estate data for the one
        ''' procedure.
        ''' </summary>
        Private Sub RunDataTransfer(session As WorkspaceState)
            'Подготовка настроек перед запуском передачи данных
            Dim licenseId As String = ""

            ' Without a current license the token stays an empty string.
            If (LicenseManager2.CurrentLicense IsNot Nothing) Then
                licenseId = LicenseManager2.CurrentLicense.license_id
            End If

            Dim transferSettings As New DataTransferSettings
            Dim procedures As List(Of DataTransferProcedureInfoShort) = BuildProcedureList(session.ManProcId)

            transferSettings.AMAVersion = Settings.Instance.PRODUCT_VERSION_FULL.ToString()
            transferSettings.ManagerId = WorkspaceState.CurrentManagerId
            transferSettings.UserId = WorkspaceState.CurrentUser.Id
            transferSettings.SaveCourtDocs = False
            transferSettings.GetCourtDates = False
            transferSettings.AddElrolorOutcomes = False
            transferSettings.DownloadEfrsbMessage = False
            transferSettings.AutomationEfrsbMessageInManagerProcedureProps = False
            transferSettings.AutomationEfrsbMessageInMeetingProps = False
            transferSettings.ShouldSyncWithGoogleCalendar = False
            transferSettings.ShouldSaveClaims = False
            transferSettings.SkipClaimsWithoutContactData = False
            transferSettings.DeleteContentAfterSync = False
            transferSettings.ContentSyncPath = Nothing
            transferSettings.Procedures = procedures
            transferSettings.Token = licenseId
            transferSettings.ContractNumber = LicenseManager2.DefaultContractNumber
            transferSettings.ProductEdition = WorkspaceState.ProductEdition
            transferSettings.SendKmForBidding = True
            transferSettings.IsSendDebtorsDebt = False
            transferSettings.LoadControlPersons = False

            Dim exportForm As New DataTransferForm.DataTransferForm(transferSettings)
            exportForm.ShowDialog(session.MainForm)
        End Sub

        ''' <summary>
        ''' Always returns a one-element list. The procedure has all other data mart sends disabled
        ''' and only SendKmForBidding enabled.
        ''' </summary>
        Private Function BuildProcedureList(manProcId As Guid) As List(Of DataTransferProcedureInfoShort)
            Dim procedures As New List(Of DataTransferProcedureInfoShort)

            Dim procedure_ As New DataTransferProcedureInfoShort

            procedure_.AllowCTB = False
            procedure_.AllowSendKmToDatamart = False
            procedure_.AllowSendRegistryToDatamart = False
            procedure_.AllowSendReportToDatamart = False
            procedure_.AllowSendRttToDatamart = False
            procedure_.IsDeptorPayer = False
            procedure_.ManProcID = manProcId
            procedure_.SendKmForBidding = True

            procedures.Add(procedure_)

            Return procedures
        End Function

        ''' <summary>
        ''' The user's stored exchange settings are changed only when data_exchange_finish is set
        ''' and a settings string exists; users without configured exchange are left alone.
        ''' </summary>
        Private Sub EnableUserSendKmForBidding(userId As Guid)
            Dim userData As UserDS = UserBO.GetById(userId)

            If (userData.User.Count > 0) Then
                Dim row As UserDS.UserRow = userData.User(0)

                If Not row.Isdata_exchange_finishNull AndAlso
                   Not String.IsNullOrEmpty(row.data_exchange_settings) Then
                    Dim userSettings As UserDataExchangeSettings = DataExchangeSettingsSerializer.DeserializeSettings(
                        row.data_exchange_settings)

                    ' Writes only when the flag actually changes, so repeated runs do not trigger
                    ' needless updates.
                    If Not userSettings.SendKmForBidding Then
                        userSettings.SendKmForBidding = True
                        Dim serializedSettings As String =
                                DataExchangeSettingsSerializer.SerializeSettings(userSettings)
                        UserBO.UpdateUserDataExchangeOptions(row.user_id, serializedSettings)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only the first DataExchange row of the procedure is checked; it is saved only when its
        ''' flag flips from False to True.
        ''' </summary>
        Private Sub EnableProcedureSendKmForBidding(manProcId As Guid)
            Dim exchangeData As DataExchangeDS = DataExchangeBO.GetByManprocId(manProcId)

            If (exchangeData.DataExchange.Count > 0) Then
                Dim row As DataExchangeDS.DataExchangeRow = exchangeData.DataExchange(0)

                If Not row.send_km_for_bidding Then
                    row.send_km_for_bidding = True
                    DataExchangeBO.UpdateManagerProcedure(exchangeData)
                End If
            End If
        End Sub

        ''' <summary>
        ''' A custom group with a parent maps to that parent; every other group maps to itself.
        ''' Resolution is one level deep. Add throws on a repeated group_id, so each group id must
        ''' appear once in the list.
        ''' </summary>
        Private Sub LoadGroupParents(manProcId As Guid)
            groupParents.Clear()

            Dim groups As ItemGroupDS = ItemGroupBO.GetList(manProcId, Nothing)

            For Each row In groups.ItemGroup
                If row.iscustom AndAlso Not row.Isparent_group_idNull() Then
                    groupParents.Add(row.group_id, row.parent_group_id)
                Else
                    groupParents.Add(row.group_id, row.group_id)
                End If
            Next
        End Sub

        ''' <summary>
        ''' A group missing from the map is compared as is. For example, a custom group whose parent
        ''' is the cash group resolves to cashGroupId and is excluded.
        ''' </summary>
        Private Function IsExcludedGroup(row As ItemListDS.ItemListRow) As Boolean
            Dim group_id As Guid = row.group_id

            If groupParents.ContainsKey(group_id) Then
                group_id = groupParents(group_id)
            End If
            Return (group_id = cashGroupId) OrElse (group_id = vatGroupId)
        End Function

        Private Sub ShowExcludedGroupsWarning(owner As IWin32Window)
            Alert.Warning(owner, "На Витрину данных LORDATEC для подготовки к торгам не передаются объекты групп """ &
                                                "Денежные средства"" и ""НДС"" (Налог на добавленную стоимость)."
            )
        End Sub

        ''' <summary>
        ''' Carries the settings dialog result back to SendSelectedObjects: the chosen recipients
        ''' and whether the whole list, not just the selection, should be sent.
        ''' </summary>
        Private Class ExposureSelection
            Public Property Recepients As ExposureRecipients
            Public Property IsSelectedAllObjects As Boolean
        End Class
    End Class
End Namespace
