' Saves the creditor claim edited in this form when OK is pressed, then writes its two EFRSB
' demand records. HandleSave checks enterprise permissions and asks about a claim number on a
' claim that is not included and about repayments dated before the inclusion date. It then calls
' SaveClaimRecord, which runs the duplicate, number and date checks and saves the claim row, any
' co-owner rows and the creditor row through CreditorClaimBO and CreditorRegistryBO. A declined
' prompt sets DialogResult to None and returns Guid.Empty, so the dialog stays open with nothing
' stored. RefreshEfrsbDemands runs last and copies the demands when the save produced a different
' claim id.
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.Common.CS
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.Controllers
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims

    Partial Public Class CreditorClaimForm
        Inherits System.Windows.Forms.Form
        Implements IExternalCreditor

#Region "Поля"

#End Region

#Region "Обработчики событий"

        ''' <summary>
        ''' Permissions are checked only in enterprise mode: Create for a new claim, Update
        ''' otherwise. A refusal or an exception sets DialogResult to Cancel, which closes the
        ''' dialog without saving anything.
        ''' </summary>
        Private Sub HandleSave(sender As Object, e As EventArgs) Handles btnOK.Click

            Try
                If Common.g_IsEnterprise Then
                    Dim hasAccess As Boolean = False
                    If IsNew Then
                        hasAccess = PermissionChecker.IsOperationAvailable(
                            WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                    Else
                        hasAccess = PermissionChecker.IsOperationAvailable(
                            WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                    End If
                    If hasAccess = False Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        DialogResult = DialogResult.Cancel
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                DialogResult = DialogResult.Cancel
                Exit Sub
            End Try

            ' Stays Guid.Empty when the form is locked, when a prompt stops the save or when an
            ' exception is thrown. In those cases RefreshEfrsbDemands below only rewrites the
            ' demands of the current claim.
            Dim claimIdForNewItem = Guid.Empty
            Try

                ' A locked form skips the whole save block, but EFRSB demands are still refreshed
                ' after the Try.
                If IsLocked = False Then

                    ' The number is cleared only if the user agrees; answering No keeps it and the
                    ' save goes on.
                    If Not cbInclude.Checked AndAlso Not txtClaimNo.Text = String.Empty Then
                        If Alert.YesNo(Me,
                    "Требование не включено в реестр. Очистить номер требования?") Then
                            txtClaimNo.Text = String.Empty
                            txtNumberLine.Text = String.Empty
                        End If
                    End If
                    ' The repayment check runs only for an included claim with a loaded original
                    ' row, and only when the stored inclusion date is empty or earlier than the
                    ' new one. For a new date of 10 March, history is read up to 9 March, and any
                    ' row found is a repayment before inclusion.
                    If cbInclude.Checked AndAlso OriginalRegistry IsNot Nothing AndAlso OriginalRegistry.CreditorClaim.Count > 0 Then
                        Dim cc As CreditorRegistryDS.CreditorClaimRow = OriginalRegistry.CreditorClaim(0)
                        Dim newDateIn As Date = CDate(mtbDateIn.Text)
                        If cc.Isdate_inNull OrElse DateTime.Compare(cc.date_in, newDateIn) < 0 Then
                            Dim nds = New CreditorRegistryDS()
                            CreditorClaimHistoryBO.GetListByClaimID(ClaimId, newDateIn.AddDays(-1), nds, Nothing)
                            If nds.CreditorClaimHistory.Count > 0 Then
                                If Not Alert.YesNo(Me,
                                                   "Имеются погашения, даты которых меньше даты включения " &
                                                   "требования. Всё равно сохранить изменения?") Then
                                    ' This Return also skips the IsSaveRequested reset and
                                    ' RefreshEfrsbDemands below; None keeps the dialog open.
                                    DialogResult = System.Windows.Forms.DialogResult.None
                                    Return
                                End If
                            End If
                        End If
                    End If


                    ' Computed before saving, while the row still holds its stored values. It is
                    ' true for a claim that has a casebook document but is not yet included, and
                    ' it decides whether the queue table opens after the save.
                    Dim _isYearsTableTypeClaim = CBool(If(Not GetClaimRow.Iscasebook_doc_idNull AndAlso Not GetClaimRow.include,
                                                          True,
                                                          False))

                    ' Analytics are sent only for a new or requested save, only when the "no vote"
                    ' box is shown and checked, and only for queues 3_1 and 3_2.
                    If IsNew OrElse IsSaveRequested Then
                        If chbClaimIsNotVote.Visible AndAlso chbClaimIsNotVote.Checked Then
                            Select Case CurrentQueue
                                Case ProcessingQueue.Queue3_1
                                    GoogleAnalytics.Instance().SendAction(
                                        "Реестр требований кредиторов", "Без права голоса на собрании кредиторов",
                                        "3 очередь РК основной долг: обеспеченные залогом, РД")
                                Case ProcessingQueue.Queue3_2
                                    GoogleAnalytics.Instance().SendAction(
                                        "Реестр требований кредиторов", "Без права голоса на собрании кредиторов",
                                        "3 очередь РК основной долг: не обеспеченные залогом, РД")
                            End Select
                        End If
                    End If

                    ' Returns Guid.Empty when the user declines one of the checks inside
                    ' SaveClaimRecord, which also stops the queue table below from opening.
                    claimIdForNewItem = SaveClaimRecord(True)

                    ' The queue table opens only for such a claim that the user has now marked as
                    ' included, and only when the save was not declined.
                    If claimIdForNewItem <> Guid.Empty AndAlso _isYearsTableTypeClaim AndAlso cbInclude.Checked Then
                        ' The table opens on the claim's current queue and part, so a user who
                        ' keeps them as they are causes no move.
                        Using openYearsTable = New SelectQueueForm2(GetClaimRow._queue, GetClaimRow._part, IsFourthPriority, True)
                        If openYearsTable.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                            Dim queueByTable As Byte = openYearsTable.ResultQueue
                            Dim partByTable As Byte = openYearsTable.ResultKind
                            ' чтобы при выборе раздела п.п. 3.1 и п.п. 3.2 очередь и раздел в таблице №5 назначения голосов
                            ' соответствовали значениям в карточке требования
                            If IsFourthPriority Then
                                ' The two checks run in order, so table queue 3 becomes 10 and is
                                ' not caught again, while 4 becomes 3 after the first check has
                                ' already run. Swapping them would turn 4 into 10.
                                If queueByTable = 3 Then
                                    queueByTable = 10
                                End If
                                If queueByTable = 4 Then
                                    queueByTable = 3
                                End If
                            End If

                            ' The draft is moved only if the chosen queue or part differs from the
                            ' saved row.
                            If GetClaimRow._queue <> queueByTable OrElse GetClaimRow._part <> partByTable Then
                                ' the same draft in another queue
                                CreditorClaimBO.MoveDraftToOtherQueue(GetClaimRow, queueByTable, partByTable, ClaimId2, Me,
                                                                      Guid.Empty)
                            End If
                        End If
                        End Using
                    End If
                End If

            Catch exception As Exception
                ' An error keeps the dialog open; control still falls through to the flag reset
                ' and the demand refresh.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Alert.ShowErrorBox(exception)
            End Try
            IsSaveRequested = False
            RefreshEfrsbDemands(claimIdForNewItem)
        End Sub

        ''' <summary>
        ''' Both demand sets, the non-inclusion one first, are written for the claim shown in the
        ''' form. When the save returned a different claim id, both data sets are copied to that id
        ''' in the database so the new item carries the same demands.
        ''' </summary>
        Private Sub RefreshEfrsbDemands(claimIdForNewItem As Guid)
            Call SaveEfrsbDemand(False)
            Call SaveEfrsbDemand(True)
            If (claimIdForNewItem <> Guid.Empty AndAlso
                    claimIdForNewItem <> GetClaimRow.claim_id) Then
                EfrsbDemandController.CopyEfrsbDemandForNewItemInDB(GetDemandDataSet(False), claimIdForNewItem)
                EfrsbDemandController.CopyEfrsbDemandForNewItemInDB(GetDemandDataSet(True), claimIdForNewItem)
            End If
        End Sub

        ''' <summary>
        ''' isInclusionClaim selects which of the two demand data sets is used. If no model is passed,
        ''' one is built from the existing row or created new.
        ''' </summary>
        Private Sub SaveEfrsbDemand(isInclusionClaim As Boolean, Optional dataModelAboutMessage As DataAboutMessageEfrsbModel = Nothing)
            ' When no model is passed, it is read from the existing demand row, or built new when
            ' there is none.
            Dim demandRow = GetDemandRow(isInclusionClaim)
            If dataModelAboutMessage Is Nothing Then
                dataModelAboutMessage = DataAboutMessageEfrsbController.GetDataFromRowOrNew(
                    demandRow, GetRegistryDS, isInclusionClaim)
            End If

            ' A missing row is created with a fresh id and linked to the form's current claim_id,
            ' not to any new item id. RefreshEfrsbDemands does that copy itself.
            If demandRow Is Nothing Then
                demandRow = GetDemandDataSet(isInclusionClaim).EfrsbDemand.NewEfrsbDemandRow()
                DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(demandRow, dataModelAboutMessage)
                demandRow.id = Guid.NewGuid()
                demandRow.item_id = GetClaimRow.claim_id
                GetDemandDataSet(isInclusionClaim).EfrsbDemand.AddEfrsbDemandRow(demandRow)
            Else
                DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(demandRow, dataModelAboutMessage)
            End If
            UpdateDemands(isInclusionClaim)
            Call UpdateEfrsbLinkText(isInclusionClaim)
        End Sub

        ''' <summary>
        ''' Starts from the current claim id and returns it unless the single-creditor Update
        ''' returns another id. Returns Guid.Empty whenever the user declines a check, after setting
        ''' DialogResult to None. sendStatistic is only passed on to SaveClaimRow.
        ''' </summary>
        Private Function SaveClaimRecord(sendStatistic As Boolean) As Guid
#Region "Разные проверки"

            Dim claimIdForNewItem As Guid = GetClaimRow.claim_id

            ' The sum text is split before any check, because the duplicate filter below compares
            ' the parsed sum.
            Call SplitSumText()

            If IsCoOwnerEdit = False Then

                ' The creditor is not saved while co-owners are being edited.
                Call SaveCreditor()

            End If

            'проверяем номер требования

            Dim cl As CreditorRegistryDS.CreditorClaimRow = _creditorRegistryData.CreditorClaim(0)

            Dim claimCoOwners As Boolean
            Dim claimGroupId As Guid
            ' Set when co-owner rows are saved in the edit branch below; later it forces
            ' prev_group_id on the claim in archive mode.
            Dim qwerty As Boolean = False
            Dim gp As Guid
            Dim mml As New CreditorRegistryDS
            ' One new group id is shared by every row regrouped in archive mode, so the claim and
            ' its co-owners end up in the same new group.
            Dim mrGuid As Guid = Guid.NewGuid
            ' The selected contact wins; when nothing is selected the contact already stored on
            ' the row is kept, and the result is written back to the row.
            gp = GetSelectedContactId()
            If gp = Guid.Empty AndAlso cl IsNot Nothing AndAlso Not cl.Is_contact_idNull Then
                gp = cl._contact_id
            End If

            cl._contact_id = gp

            ' Taken from the group id before it can be cleared or replaced further down, so the
            ' later co-owner branch follows the stored state.
            claimCoOwners = Not cl.Isclaim_group_idNull
            Dim reas As String = BuildReasonText()
            If IsNew OrElse IsSaveRequested Then
                ' All claims of the registry are loaded into mml for the duplicate checks. The
                ' filter matches queue, part, contact, sum and reason, excluding this claim.
                ' Apostrophes in the reason are doubled so the filter expression stays valid: a
                ' reason with one apostrophe is matched as two.
                CreditorClaimBO.GetList2(ClaimId2, mml, 0, 0, False, False, False, Nothing)
                'проверка на дубликаты
                If mml.CreditorClaim.Select(
                String.Format("_queue='{0}' AND _part='{1}' AND _contact_id='{2}' AND claim_sum='{3}' " _
                       & "AND reason='{4}' AND claim_id<>'{5}'", FormMode, Part, gp,
                       ParseSum(txtClaimSumRub.GetValue, txtClaimSumKop.Text), reas.Replace("'", "''"),
                       cl.claim_id)).Length > 0 AndAlso
               Not Alert.OkCancel(Me,
                                  "В реестре уже существует кредитор с такой суммой и основанием требования" &
                                  vbNewLine & "Продолжить создание?") _
                Then
                    DialogResult = System.Windows.Forms.DialogResult.None
                    Return Guid.Empty
                End If

                ' The number check is skipped for an empty number and for form mode 3. It compares
                ' only against final records (claim_id equal to root_id) that are included, not
                ' archived and not excluded.
                If txtClaimNo.Text.Length > 0 AndAlso FormMode <> 3 _
                AndAlso mml.CreditorClaim.Select(String.Format("_queue='{0}' AND claim_no='{1}' AND claim_id<>'{2}' AND claim_id=root_id AND include=true AND is_archive=false AND exclude_date IS NULL", FormMode,
               txtClaimNo.Text.Replace("'", "''"), cl.claim_id)).Length > 0 AndAlso
               Not Alert.OkCancel(Me,
                                  "В реестре уже существует требование с таким номером" & vbNewLine &
                                  "Продолжить создание?") _
                Then
                    DialogResult = System.Windows.Forms.DialogResult.None
                    Return Guid.Empty
                End If

            ElseIf Not cl.Isclaim_group_idNull AndAlso ExcludedContactIds.Count > 0 AndAlso CoOwnerIds.Count > 0 Then

                'редактируются содружники кредитора, сохраняются содружники

                qwerty = True

                ' Runs for an existing claim in a group when both the excluded-contact and
                ' co-owner lists have entries. Only co-owners present in both lists are reloaded
                ' from the database, prepared and saved.
                Dim claimCoOwnersCollection = CreditorClaimBO.GetByClaimGroupId(cl.claim_group_id, Nothing)

                For Each currentId As Guid In CoOwnerIds
                    If ExcludedContactIds.Contains(currentId) Then
                        'был старый содружник
                        Dim itemRow = claimCoOwnersCollection.CreditorClaim.FirstOrDefault(Function(row) row._contact_id = currentId)

                        Dim coOwnerDs = New CreditorRegistryDS
                        CreditorClaimBO.GetById(itemRow.claim_id, coOwnerDs, Nothing)
                        Dim ccr = coOwnerDs.CreditorClaim(0)
                        Dim oldCorowner = New CreditorRegistryDS
                        ' Copy of the co-owner row before any change, used as the original in
                        ' UpdateForCoOwners.
                        oldCorowner.CreditorClaim.ImportRow(ccr)

                        PrepareRegistry(ccr, currentId, coOwnerDs)
                        SaveClaimRow(ccr, sendStatistic, reas, False)
                        ' In archive mode the co-owner row moves to the new group and keeps the
                        ' old group as prev_group_id.
                        If _changeMark.ЯвляетсяАрхивной Then
                            ccr.claim_group_id = mrGuid
                            ccr.prev_group_id = cl.claim_group_id
                        End If
                        CreditorClaimBO.UpdateForCoOwners(ccr, oldCorowner.CreditorClaim(0), _changeMark.ЯвляетсяАрхивной,
                            coOwnerDs, Nothing, True)

                    End If
                Next

            ElseIf Not (cl.root_id = cl.claim_id) AndAlso txtClaimNo.Text <> String.Empty Then
                'кредитор не имеет содружников
                mml = New CreditorRegistryDS()
                ' For an archive record the entered number is compared with the number on its root
                ' record; a root record without a number is not checked.
                CreditorClaimBO.GetById(cl.root_id, mml, Nothing)
                If Not mml.CreditorClaim(0).Isclaim_noNull Then
                    If Not mml.CreditorClaim(0).claim_no.ToString = txtClaimNo.Text AndAlso
                   Not Alert.OkCancel(Me,
                                      "Номер требования архивной записи не совпадает с " _
                                      & "номером требования итоговой записи." & vbNewLine & "Продолжить создание?") _
                    Then
                        DialogResult = System.Windows.Forms.DialogResult.None
                        Return Guid.Empty
                    End If
                End If
            End If

#End Region

            'номер записи
            ' не проверять номер записи для архивных записей
            If cl.Isclaim_group_idNull AndAlso txtNumberLine.Text.Length > 0 AndAlso
           CreditorClaimBO.IsNumberLineExist(ClaimId2, Guid.Empty, FormMode, Part, cl.claim_id,
                                             txtNumberLine.Text) AndAlso
           Not Alert.OkCancel(Me, ("В реестре уже существует требование с таким номером записи" & vbNewLine &
            "Продолжить создание?")) Then
                ' Reached only for a claim without a group and with a record number that already
                ' exists in the same queue and part.
                DialogResult = System.Windows.Forms.DialogResult.None
                Return Guid.Empty
            End If

            ' Runs only when the entered date is valid. It must not be earlier than the previous
            ' archive record or later than the next record, and both messages can appear together
            ' in one prompt.
            If ValidationContext.DateIsValid(mtbDateIn, False) Then
                Dim msg As String = String.Empty
                Dim nextDate As Date
                Dim prevDate As Date
                prevDate = CreditorClaimBO.GetPrevDate(cl, _changeMark.ЯвляетсяАрхивной)
                nextDate = CreditorClaimBO.GetNextDate(cl)
                If prevDate > CDate(mtbDateIn.Text) Then
                    msg = msg & "Дата внесения меньше, чем дата внесения предыдущей архивной записи" & vbNewLine
                End If
                If nextDate < CDate(mtbDateIn.Text) Then
                    msg = msg & "Дата внесения больше, чем дата внесения следующей записи" & vbNewLine
                End If
                If msg.Length > 0 AndAlso Not Alert.OkCancel(Me, msg & "Продолжить создание?") Then
                    DialogResult = System.Windows.Forms.DialogResult.None
                    Return Guid.Empty
                End If
            End If

#Region "Сохраняем данные"

            ' From here on nothing asks the user, so the rows are changed and written.
            Call PrepareRegistry(cl, gp, _creditorRegistryData)
            SaveClaimRow(cl, sendStatistic, reas, False)

            'производим расчет и сохраняем процентные доли в owner

            If claimCoOwners Then
                'кредитор имеет содружников

                claimGroupId = cl.claim_group_id
                ' allrows holds the contact's other claims in the whole registry, and percow the
                ' co-owners not in the excluded list.
                Dim allrows = AllClaimsRegistry.CreditorClaim.Where(Function(row) row._contact_id = cl._contact_id AndAlso row.claim_id <> cl.claim_id).ToList()
                Dim percow As List(Of Guid) = CoOwnerIds.Where(AddressOf IsNotExcluded).ToList

                If allrows.Count > 0 Then
                    'расчет и сохранение процентных долей, однако кредитор для содружников может уже существовать
                    Dim coOwner As New CreditorRegistryDS
                    ' Existing co-owner percentage records of the group are re-pointed. The first
                    ' one moves to this claim's registry if it belonged to one of the contact's
                    ' other claims, and in archive mode it also joins the new group.
                    CreditorClaimBO.GetListByClaimRefID(claimGroupId, coOwner, Nothing)
                    If (coOwner.CreditorClaim.Count > 0) Then
                        Dim cfirstRow As CreditorRegistryDS.CreditorClaimRow = coOwner.CreditorClaim(0)
                        If allrows.Select(Function(r) r.registry_id).Contains(cfirstRow.registry_id) Then
                            CreditorClaimBO.SetNewRegistryIdForPercentCoOwner(FormMode, cfirstRow.claim_id, cl.registry_id)
                        End If
                        If _changeMark.ЯвляетсяАрхивной Then
                            CreditorClaimBO.SetNewGroupIdForPercent(FormMode, cfirstRow.claim_id, mrGuid)
                        End If
                    End If

                End If

                ' In archive mode the claim joins the new group and, when co-owners were involved,
                ' keeps the old group as prev_group_id. Each remaining co-owner gets a new claim
                ' in the new group. Each of the contact's other claims is cloned with the change
                ' date and note, marked as archive and saved against its unchanged copy.
                If _changeMark.ЯвляетсяАрхивной Then
                    If IsCoOwnerEdit AndAlso Not cl.Isclaim_group_idNull Then

                        cl.prev_group_id = claimGroupId
                        cl.claim_group_id = mrGuid
                    End If
                    If qwerty OrElse allrows.Count > 0 OrElse percow.Count > 0 Then
                        cl.prev_group_id = claimGroupId
                    End If
                    cl.claim_group_id = mrGuid


                    For Each cell As Guid In percow
                        AddCreditorClaim(cell, True, mrGuid, cl.prev_group_id)
                    Next

                    Dim cloneItem As CreditorRegistryDS
                    Dim coOwnerRow As CreditorRegistryDS.CreditorClaimRow
                    For Each coOwnerRow In allrows
                        cloneItem = New CreditorRegistryDS
                        cloneItem.CreditorClaim.ImportRow(coOwnerRow)
                        Dim cloneRow = cloneItem.CreditorClaim(0)
                        Dim originalItem = New CreditorRegistryDS
                        originalItem.CreditorClaim.ImportRow(coOwnerRow)
                        PrepareRegistry(cloneRow, coOwnerRow._contact_id, cloneItem)
                        If Not String.IsNullOrEmpty(_changeMark.ДатаВнесенияИзменений) Then
                            DBCommon.SetDbValue(cloneRow, "save_changed_date", _changeMark.ДатаВнесенияИзменений, DBCommon.DBTypeEnum.DateTime)
                        End If
                        DBCommon.SetDbValue(cloneRow, "note", _changeMark.ОтметкаОбИзмененииТребования, DBCommon.DBTypeEnum.String)
                        cloneRow.is_archive = True
                        CreditorClaimBO.UpdateForCoOwners(cloneRow, originalItem.CreditorClaim(0), False, cloneItem, Nothing, True)
                    Next

                Else
                    ' Without archiving, each remaining co-owner gets a claim with no group, and
                    ' the contact's other claims are removed.
                    For Each currentId As Guid In percow
                        AddCreditorClaim(currentId, False, Guid.Empty, Guid.Empty)
                    Next
                    If allrows.Count > 0 Then
                        For Each coOwnerRow As CreditorRegistryDS.CreditorClaimRow In allrows
                            RemoveCreditorClaim(coOwnerRow)
                        Next
                    End If
                End If

            End If

            ' With no co-owners listed and no co-owner edit, the group id is cleared on the claim
            ' row before it is written.
            If Not IsCoOwnerEdit AndAlso lstCoOwners.Items.Count = 0 Then
                'нет содружников, удаляем claim_group_id 
                _creditorRegistryData.CreditorClaim(0)("claim_group_id") = DBNull.Value
            End If

            ' A new or requested claim is inserted and its changes accepted. Statistics are sent,
            ' plus the pawn tab for form mode 50, and root_id is set to the claim itself when
            ' empty. The row is also copied into OriginalRegistry if that is empty, so the next
            ' save has an original to compare against.
            If IsNew OrElse IsSaveRequested Then
                CreditorClaimBO.Create(_creditorRegistryData, "", Nothing)

                _creditorRegistryData.AcceptChanges()

                Dim appController = CType(AMABaseController.Instance, MainController)
                appController.DoSendStatisticToDatamart(DMStatisticSections.CreditorClaims, Nothing)
                If FormMode = 50 Then
                    appController.DoSendStatisticToDatamart(DMStatisticSections.CreditorClaimPawnTab, Nothing)
                End If

                ClaimId = cl.claim_id
                If cl.Isroot_idNull Then
                    cl.root_id = cl.claim_id
                End If

                If OriginalRegistry.CreditorClaim.Any = False Then _
                    OriginalRegistry.CreditorClaim.ImportRow(GetClaimRow)

                If OriginalRegistry.CreditorRegistry.Count > 0 AndAlso IsCoOwnerEdit = False Then
                    CreditorRegistryBO.Update(_creditorRegistryData.CreditorRegistry(0), OriginalRegistry.CreditorRegistry(0), False, _creditorRegistryData)
                End If
            ElseIf claimCoOwners Then
                ' For a grouped claim, after the update each group registry row without a creditor
                ' number gets the next creditor number and record line for this queue and part,
                ' plus the entered inclusion date. tempDs keeps its state before those changes.
                CreditorClaimBO.UpdateForCoOwners(cl, OriginalRegistry.CreditorClaim(0),
                    _changeMark.ЯвляетсяАрхивной, _creditorRegistryData, Nothing, True)

                If OriginalRegistry.CreditorRegistry.Count > 0 AndAlso Not IsCoOwnerEdit Then

                    'сохранение номера или записи
                    If Not cl.Isclaim_group_idNull Then
                        Dim coowners = CreditorClaimBO.GetByClaimGroupId(cl.claim_group_id, Nothing).CreditorClaim.Select(Function(row) row.registry_id).ToList()
                        For Each currentId As Guid In coowners
                            Dim creditorDs = New CreditorRegistryDS
                            CreditorRegistryBO.GetById(currentId, creditorDs, Nothing)
                            Dim tempDs = New CreditorRegistryDS
                            tempDs.CreditorRegistry.ImportRow(creditorDs.CreditorRegistry(0))
                            Dim rw = creditorDs.CreditorRegistry(0)

                            If rw.Iscreditor_noNull Then

                                rw.creditor_no = CreditorRegistryBO.GetNextCreditorNumberByQueue(ClaimId2, FormMode, Nothing)
                                rw.number_line = CreditorRegistryBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing)

                                DBCommon.SetDbValue(rw, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.DateTime)

                                CreditorRegistryBO.Update(rw, tempDs.CreditorRegistry(0), False, creditorDs)

                            End If
                        Next
                    End If
                End If

            Else
                'кредитор одиночка
                claimIdForNewItem = CreditorClaimBO.Update(cl, OriginalRegistry.CreditorClaim(0),
                    _changeMark.ЯвляетсяАрхивной, _creditorRegistryData, Nothing, True)

                ' The single-creditor Update may return a different claim id, which
                ' RefreshEfrsbDemands then uses to copy the demands.
                If OriginalRegistry.CreditorRegistry.Count > 0 AndAlso IsCoOwnerEdit = False Then
                    CreditorRegistryBO.Update(_creditorRegistryData.CreditorRegistry(0), OriginalRegistry.CreditorRegistry(0), False, _creditorRegistryData)
                End If
            End If

            If _creditorRegistryData.CreditorRegistry.Count > 0 Then

                ' The moved status of the creditor row is written on every completed save that has
                ' a creditor row.
                CreditorRegistryBO.SetCreditorStatusMoved(_creditorRegistryData.CreditorRegistry(0).registry_id,
                                                          _creditorRegistryData.CreditorRegistry(0).is_moved, Nothing)
            End If

            ' The creation log is written only when logging is on and MaxDebtors is zero.
            If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                Call LogClaimCreation(cl)
            End If

            IsRestarting = True

            ' When no id was returned, the current claim id is used, so a completed save never
            ' returns Guid.Empty.
            If claimIdForNewItem = Guid.Empty Then
                claimIdForNewItem = GetClaimRow.claim_id
            End If

            ' Clears the archive mark so that a later save from this form is not treated as an
            ' archive change.
            Call ResetArchiveFlag()

#End Region

            Return claimIdForNewItem
        End Function

        ''' <summary>
        ''' Does nothing when no change mark exists.
        ''' </summary>
        Private Sub ResetArchiveFlag()
            If _changeMark IsNot Nothing Then
                _changeMark.ЯвляетсяАрхивной = False
            End If
        End Sub

#End Region

    End Class
End Namespace
