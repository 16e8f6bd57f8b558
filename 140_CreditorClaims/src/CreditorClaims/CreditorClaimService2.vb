' Opens the creditor-claim dialogs and prepares the claim rows of a CreditorRegistryDS for
' display. PickClaimFromQueue lets the user choose a queue and part, then passes them to
' EditClaim. ShowClaimEditor and TryShowClaimEditor open an existing claim by its id. LoadClaims
' fills the dataset, calls CalculatePaidSums to derive payment totals and percentages from claim
' history, and then gives each row a queue label. ApplyEfrsbMarkers is called on its own: it adds
' two text columns and marks the claims that have a matching EFRSB message.
Imports System.Windows
Imports AMA.Analytics.ServiceClient
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.MonitoringProcedures.CreditorClaim
Imports GARTARO.MonitoringProcedures.CreditorClaim.Models
Imports OBVEVO.Common
Imports OBVEVO.Data.DataProviders

Namespace CreditorClaims
Public Class CreditorClaimService2

    'ответ на заявление _has_answer_about_receiving
    Public Const ReceivingColumnName As String = "about_receiving"

    'Уведомление о включении в РТК _has_answer_about_inclusion
    Public Const InclusionColumnName As String = "about_inclusion"

    Private Const answerIsPublishedState As Byte = 1
    ''' <summary>
    ''' ApplyEfrsbMarkers writes this text into the receiving or inclusion column. A cell with no
    ''' matching message keeps the column's default value.
    ''' </summary>
    Private Const publishedText As String = "опубликовано"
    Private Shared ReadOnly g_log As log4net.ILog = OptimizationLog.Log


    ''' <summary>
    ''' This method opens two dialogs in a row. If the queue selection is cancelled, it returns
    ''' Nothing and the claim form is never shown. Otherwise the chosen queue and part go to
    ''' EditClaim together with every other argument, unchanged.
    ''' </summary>
    Public Shared Function PickClaimFromQueue(managerProcInfo As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow, Optional hasCurrentQueueOption As Boolean = False,
                                    Optional contactId As Guid = Nothing, Optional queueId As Guid = Nothing, Optional RecordGroupTitle As String = "",
                                    Optional CreditorRequirementSum As String = "", Optional CreditorTypeName As String = "", Optional allowMoveRollBack As Boolean = False,
                                    Optional cred_emp_name As String = "", Optional cred_ref_num As String = "", Optional cred_date As String = "",
                                    Optional responseController As CreditorClaimForm.SettingFlagsBuilder = Nothing,
                                    Optional owner As Windows.Forms.IWin32Window = Nothing) As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
        Using frmGoods As New ClaimQueueSelectionForm(hasCurrentQueueOption)
            If frmGoods.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                Return EditClaim(managerProcInfo, frmGoods.GetSelectedQueue, frmGoods.GetSelectedPart,
                                        contactId, queueId, RecordGroupTitle, CreditorRequirementSum,
                                        CreditorTypeName,
                                        allowMoveRollBack, cred_emp_name, cred_ref_num,
                                        cred_date, responseController, owner)
            End If
        End Using
        Return Nothing
    End Function

    Public Shared Function EditClaim(managerProcInfo As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow, Queue As Byte, QueuePart As Byte,
                                    Optional contactId As Guid = Nothing, Optional queueId As Guid = Nothing, Optional RecordGroupTitle As String = "",
                                    Optional CreditorRequirementSum As String = "", Optional CreditorTypeName As String = "", Optional allowMoveRollBack As Boolean = False,
                                    Optional cred_emp_name As String = "", Optional cred_ref_num As String = "", Optional cred_date As String = "",
                                    Optional responseController As CreditorClaimForm.SettingFlagsBuilder = Nothing,
                                    Optional owner As Windows.Forms.IWin32Window = Nothing) As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
        ' Besides the part number, the form gets a flag that is True only when QueuePart is 3. One
        ' text argument is always passed as an empty string.
        Using frmGoods As New CreditorClaimForm(managerProcInfo.manproc_id, Queue,
                                      QueuePart, QueuePart = 3,
                                      contactId, queueId, allowMoveRollBack,
                                      cred_ref_num, cred_emp_name, RecordGroupTitle, CreditorRequirementSum, CreditorTypeName, "", cred_date)
            ' Session is set only when a controller is given, and it is set before ShowDialog, so
            ' the form has it when it opens.
            If responseController IsNot Nothing Then
                frmGoods.Session = responseController
            End If
            ' The form returns its claim row only on OK. Any other result returns Nothing.
            If frmGoods.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                Return frmGoods.GetClaimRow
            End If
        End Using
        Return Nothing
    End Function

    Public Shared Function ShowClaimEditor(managerProcInfo As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow, claimId As Guid,
                               Optional responseController As CreditorClaimForm.SettingFlagsBuilder = Nothing,
                               Optional owner As Windows.Forms.IWin32Window = Nothing) As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow

        ' The form opens an existing claim by claimId. The three flags are False and the extra id
        ' is Guid.Empty.
        Using formGoods As New CreditorClaimForm(claimId, managerProcInfo.manproc_id, False, False, False, Guid.Empty)
            If responseController IsNot Nothing Then
                formGoods.Session = responseController
            End If
            If formGoods.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                Return formGoods.GetClaimRow
            End If
        End Using
        Return Nothing
    End Function

    Public Shared Function TryShowClaimEditor(item As TabItemInfo,
                                                                 Optional responseController As CreditorClaimForm.SettingFlagsBuilder = Nothing,
                                                                 Optional owner As Windows.Forms.IWin32Window = Nothing) As Boolean

        Using formGoods As New CreditorClaimForm(item.Claim.ClaimId, item.ManagerProcedure.ManProcId, False, False, False, Guid.Empty)
            If responseController IsNot Nothing Then
                formGoods.Session = responseController
            End If
            ' The dialog result is ignored. The caller gets only IsRestarting, whether the form
            ' was closed with OK or not.
            formGoods.ShowDialog(owner)
            Return formGoods.IsRestarting
        End Using
    End Function


    ''' <summary>
    ''' Fills pCredReg with claims and then adds paid sums, bank details and queue labels. These
    ''' extra steps run in order after the load, because each one works on the rows that are already
    ''' loaded.
    ''' </summary>
    Public Shared Sub LoadClaims(ManProcId As Guid, pCredReg As OBVEVO.Data.CreditorRegistryDS, Queue As Byte, QueuePart As Byte, Optional b_WithoutEFRSB As Boolean = False,
                               Optional ByVal p_oFilterParam As OBVEVO.Data.BaseFilterParams = Nothing)
        g_log.WarnFormat("CreditorClaimController.GetList2({0},{1},....)", ManProcId, Queue)
        ' A filtered list is loaded only when both Queue and QueuePart are non-zero. If either one
        ' is 0, all registry claims are loaded, and b_WithoutEFRSB is not used.
        If Queue <> 0 AndAlso QueuePart <> 0 Then
            CreditorClaimBO.GetList(ManProcId, Queue, QueuePart, pCredReg, b_WithoutEFRSB, p_oFilterParam)
        Else
            CreditorClaimBO.GetAllRegistryClaims(ManProcId, pCredReg, p_oFilterParam)
        End If
        ' DateTime.MaxValue makes the date filter in CalculatePaidSums accept every payment date.
        CalculatePaidSums(pCredReg, ManProcId, DateTime.MaxValue)
        CreditorClaimBO.SetBankDetails(pCredReg)
        ' The debtor's builder flag is looked up once, and only when there are rows to label. The
        ' code expects the procedure lookup to return at least one row.
        If pCredReg.CreditorClaim.Count > 0 Then
            Dim isbuildertype As Boolean = DeptorBO.IsBuilder(ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure(0).deptor_id, Nothing)
            For Each row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow In pCredReg.CreditorClaim
                row._queueString = OBVEVO.Common.StringUtils.CreditorQueueName2(row._queue, row._part, isbuildertype, OBVEVO.Domain.Declension.Padezh.Nominative)
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each claim row, this sums the root history payments dated on or before paidUntil and
    ''' derives the rest and percentage fields. Loading the history and the outcomes happens outside
    ''' the Try, so errors there are not wrapped.
    ''' </summary>
    Public Shared Sub CalculatePaidSums(pCreditorRegistryDS As OBVEVO.Data.CreditorRegistryDS, ManProcId As Guid, paidUntil As DateTime)

        If pCreditorRegistryDS.CreditorClaim.Any() Then
            Dim history As New OBVEVO.Data.CreditorRegistryDS()
            OBVEVO.Data.BO.CreditorClaimHistoryBO.GetList(ManProcId, history, Nothing)
            Dim filterList = New List(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow)
            Dim outcome_dic = OBVEVO.Data.BO.AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(ManProcId)
            For Each row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow In history.CreditorClaimHistory
                ' Only root entries (hist_id = root_id) that have a sum_paid count. The comparison
                ' uses dates only, so a payment made at any time on the paidUntil day is included.
                If row.hist_id = row.root_id AndAlso Not row.Issum_paidNull AndAlso row.date_paid.Date <= paidUntil.Date Then
                    ' A payment counts as confirmed when it has no outcome_id, or when its outcome
                    ' is missing from the dictionary. Only an outcome found in the dictionary can
                    ' mark it unconfirmed.
                    If row.Isoutcome_idNull Then
                        row._outcome_is_confirmed = True
                    Else
                        If outcome_dic.ContainsKey(row.outcome_id) Then
                            row._outcome_is_confirmed = outcome_dic(row.outcome_id)
                        Else
                            row._outcome_is_confirmed = True
                        End If
                    End If
                    filterList.Add(row)
                End If
            Next
            Try
                For Each row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow In pCreditorRegistryDS.CreditorClaim
                    ' A payment matches a claim by claim_id. It can also match by group id when
                    ' both sides have one and the history entry has no next_id.
                    Dim nuzno_uchest_viplati = filterList.Where(Function(x) x.claim_id = row.claim_id OrElse
                        (Not row.Isclaim_group_idNull AndAlso Not x.Is_claim_group_idNull AndAlso
                        x._claim_group_id = row.claim_group_id AndAlso x.Isnext_idNull))
                    For Each viplata In nuzno_uchest_viplati
                        ' These totals are added to whatever values the row already holds.
                        row._sum_paid += viplata.sum_paid
                        If viplata._outcome_is_confirmed Then
                            row._confirmed_sum_paid += viplata.sum_paid
                        End If
                    Next
                    ' For a row with status 1 and confirmed payments, claim_sum is replaced by the
                    ' confirmed total. This makes the confirmed rest 0 and, further down, sets the
                    ' confirmed percentage to 100.
                    If Not row.IsstatusNull AndAlso row.status = 1 _
                            AndAlso row._confirmed_sum_paid > 0 Then
                        row.claim_sum = row._confirmed_sum_paid
                    End If
                    row._sum_rest = row.claim_sum - row._sum_paid
                    row._confirmed_sum_rest = row.claim_sum - row._confirmed_sum_paid
                    ' A zero claim_sum is divided as 1. Example: claim_sum 200 with 50 paid gives
                    ' 25 percent paid and 75 percent rest. Claim_sum 0 with 30 paid gives 3000
                    ' percent paid and -2900 percent rest.
                    Dim denominator = If(row.claim_sum = 0, 1D, row.claim_sum)
                    row._paid_percent = Math.Round((row._sum_paid / denominator) * 100, 2)
                    row._rest_percent = 100 - row._paid_percent

                    If Not row.IsstatusNull AndAlso row.status = 1 _
                            AndAlso row._confirmed_sum_paid > 0 Then

                        row._confirmed_paid_percent = 100
                    Else
                        row._confirmed_paid_percent = Math.Round((row._confirmed_sum_paid / denominator) * 100, 2)
                    End If
                    row._confirmed_rest_percent = 100 - row._confirmed_paid_percent
                Next
            Catch ex As Exception
                ' A failure while computing any row is re-thrown as a BOException that wraps the
                ' original exception. Rows updated before the failure keep their new values.
                Throw New OBVEVO.Data.BOException("Произошла ошибка при рассчёте суммы погашения у требований по процедуре", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' This adds the column only when the CreditorClaim table has none with that name. An existing
    ''' column is left as it is, even if its type differs from colType.
    ''' </summary>
    Private Shared Sub EnsureColExists(crDs As OBVEVO.Data.CreditorRegistryDS, colName As String, colType As Type)
        Dim col = crDs.CreditorClaim.Columns(colName)
        If col Is Nothing Then
            col = New System.Data.DataColumn(colName, colType)
            crDs.CreditorClaim.Columns.Add(col)
        End If
    End Sub

    Public Shared Sub ApplyEfrsbMarkers(crDs As OBVEVO.Data.CreditorRegistryDS, manProcId As Guid)

        ' The columns are added before the empty-table check, so both exist even when there are no
        ' claims or no messages.
        EnsureColExists(crDs, ReceivingColumnName, GetType(String))
        EnsureColExists(crDs, InclusionColumnName, GetType(String))

        If Not crDs.CreditorClaim.Any() Then Return

        ' These are the message types requested from the demand store. Type 25 fills the receiving
        ' column, and any other returned type fills the inclusion column.
        Dim typesLst = New Short() {
                25,
                26
            }
        Dim efrsbMsgDs = GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.SelectRowByManProcIdAndMessageTypeFromDB(manProcId, typesLst, OBVEVO.Data.DB.g_Connection, Nothing, Nothing)
        If Not efrsbMsgDs.EfrsbDemand.Any() Then Return

        For Each row In efrsbMsgDs.EfrsbDemand
            ' Messages without an item id, a non-empty number or a real date are skipped and mark
            ' nothing.
            If row.Isitem_idNull() OrElse row.Ismessage_numberNull() OrElse row.Ismessage_dateNull() OrElse String.IsNullOrEmpty(row.message_number) OrElse row.message_date = DateTime.MinValue Then
                Continue For
            End If

            ' item_id is looked up as a claim_id. Messages for claims that are not in this dataset
            ' are ignored.
            Dim creClaimRow = crDs.CreditorClaim.FindByclaim_id(row.item_id)
            If creClaimRow Is Nothing Then
                Continue For
            End If

            If row.message_type = 25 Then
                creClaimRow(ReceivingColumnName) = publishedText
            Else
                creClaimRow(InclusionColumnName) = publishedText
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True only for queue values 1, 2, 3 and 10. Any other value, for example 4 or 0,
    ''' gives False.
    ''' </summary>
    Public Shared Function IsActiveStatus(ByVal queue As Byte) As Boolean
        Return queue = 1 OrElse
               queue = 2 OrElse
               queue = 3 OrElse
               queue = 10
    End Function
End Class
End Namespace
