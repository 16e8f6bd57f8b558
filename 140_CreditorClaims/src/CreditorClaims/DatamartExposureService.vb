' Prepares selected estate items for sale by passing them to a data mart. It checks the selection
' and drops cash and VAT items, gets the manager's consent to the exchange, then authorizes a data
' mart client and loads organizer candidates. The user picks recipients in a settings form and
' confirms a summary. On confirmation the chosen recipients are merged into the stored per-item
' recipient records. Outside local-database mode it then runs a data transfer for the current
' procedure and turns on the send-for-bidding flags for the user and the procedure.
' SendItemsToDatamart drives the whole sequence, and PopulateCustomGroup must run before any cash
' filtering because IsItemOfCashGroup reads the map it fills.
Imports GARTARO.Domain
Imports log4net
Imports Newtonsoft.Json
Imports gartaro.datamart
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.DataExchange

Namespace CreditorClaims

	Public Class DatamartExposureService

		''' <summary>
		''' System group id for cash assets; together with GroupNDSId it defines which items are
		''' kept out of bidding.
		''' </summary>
		Private Shared ReadOnly GroupCashId As Guid = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.CashAssets)

		Private Shared ReadOnly GroupNDSId As Guid = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.NDS)

		Private Shared ReadOnly logger As ILog = LogManager.GetLogger(GetType(DatamartExposureService))

		''' <summary>
		''' Maps each group id of the current procedure to the group used for cash checks: custom
		''' groups with a parent map to that parent, and all others map to themselves. This is
		''' instance state, rebuilt by each PopulateCustomGroup call.
		''' </summary>
		Private _groupCustomIdDict As Dictionary(Of Guid, Guid) = New Dictionary(Of Guid, Guid)()

		Public Sub SendItemsToDatamart(ByVal workspace As WorkspaceState)
			' Only the first selected row is inspected, see IsHasSelectedItems.
			If Not IsHasSelectedItems(workspace) Then
				Alert.Warning(workspace.MainForm, "Чтобы начать подготовку конкурсной массы к торгам необходимо выбрать объекты в списке.")
			Else
				' Must come before the filters below: the Where queries are deferred, and each
				' evaluation calls IsItemOfCashGroup against the map filled here.
				PopulateCustomGroup(workspace.ManProcId)
				Dim isWarningGroupShownAlready As Boolean = False
				Dim itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow) = Nothing
				' itemForBidding stays a deferred LINQ query over the selected rows, so each later
				' Count, Any or loop re-enumerates the selection and reapplies the filters.
				itemForBidding = workspace.SelectedRows.OfType(Of OBVEVO.Data.ItemListDS.ItemListRow)()
				' The warning about excluded cash and VAT items is shown at most once; the flag
				' stops the all-objects branch from showing it again.
				If itemForBidding.Any(Function(item) IsItemOfCashGroup(item)) Then
					ShowCashForBiddingNotificationWarning(workspace.MainForm)
					isWarningGroupShownAlready = True
				End If
				itemForBidding = itemForBidding.Where(Function(item) Not IsItemOfCashGroup(item))
				' Without accepted consent nothing further happens and no message is shown here;
				' EnsureDatamartAccepted handles the prompt.
				If EnsureDatamartAccepted() Then
					Dim datamartClient = New gartaro.datamart.Client(OBVEVO.Common.Settings.Instance.DatamartAPILink)
					Dim exposureData As ExposureRecipients = New ExposureRecipients()
					' A failed authorization still lets the user continue: SelectedPro stays
					' unset, and EditExposureSettings then opens the form with an empty organizer
					' list.
					If Authorize(datamartClient) Then
						exposureData.SelectedPro = GetProList(datamartClient)
					Else
						Alert.Warning(workspace.MainForm, "Ошибка авторизации на витрине данных. Список профессиональных организаторов торгов не будет загружен.")
					End If

					Dim editResult = EditExposureSettings(workspace, exposureData, itemForBidding)
					' Nothing means the settings form was cancelled, which ends the operation.
					If editResult IsNot Nothing Then
						Dim baseBiddingController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
						' Usage statistics record which recipient kinds were chosen; the organizer
						' event is sent only when at least one organizer was actually picked.
						If Not editResult.Recepients.HasNoRecipients() Then
							If editResult.Recepients.ToAll Then
								baseBiddingController.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KMBiddingPrepareSetAllRecepients, Nothing)
							End If

							If editResult.Recepients.ToSelectedPro AndAlso
							   editResult.Recepients.SelectedPro IsNot Nothing AndAlso editResult.Recepients.SelectedPro.Count >
							   0 Then
								baseBiddingController.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KMBiddingPrepareSetProRecepients, Nothing)
							End If
						End If

						baseBiddingController.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KMBiddingPrepareOKButtonClick, Nothing)
						' When the user chose all objects in the form, the selection is replaced
						' by every row of the grid's data source, again minus cash and VAT items.
						If editResult.IsSelectedAllObjects Then
							itemForBidding = workspace.GridContentView.DataSource.Rows.OfType(Of OBVEVO.Data.ItemListDS.ItemListRow)()
							If itemForBidding.Any(Function(item) IsItemOfCashGroup(item)) AndAlso Not isWarningGroupShownAlready Then
								ShowCashForBiddingNotificationWarning(workspace.MainForm)
							End If

							itemForBidding = itemForBidding.Where(Function(item) Not IsItemOfCashGroup(item))
						End If

						' Stored recipients are updated only after the user confirms.
						' UpdateRecipients runs before the local-mode check, so recipient data is
						' saved even when the transfer is unavailable.
						If ShowConfirmDialog(workspace.MainForm, editResult.Recepients, itemForBidding) Then
							baseBiddingController.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KMBiddingPrepareConfirmClick, Nothing)
							UpdateRecipients(itemForBidding, editResult.Recepients, workspace.ManProcId)
							If OBVEVO.Common.Settings.Instance.IsLocalDB Then
								Alert.Warning(workspace.MainForm, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
							Else
								' In normal mode the transfer dialog runs first, then the user and
								' procedure send-for-bidding flags are set and the view is
								' refreshed.
								DoELROLORSetting(workspace)
								ApplyMassBiddingPermission(WorkspaceState.CurrentUser.Id)
								ApplyControlPersonsMultipleSelectisonInManagerProcedure(workspace.ManProcId)
								OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
							End If
						End If
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Reports a usable selection: it must be non-null and non-empty, and its first row must be
		''' an item row with a non-empty item_id. Later rows are not checked.
		''' </summary>
		Private Function IsHasSelectedItems(ByVal workspace As WorkspaceState) As Boolean
			If workspace.SelectedRows Is Nothing Then
				Return False
			End If

			If workspace.SelectedRows.Count = 0 Then
				Return False
			End If

			Dim itemsRow = TryCast(workspace.SelectedRows(0), OBVEVO.Data.ItemListDS.ItemListRow)
			If itemsRow Is Nothing Then
				Return False
			End If

			Return itemsRow.item_id <> Guid.Empty
		End Function

		''' <summary>
		''' Returns whether the current manager has agreed to the data mart exchange. With no
		''' exchange row for the manager it returns False without asking. When the row's flag is off
		''' it shows the offer form and saves the flag only if the user accepts, so a refusal is
		''' asked again next time.
		''' </summary>
		Public Function EnsureDatamartAccepted() As Boolean
			Dim result As Boolean = False
			Dim managerDataExchangeByManagerId As OBVEVO.Data.DataExchangeDS = OBVEVO.Data.BO.ManagerDataExchangeBO.GetByManagerId(WorkspaceState.CurrentManagerId, Nothing, Nothing)
			If managerDataExchangeByManagerId.ManagerDataExchange.Count > 0 Then
				result = managerDataExchangeByManagerId.ManagerDataExchange(0).is_accept_data_mart
				If Not result Then
					result = ShowQuestionToAcceptDatamartExchange()
					If result Then
						OBVEVO.Data.BO.ManagerDataExchangeBO.UpdateIsAcceptDatamart(WorkspaceState.CurrentManagerId, result)
					End If
				End If
			End If

			Return result
		End Function

		''' <summary>
		''' Returns True only when the offer form closes with OK and the user chose acceptance; any
		''' other way of closing counts as refusal.
		''' </summary>
		Private Function ShowQuestionToAcceptDatamartExchange() As Boolean
			Dim isAcceptDatamart As Boolean = False
			Using offerForm As DatamartOfferForm = New DatamartOfferForm()
				If offerForm.ShowDialog() = DialogResult.OK Then
					isAcceptDatamart = offerForm.IsAcceptDatamart
				End If
			End Using

			Return isAcceptDatamart
		End Function

		''' <summary>
		''' Tries password authorization when the helper says the manager can use it, and returns
		''' False without a fallback if that attempt fails. Otherwise it authorizes by token with
		''' the current license id and the default contract number.
		''' </summary>
		Private Function Authorize(ByVal client As gartaro.datamart.Client) As Boolean
			Dim authHelper As Interop.Datamart.DatamartAuthHelper = New Interop.Datamart.DatamartAuthHelper(OBVEVO.Data.DB.g_Connection)
			Dim managerId As Guid = WorkspaceState.CurrentManagerId
			If authHelper.CanAuthByPassword(managerId) Then
				If Not authHelper.TryAuthByPassword(client, managerId) Then
					Return False
				End If
				Return True
			End If

			Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
			Dim contractNumber As String = LicenseManager2.DefaultContractNumber
			If authHelper.TryAuthByTokenWithManagerData(client, managerId, licenseId, contractNumber) Then
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Failures are logged and turned into Nothing, which EditExposureSettings treats as an
		''' empty organizer list.
		''' </summary>
		Private Function GetProList(ByVal client As gartaro.datamart.Client) As List(Of gartaro.datamart.ExposureRecipientPro)
			Try
				Return client.GetExposureRecipientProList()
			Catch ex As Exception
				logger.Error("Ошибка при получении списка организаторов торгов", ex)
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Opens the recipient settings form, prefilled with the loaded organizers (or an empty
		''' list) and the number of items about to be sent. Returns Nothing on cancel. On OK the
		''' form writes its choices into a fresh ExposureRecipients and reports whether all objects
		''' were chosen.
		''' </summary>
		Private Function EditExposureSettings(ByVal workspace As WorkspaceState, ByVal exposureData As ExposureRecipients,
		                                      ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow)) _
		                                      As ExposureResult
			Dim exposureSetting As Exposure_settings = New Exposure_settings()
			If exposureData.SelectedPro IsNot Nothing AndAlso exposureData.SelectedPro.Count > 0 Then
				exposureSetting.recipients = exposureData.SelectedPro
			Else
				exposureSetting.recipients = New List(Of gartaro.datamart.ExposureRecipientPro)()
			End If

			exposureSetting.for_start = True
			Dim exposureSettingEdit As ExposureResult = Nothing
			Dim editedRecipients As ExposureRecipients = New ExposureRecipients()
			Using settingsForm As gartaro.datamart.FormExposureSettings = New gartaro.datamart.FormExposureSettings()
				settingsForm.Settings = exposureSetting
				settingsForm.ProcedureName = workspace.DebtorName
				' Count enumerates the deferred query, so this is the number of selected items
				' after cash and VAT removal.
				settingsForm.CountOfSelectedObjects = itemForBidding.Count()
				If settingsForm.ShowDialog(workspace.MainForm) = DialogResult.OK Then
					settingsForm.DataSave(editedRecipients)
					exposureSettingEdit = New ExposureResult()
					exposureSettingEdit.Recepients = editedRecipients
					exposureSettingEdit.IsSelectedAllObjects = settingsForm.IsSelectedAllObjects
				Else
					editedRecipients = Nothing
				End If
			End Using

			Return exposureSettingEdit
		End Function

		''' <summary>
		''' Builds the confirmation text and asks Yes/No. Up to five items are listed one by one;
		''' for six or more only totals are shown. For example, 7 items of which 2 have a non-empty
		''' claim_id give a summary of 7 with 2 pledged.
		''' </summary>
		Private Shadows Function ShowConfirmDialog(ByVal owner As Form,
		                                           ByVal exposureData As ExposureRecipients,
		                                           ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow)) _
		                                           As Boolean
			Dim message As String = String.Empty
			Dim lengthOfItemForBidding As Integer = itemForBidding.Count()
			If lengthOfItemForBidding > 5 Then
				' An item counts as pledged when claim_id is set and not Guid.Empty, the same test
				' used for the pledge marker in the itemized list.
				Dim itemForBuyCount As Integer = itemForBidding.Where(Function(item) Not item.Isclaim_idNull() AndAlso item.claim_id <> Guid.Empty).Count()
				message = GetConfirmDataText(exposureData, lengthOfItemForBidding, itemForBuyCount)
			Else
				message = GetConfirmDataText(exposureData, itemForBidding)
			End If

			Dim caption As String = "Подтверждение передачи данных об объектах конкурсной массы"
			Return Alert.YesNo(owner, message, caption)
		End Function

		''' <summary>
		''' Builds the itemized text. Each line is "N. name", with names over 50 characters cut to
		''' 50 plus ".." and missing names replaced by a fixed phrase. Quantity and unit follow,
		''' then the estimated price (0 when null) and a pledge marker. Every line ends with ";"
		''' except the last, which ends with ".".
		''' </summary>
		Private Overloads Function GetConfirmDataText(ByVal exposureData As ExposureRecipients,
		                                              ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow)) As String
			Dim messageResult As System.Text.StringBuilder = New System.Text.StringBuilder()
			AddExposureInMessage(messageResult, exposureData)
			messageResult.AppendLine()
			messageResult.AppendLine()
			Dim exceptGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)
			Dim indexItem As Integer = 0
			Dim itemCount As Integer = itemForBidding.Count()
			For Each item In itemForBidding
				indexItem += 1
				messageResult.AppendFormat("{0}. ", indexItem)
				If Not String.IsNullOrEmpty(item.name) Then
					If item.name.Length > 50 Then
						messageResult.AppendFormat("{0}..", item.name.Substring(0, 50))
					Else
						messageResult.AppendFormat("{0}", item.name)
					End If
				Else
					messageResult.Append("без названия")
				End If

				' Quantity is left out when it is null, zero or negative, and for items in the
				' cash assets group itself, which is compared directly without the custom-group
				' map.
				If (Not item.IsquantityNull() AndAlso item.quantity > 0 AndAlso item.group_id <> exceptGroupId) Then
					messageResult.AppendFormat(" в кол. {0}", item.quantity)
					If Not String.IsNullOrEmpty(item.valuta) Then
						' Trailing dots are trimmed before one is appended, so a unit of "pcs."
						' and one of "pcs" both print as " pcs.".
						messageResult.AppendFormat(" {0}.", item.valuta.TrimEnd("."c))
					End If
				End If

				messageResult.Append(", ")
				Dim priceEstimation As Double = 0
				If Not item.Isprice_estimationNull() Then
					priceEstimation = item.price_estimation
				End If

				messageResult.AppendFormat("оценочная стоимость {0} руб", StringUtils.FormatCurrency(priceEstimation))
				If Not item.Isclaim_idNull() AndAlso item.claim_id <> Guid.Empty Then
					messageResult.Append(" (объект в залоге)")
				End If

				If indexItem < itemCount Then
					messageResult.AppendLine(";")
				Else
					messageResult.AppendLine(".")
				End If
			Next
			messageResult.AppendLine()
			messageResult.Append("Продолжить передачу данных?")
			Return messageResult.ToString()
		End Function

		''' <summary>
		''' Builds the summary text: the total count and, when positive, the pledged count.
		''' GetWordEnding picks among the three supplied word forms by count so the words agree with
		''' the numbers.
		''' </summary>
		Private Overloads Function GetConfirmDataText(ByVal exposureData As ExposureRecipients, ByVal totalCount As Integer,
		                                              ByVal pledgedCount As Integer) As String
			Dim messageResult As System.Text.StringBuilder = New System.Text.StringBuilder()
			AddExposureInMessage(messageResult, exposureData)
			Dim endingA As String = StringUtils.GetWordEnding(totalCount, "", "о", "о")
			Dim objectsWord As String = StringUtils.GetWordEnding(totalCount, "объект", "объекта", "объектов")
			messageResult.AppendFormat("выбран{0} {1} {2}", endingA, totalCount, objectsWord)
			If pledgedCount > 0 Then
				Dim pledgedWord As String =
					StringUtils.GetWordEnding(pledgedCount, "залоговый объект", "залоговых объекта", "залоговых объектов")
				messageResult.Append(" ")
				messageResult.AppendFormat("(в том числе {0} {1}). ", pledgedCount, pledgedWord)
			Else
				messageResult.Append(". ")
			End If

			messageResult.AppendLine()
			messageResult.AppendLine()
			messageResult.Append("Продолжить передачу данных?")
			Return messageResult.ToString()
		End Function

		''' <summary>
		''' Appends the recipients phrase. When ToAll is set it names all interested parties and
		''' takes precedence over everything else. Otherwise it lists the quoted organizer names,
		''' comma-separated, when ToSelectedPro is set with a non-empty list, and in every other
		''' case appends just a space.
		''' </summary>
		Private Sub AddExposureInMessage(ByRef messageResult As System.Text.StringBuilder, ByVal exposureData As ExposureRecipients)
			messageResult.Append("Для передачи на Витрину данных LORDATEC")
			If exposureData.ToAll Then
				messageResult.Append(", всем заинтересованным лицам, ")
				Return
			End If

			If exposureData.ToSelectedPro AndAlso exposureData.SelectedPro.Count > 0 Then
				messageResult.Append(", лицам, оказывающим услуги по подготовке ")
				messageResult.Append("и проведению торгов на платной основе: ")
				For indexPro As Integer = 0 To exposureData.SelectedPro.Count - 1
					Dim pro As gartaro.datamart.ExposureRecipientPro = exposureData.SelectedPro(indexPro)
					messageResult.AppendFormat("""{0}""", pro.name)
					If indexPro < exposureData.SelectedPro.Count - 1 Then
						messageResult.Append(", ")
					End If
				Next

				messageResult.Append(" ")
				Return
			End If

			messageResult.Append(" ")
		End Sub

		''' <summary>
		''' Splits the items by the raw cash group id: non-cash items update per-debt recipient
		''' records and cash items update per-item recipient records. Either branch is skipped when
		''' it has no items.
		''' </summary>
		Private Sub UpdateRecipients(ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow),
		                             ByVal exposureData As ExposureRecipients, ByVal manprocId As Guid)
			Dim itemsWithoutCash As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow) = GetItemsWithoutCash(itemForBidding)
			Dim itemsOnlyWithCash As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow) =
				GetItemsOnlyWithCash(itemForBidding)
			If itemsWithoutCash.Any() Then
				UpdateRecipientsWithoutCash(itemsWithoutCash, exposureData, manprocId)
			End If

			If itemsOnlyWithCash.Any() Then
				UpdateRecipientsOnlyForCash(itemsOnlyWithCash, exposureData, manprocId)
			End If
		End Sub

		''' <summary>
		''' Loads the procedure's recipient rows and handles each row whose ID matches an item being
		''' sent. For such a row it merges the new recipients into the stored ones and writes back
		''' the flags and the JSON list. Unmatched rows are left as they were, and then the whole
		''' table is saved; an empty table returns before saving.
		''' </summary>
		Private Sub UpdateRecipientsWithoutCash(ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow),
		                                        ByVal exposureData As ExposureRecipients, ByVal manprocId As Guid)
			Dim itemRec As OBVEVO.Data.ItemsForBiddingDS.DebtorsDebtRecepientsRow = Nothing
			Dim debtorsDebtRecepientsRowTD As OBVEVO.Data.ItemsForBiddingDS.DebtorsDebtRecepientsDataTable = Nothing
			debtorsDebtRecepientsRowTD = OBVEVO.Data.BO.DeptorDebtsBO.GetRecepientsInfoByManprocId(manprocId)
			If debtorsDebtRecepientsRowTD.Count = 0 Then
				Return
			End If

			For Each item As OBVEVO.Data.ItemsForBiddingDS.DebtorsDebtRecepientsRow In debtorsDebtRecepientsRowTD
				itemRec = item
				' FirstOrDefault re-enumerates the deferred item query for every recipient row, so
				' the cost grows with rows times items.
				If itemForBidding.FirstOrDefault(Function(row) row.item_id = itemRec.ID) IsNot Nothing Then
					Dim exposureRecepient = New ExposureRecipients()
					exposureRecepient.ToAll = itemRec.recepients_to_all
					exposureRecepient.ToSelectedPro = itemRec.recepients_to_pro
					If Not String.IsNullOrEmpty(itemRec.recepient_pro_json) Then
						exposureRecepient.SelectedPro =
							JsonConvert.DeserializeObject(Of List(Of ExposureRecipientPro))(itemRec.recepient_pro_json)
					End If

					AddExposureInDebtorsDebt(exposureRecepient, exposureData)
					itemRec.recepients_to_all = exposureRecepient.ToAll
					itemRec.recepients_to_pro = exposureRecepient.ToSelectedPro
					' The JSON is rewritten only for a non-empty merged list, so an existing
					' stored list is never cleared here.
					If exposureRecepient.SelectedPro IsNot Nothing AndAlso exposureRecepient.SelectedPro.Count > 0 Then
						itemRec.recepient_pro_json = JsonConvert.SerializeObject(exposureRecepient.SelectedPro)
					End If
				End If
			Next

			OBVEVO.Data.BO.DeptorDebtsBO.UpdateRecepientsInfo(debtorsDebtRecepientsRowTD)
		End Sub

		''' <summary>
		''' Returns an empty list for Nothing; otherwise a deferred filter that keeps items outside
		''' the cash assets group by direct id comparison.
		''' </summary>
		Private Function GetItemsWithoutCash(ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow)) _
		                                     As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow)
			If itemForBidding Is Nothing Then
				Return New List(Of OBVEVO.Data.ItemListDS.ItemListRow)()
			End If

			Dim cashGroupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)
			Return itemForBidding.Where(Function(row) row.group_id <> cashGroupId)
		End Function

		''' <summary>
		''' Does the same merge as UpdateRecipientsWithoutCash, but on per-item recipient rows
		''' matched by item_id and saved through ItemListBO.
		''' </summary>
		Private Sub UpdateRecipientsOnlyForCash(ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow),
		                                        ByVal exposureData As ExposureRecipients, ByVal manprocId As Guid)
			Dim itemRec As OBVEVO.Data.ItemsForBiddingDS.ItemsRecepientsRow = Nothing
			Dim itemsRecepientsDataTable As OBVEVO.Data.ItemsForBiddingDS.ItemsRecepientsDataTable = Nothing
			itemsRecepientsDataTable = OBVEVO.Data.BO.ItemListBO.GetRecepientsInfoByManprocId(manprocId)
			If itemsRecepientsDataTable.Count = 0 Then
				Return
			End If

			For Each item As OBVEVO.Data.ItemsForBiddingDS.ItemsRecepientsRow In itemsRecepientsDataTable
				itemRec = item
				If itemForBidding.FirstOrDefault(Function(row) row.item_id = itemRec.item_id) IsNot Nothing Then
					Dim exposureRecepient = New ExposureRecipients()
					exposureRecepient.ToAll = itemRec.recepient_all
					exposureRecepient.ToSelectedPro = itemRec.recepient_pro
					If Not String.IsNullOrEmpty(itemRec.recepient_pro_json) Then
						exposureRecepient.SelectedPro =
							JsonConvert.DeserializeObject(Of List(Of ExposureRecipientPro))(itemRec.recepient_pro_json)
					End If

					AddExposureInDebtorsDebt(exposureRecepient, exposureData)
					itemRec.recepient_all = exposureRecepient.ToAll
					itemRec.recepient_pro = exposureRecepient.ToSelectedPro
					If exposureRecepient.SelectedPro IsNot Nothing AndAlso exposureRecepient.SelectedPro.Count > 0 Then
						itemRec.recepient_pro_json = JsonConvert.SerializeObject(exposureRecepient.SelectedPro)
					End If
				End If
			Next

			OBVEVO.Data.BO.ItemListBO.UpdateRecepientsInfo(itemsRecepientsDataTable)
		End Sub

		''' <summary>
		''' Counterpart of GetItemsWithoutCash that keeps only items whose group id equals the cash
		''' assets id.
		''' </summary>
		Private Function GetItemsOnlyWithCash(ByVal itemForBidding As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow)) _
		                                      As IEnumerable(Of OBVEVO.Data.ItemListDS.ItemListRow)
			If itemForBidding Is Nothing Then
				Return New List(Of OBVEVO.Data.ItemListDS.ItemListRow)()
			End If

			Dim cashGroupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)
			Return itemForBidding.Where(Function(row) row.group_id = cashGroupId)
		End Function

		''' <summary>
		''' Merges new recipients into existing ones: the flags are ORed, so they can be set but
		''' never cleared, and new organizers join the target list without duplicates. Example:
		''' stored ToAll False and ToSelectedPro True with [A], merged with new ToAll True and
		''' ToSelectedPro True with [A, B], give True, True and [A, B].
		''' </summary>
		Private Sub AddExposureInDebtorsDebt(ByVal target As ExposureRecipients, ByVal exposureData As ExposureRecipients)
			target.ToAll = target.ToAll Or exposureData.ToAll
			target.ToSelectedPro = target.ToSelectedPro Or exposureData.ToSelectedPro
			If target.ToSelectedPro Then
				For Each pro As ExposureRecipientPro In exposureData.SelectedPro
					AddProInList(target.SelectedPro, pro)
				Next
			End If
		End Sub

		''' <summary>
		''' Adds pro unless an entry with the same id and url already exists; a matching id with a
		''' different url counts as a new entry.
		''' </summary>
		Private Sub AddProInList(ByVal proInfo As List(Of ExposureRecipientPro), ByVal pro As ExposureRecipientPro)
			For Each item In proInfo
				If item.id = pro.id AndAlso item.url = pro.url Then
					Return
				End If
			Next

			proInfo.Add(pro)
		End Sub

		''' <summary>
		''' Opens the data transfer form modally, set to send only the estate items for bidding for
		''' the current procedure; every other transfer option is off. The token is the current
		''' license id, or an empty string when there is no license.
		''' </summary>
		Private Sub DoELROLORSetting(ByVal workspace As WorkspaceState)
			Dim server As String = String.Empty
			If LicenseManager2.CurrentLicense IsNot Nothing Then
				server = LicenseManager2.CurrentLicense.license_id
			End If

			Dim transferSettings = New DataTransferSettings()
			Dim proceduresInfo As List(Of DataTransferProcedureInfoShort) = CreateProceduresInfo(workspace.ManProcId)
			transferSettings.AMAVersion = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL.ToString()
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
			transferSettings.Procedures = proceduresInfo
			transferSettings.Token = server
			transferSettings.ContractNumber = LicenseManager2.DefaultContractNumber
			transferSettings.ProductEdition = WorkspaceState.ProductEdition
			transferSettings.SendKmForBidding = True
			transferSettings.IsSendDebtorsDebt = False
			transferSettings.LoadControlPersons = False
			Dim transferForm = New OBVEVO.DataExchange.DataTransferForm.DataTransferForm(transferSettings)
			transferForm.ShowDialog(workspace.MainForm)
		End Sub

		''' <summary>
		''' Builds a one-entry procedure list for the transfer in which only SendKmForBidding is on
		''' and every other permission is off.
		''' </summary>
		Private Function CreateProceduresInfo(ByVal manprocId As Guid) As List(Of DataTransferProcedureInfoShort)
			Dim result = New List(Of DataTransferProcedureInfoShort)()
			Dim info = New DataTransferProcedureInfoShort()
			info.AllowCTB = False
			info.AllowSendKmToDatamart = False
			info.AllowSendRegistryToDatamart = False
			info.AllowSendReportToDatamart = False
			info.AllowSendRttToDatamart = False
			info.IsDeptorPayer = False
			info.ManProcID = manprocId
			info.SendKmForBidding = True
			result.Add(info)
			Return result
		End Function

		''' <summary>
		''' Turns on SendKmForBidding in the user's stored data exchange settings. Nothing changes
		''' when the user is not found, when data_exchange_finish is null, when the settings are
		''' empty, or when the flag is already on. Only when the flag changes are the serialized
		''' settings written back.
		''' </summary>
		Private Sub ApplyMassBiddingPermission(ByVal userId As Guid)
			Dim userData As OBVEVO.Data.UserDS = OBVEVO.Data.BO.UserBO.GetById(userId)
			If userData.User.Count <= 0 Then
				Return
			End If

			Dim userRow As OBVEVO.Data.UserDS.UserRow = userData.User(0)
			If Not userRow.Isdata_exchange_finishNull() AndAlso Not String.IsNullOrEmpty(userRow.data_exchange_settings) Then
				Dim exchangeSettings As UserDataExchangeSettings = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(userRow.data_exchange_settings)
				If Not exchangeSettings.SendKmForBidding Then
					exchangeSettings.SendKmForBidding = True
					Dim userSettings As String = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.SerializeSettings(exchangeSettings)
					OBVEVO.Data.BO.UserBO.UpdateUserDataExchangeOptions(userRow.user_id, userSettings)
				End If
			End If
		End Sub

		''' <summary>
		''' Sets send_km_for_bidding on the procedure's first data exchange row and saves only when
		''' the value changes; a procedure without such a row is left alone.
		''' </summary>
		Private Sub ApplyControlPersonsMultipleSelectisonInManagerProcedure(ByVal manprocId As Guid)
			Dim exchangeData As OBVEVO.Data.DataExchangeDS = OBVEVO.Data.BO.DataExchangeBO.GetByManprocId(manprocId)
			If exchangeData.DataExchange.Count <= 0 Then
				Return
			End If

			Dim dataExchangeRow As OBVEVO.Data.DataExchangeDS.DataExchangeRow = exchangeData.DataExchange(0)
			If Not dataExchangeRow.send_km_for_bidding Then
				dataExchangeRow.send_km_for_bidding = True
				OBVEVO.Data.BO.DataExchangeBO.UpdateManagerProcedure(exchangeData)
			End If
		End Sub

		''' <summary>
		''' Rebuilds the group map for the procedure, clearing the previous one first. Each group id
		''' must appear only once in the list, since Dictionary.Add throws on a repeated key.
		''' </summary>
		Private Sub PopulateCustomGroup(ByVal manprocId As Guid)
			_groupCustomIdDict.Clear()
			Dim groupData As OBVEVO.Data.ItemGroupDS = OBVEVO.Data.BO.ItemGroupBO.GetList(manprocId)
			For Each item As OBVEVO.Data.ItemGroupDS.ItemGroupRow In groupData.ItemGroup
				If item.iscustom AndAlso Not item.Isparent_group_idNull() Then
					_groupCustomIdDict.Add(item.group_id, item.parent_group_id)
				Else
					_groupCustomIdDict.Add(item.group_id, item.group_id)
				End If
			Next
		End Sub

		''' <summary>
		''' Resolves the item's group through the map one level only, then compares it with the cash
		''' and VAT ids. For example, a custom group whose parent is the cash group counts as cash,
		''' while a group missing from the map is compared as it is.
		''' </summary>
		Private Function IsItemOfCashGroup(ByVal item As OBVEVO.Data.ItemListDS.ItemListRow) As Boolean
			Dim groupId As Guid = item.group_id
			If _groupCustomIdDict.ContainsKey(groupId) Then
				groupId = _groupCustomIdDict.Item(groupId)
			End If
			Return groupId = GroupCashId OrElse groupId = GroupNDSId
		End Function

		Private Sub ShowCashForBiddingNotificationWarning(ByVal owner As IWin32Window)
			Alert.Warning(owner, "На Витрину данных LORDATEC для подготовки к торгам не передаются объекты групп ""Денежные средства"" и ""НДС"" (Налог на добавленную стоимость).")
		End Sub

		''' <summary>
		''' Holds the settings form's outcome: the chosen recipients and the all-objects choice.
		''' Nothing in its place signals that the form was cancelled.
		''' </summary>
		Private Class ExposureResult
			Public Property Recepients As ExposureRecipients

			Public Property IsSelectedAllObjects As Boolean
		End Class
	End Class
End Namespace
