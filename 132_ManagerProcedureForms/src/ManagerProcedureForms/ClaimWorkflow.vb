' Opens the claim editor dialogs for a manager procedure and returns the edited claim row. It also
' loads a procedure's claims into a registry dataset and fills in derived values. Loading fetches
' either all claims or one queue and part. ApplyPaymentSums then adds payment totals, remaining
' sums and percentages taken from root history entries, and each row gets a queue display name.
' MarkEfrsbDemandStatus adds two string columns if they are absent and writes a fixed mark on
' claims that have a matching sent demand. The other shared helpers read a nullable flag column
' and copy review fields into a ClaimReviewInfo.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Registry

Imports GARTARO.MonitoringProcedures.CreditorClaim.Models

Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.EFRSB.DB.Datasets

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Holds only shared members. The constants and Log declared below the methods are the ones
    ''' those methods use.
    ''' </summary>
    Public Class ClaimWorkflow
        ''' <summary>
        ''' Новое требование.
        ''' </summary>
        ''' <param name="procedureRow">Процедура.</param>
        ''' <param name="fromSpouse">Требование от супруга</param>
        Public Shared Function SelectCreditorClaim(procedureRow As ManagerProcedureDS.ManagerProcedureRow, Optional fromSpouse As Boolean = False,
                                 Optional bizRegId As Guid = Nothing, Optional sourceId As Guid = Nothing, Optional duNumber As String = "", Optional duDate As String = "", Optional extraText As String = "",
                                 Optional flag As Boolean = False, Optional claimKey As String = "", Optional rowKey As String = "", Optional claimName As String = "",
                                 Optional options As CreditorClaimForm.SettingFlagsBuilder = Nothing, Optional owner As IWin32Window = Nothing) As CreditorRegistryDS.CreditorClaimRow
            ' The queue dialog only picks the queue and part. The claim itself is edited by
            ' EditCreditorClaim, with every other argument passed through unchanged. The queue
            ' form is disposed only after EditCreditorClaim returns, because the return sits
            ' inside the Using block.
            Using queueForm As New ClaimQueueForm(fromSpouse)
                If queueForm.ShowDialog(owner) = DialogResult.OK Then
                    Return EditCreditorClaim(procedureRow, queueForm.GetSelectedQueue, queueForm.GetSelectedPart,
                             bizRegId, sourceId, duNumber, duDate,
                             extraText, flag, claimKey, rowKey, claimName,
                             options, owner)
                End If
            End Using

            ' Nothing means the queue dialog closed with a result other than OK, so callers must
            ' check for it.
            Return Nothing
        End Function
        ''' <summary>
        ''' Новое требование. Обычный режим.
        ''' </summary>
        ''' <param name="procedureRow">Процедура.</param>
        ''' <param name="queue">Очередь требования.</param>
        ''' <param name="part">Часть требования (для юр. лиц).</param>
        Public Shared Function EditCreditorClaim(procedureRow As ManagerProcedureDS.ManagerProcedureRow, queue As Byte, part As Byte,
                                 Optional bizRegId As Guid = Nothing, Optional sourceId As Guid = Nothing, Optional duNumber As String = "", Optional duDate As String = "", Optional extraText As String = "",
                                 Optional flag As Boolean = False, Optional claimKey As String = "", Optional rowKey As String = "", Optional claimName As String = "",
                                 Optional options As CreditorClaimForm.SettingFlagsBuilder = Nothing,
                                 Optional owner As IWin32Window = Nothing) As CreditorRegistryDS.CreditorClaimRow

            ' The fourth argument is True only when part equals 3: queue 2 with part 3 gives True,
            ' and part 1 gives False. An empty string is always passed in the slot between
            ' extraText and claimName.
            Using editorForm As New CreditorClaimForm(procedureRow.manproc_id, queue, part, part = 3, bizRegId, sourceId, flag, rowKey, claimKey, duNumber, duDate, extraText, "", claimName)
                ' When no options are given, the form keeps its own Session.
                If options IsNot Nothing Then editorForm.Session = options
                If editorForm.ShowDialog(owner) = DialogResult.OK Then

                    ' Only an OK result yields a row, and the row is read before the Using block
                    ' disposes the form.
                    Return editorForm.GetClaimRow

                End If
            End Using

            Return Nothing

        End Function
        ''' <summary>
        ''' Edits an existing claim, found by its id rather than by queue and part, and returns its
        ''' row on OK or Nothing otherwise. As in EditCreditorClaim, options replace the form's
        ''' Session only when given.
        ''' </summary>
        Public Shared Function OpenClaimEditor(procedureRow As ManagerProcedureDS.ManagerProcedureRow, claimId As Guid, Optional options As CreditorClaimForm.SettingFlagsBuilder = Nothing, Optional owner As IWin32Window = Nothing) As CreditorRegistryDS.CreditorClaimRow
            Using editorForm As New CreditorClaimForm(claimId, procedureRow.manproc_id, False, False, False, Nothing)
                If options IsNot Nothing Then editorForm.Session = options
                If editorForm.ShowDialog(owner) = DialogResult.OK Then Return editorForm.GetClaimRow
            End Using
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds the same form as OpenClaimEditor, but takes the claim and procedure ids from the
        ''' tab info and returns the form's IsRestarting flag instead of a row.
        ''' </summary>
        Public Shared Function EditClaimFromTab(tabInfo As TabItemInfo, Optional ByVal options As CreditorClaimForm.SettingFlagsBuilder = Nothing, Optional ByVal owner As IWin32Window = Nothing) As Boolean
            Using editorForm As New CreditorClaimForm(tabInfo.Claim.ClaimId, tabInfo.ManagerProcedure.ManProcId, False, False, False, Nothing)
                If options IsNot Nothing Then editorForm.Session = options
                ' The dialog result is ignored. IsRestarting is returned whether the user confirmed or
                ' cancelled.
                editorForm.ShowDialog(owner)
                Return editorForm.IsRestarting
            End Using

        End Function
        ''' <summary>
        ''' Fills credReg with the procedure's claims and their derived values. A queue or part of
        ''' zero loads the whole registry, so queue 0 with part 2 still loads all claims. Otherwise
        ''' only that queue and part are loaded, and isOnline is passed on. filterParams goes to
        ''' both loaders.
        ''' </summary>
        Public Shared Sub LoadCreditorClaims(ByVal procId As System.Guid, ByVal credReg As CreditorRegistryDS, ByVal queue As Byte, ByVal part As Byte, Optional ByVal isOnline As Boolean = False, Optional ByVal filterParams As BaseFilterParams = Nothing)
            Log.WarnFormat("CreditorClaimController.GetList2({0},{1},....)", procId, queue)

            If queue = 0 OrElse part = 0 Then
                CreditorClaimBO.GetAllRegistryClaims(procId, credReg, filterParams)
            Else
                CreditorClaimBO.GetList(procId, queue, part, credReg, isOnline, filterParams)
            End If

            ' заполнить суммы погашения обязательств
            ApplyPaymentSums(credReg, procId, DateTime.MaxValue)

            CreditorClaimBO.SetBankDetails(credReg)

            ' The procedure and debtor lookups are skipped when no claims were loaded. When there
            ' are claims, the debtor of the first procedure row decides the isBuilder flag used
            ' for every queue name.
            If credReg.CreditorClaim.Count > 0 Then
                Dim procedures = ManagerProcedureBO.GetByManProcId(procId)
                Dim isBuilder As Boolean = DeptorBO.IsBuilder(procedures.ManagerProcedure(0).deptor_id, Nothing)

                For Each cred As CreditorRegistryDS.CreditorClaimRow In credReg.CreditorClaim
                    ' Each queue name is built in the nominative case from the row's queue and
                    ' part.
                    cred._queueString = StringUtils.CreditorQueueName2(cred._queue, cred._part, isBuilder, Padezh.Nominative)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Рассчёт суммы погашения обязательств у требований
        ''' </summary>
        Public Shared Sub ApplyPaymentSums(ByVal creditors As CreditorRegistryDS, ByVal procId As Guid, ByVal historyDate As Date)
            ' Nothing is read or changed when creditors has no claim rows. History is loaded once
            ' for the whole procedure, so every claim is matched against the same filtered list.
            If creditors.CreditorClaim.Any Then
                Dim hist As New CreditorRegistryDS
                CreditorClaimHistoryBO.GetList(procId, hist, Nothing)
                Dim claimHistory As New List(Of CreditorRegistryDS.CreditorClaimHistoryRow)
                ' Maps outcome ids to a confirmation flag. An outcome id missing from this map
                ' counts as confirmed.
                Dim dictOutcomeIsConfirmed = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(procId)
                For Each ccRow As CreditorRegistryDS.CreditorClaimHistoryRow In hist.CreditorClaimHistory
                    ' Only root entries (hist_id equal to root_id) with a paid sum and a paid date
                    ' on or before historyDate are counted. Times of day are dropped, so the
                    ' DateTime.MaxValue passed by LoadCreditorClaims admits every payment.
                    If ccRow.hist_id = ccRow.root_id AndAlso Not ccRow.Issum_paidNull() Then
                        If ccRow.date_paid.Date <= historyDate.Date Then
                            ' An entry without an outcome is always treated as confirmed.
                            If ccRow.Isoutcome_idNull Then
                                'будем суммировать сумму договоров(из истории)
                                ccRow._outcome_is_confirmed = True
                            Else
                                If dictOutcomeIsConfirmed.ContainsKey(ccRow.outcome_id) Then
                                    ccRow._outcome_is_confirmed = dictOutcomeIsConfirmed(ccRow.outcome_id)
                                Else
                                    ccRow._outcome_is_confirmed = True
                                End If
                            End If
                            claimHistory.Add(ccRow)
                        End If
                    End If
                Next

                Try
                    For Each auditRow As CreditorRegistryDS.CreditorClaimRow In creditors.CreditorClaim
                        ' A history entry counts for a claim when it has the same claim_id, or
                        ' when both share a claim group and the entry has no next_id. One entry
                        ' can therefore be added to several claims of the same group.
                        For Each histRow In claimHistory.Where(Function(row) row.claim_id = auditRow.claim_id OrElse (Not auditRow.Isclaim_group_idNull AndAlso Not row.Is_claim_group_idNull AndAlso row._claim_group_id = auditRow.claim_group_id AndAlso row.Isnext_idNull))
                            ' Payments are added to whatever _sum_paid and _confirmed_sum_paid
                            ' already hold, so a second call on the same rows adds them again.
                            auditRow._sum_paid = auditRow._sum_paid + histRow.sum_paid
                            If histRow._outcome_is_confirmed Then
                                auditRow._confirmed_sum_paid = auditRow._confirmed_sum_paid + histRow.sum_paid
                            End If
                        Next
                        ' For a claim with status 1 and some confirmed payment, claim_sum is
                        ' overwritten by the confirmed total, which makes its confirmed rest 0.
                        ' For example, a confirmed 40 000 sets claim_sum to 40 000.
                        If Not auditRow.IsstatusNull AndAlso auditRow.status = 1 AndAlso auditRow._confirmed_sum_paid > 0 Then
                            auditRow.claim_sum = auditRow._confirmed_sum_paid
                        End If
                        ' Remainders go negative when payments exceed claim_sum.
                        auditRow._sum_rest = auditRow.claim_sum - auditRow._sum_paid
                        auditRow._confirmed_sum_rest = auditRow.claim_sum - auditRow._confirmed_sum_paid

                        'Тут иногда случается деление на ноль
                        'Мы не знаем почему claim_sum у требования иногда равняется 0
                        'Поэтому чтобы избежать ошибки деления на 0, мы делаем так
                        'Проверяем и если claim_sum равняется 0, то пользуем 1 иначе, пользуем значение claim_sum
                        Dim divisor = If(auditRow.claim_sum = 0, 1D, auditRow.claim_sum)
                        ' Percentages are rounded to two places: 250 paid of a claim_sum of 1 000
                        ' gives 25, with a rest of 75. A zero claim_sum divides by 1, so 250 paid
                        ' gives 25000.
                        auditRow._paid_percent = Math.Round((auditRow._sum_paid / divisor) * 100, 2)
                        auditRow._rest_percent = Convert.ToDouble(100 - auditRow._paid_percent)

                        If Not auditRow.IsstatusNull AndAlso auditRow.status = 1 AndAlso auditRow._confirmed_sum_paid > 0 Then
                            ' In the same status-1 case as above, the confirmed share is fixed at
                            ' 100 and the confirmed rest at 0.
                            auditRow._confirmed_paid_percent = 100
                        Else
                            auditRow._confirmed_paid_percent = Math.Round((auditRow._confirmed_sum_paid / divisor) * 100, 2)
                        End If
                        auditRow._confirmed_rest_percent = 100 - auditRow._confirmed_paid_percent
                    Next
                Catch ex As Exception
                    ' Any failure in the per-claim calculation is wrapped in BOException with the
                    ' original exception as inner. Rows processed before the failure keep their
                    ' new values.
                    Throw New BOException("Произошла ошибка при рассчёте суммы погашения у требований по процедуре", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Adds a column of the given type to the claim table only when no column of that name
        ''' exists. An existing column is kept whatever its type.
        ''' </summary>
        Private Shared Sub EnsureColumn(ByVal registry As CreditorRegistryDS, ByVal columnName As String, ByVal columnType As Type)
            Dim column = registry.CreditorClaim.Columns(columnName)
            If column Is Nothing Then
                column = New DataColumn(columnName, columnType)
                registry.CreditorClaim.Columns.Add(column)
            End If
        End Sub

        ''' <summary>
        ''' Makes sure both mark columns exist, even when the registry is empty. It then marks each
        ''' claim that has a sent demand of message type 25 or 26, loaded from the database for the
        ''' procedure.
        ''' </summary>
        Public Shared Sub MarkEfrsbDemandStatus(registry As CreditorRegistryDS, ByVal procId As Guid)
            EnsureColumn(registry, "about_receiving", GetType(String))
            EnsureColumn(registry, AboutInclusionColumn, GetType(String))
            If Not registry.CreditorClaim.Any Then Exit Sub
            Dim messageTypes As Short() = {25, 26}
            Dim demands = EfrsbDemandController.SelectRowByManProcIdAndMessageTypeFromDB(procId, messageTypes, DB.g_Connection, Nothing, Nothing)
            If Not demands.EfrsbDemand.Any Then Exit Sub
            For Each sent As EfrsbDemandDS.EfrsbDemandRow In demands.EfrsbDemand
                ' Demands that lack an item id, number or date, or that have an empty number or a
                ' default date, are ignored. So are demands whose item id matches no claim in the
                ' registry.
                If sent.Isitem_idNull OrElse sent.Ismessage_numberNull OrElse sent.Ismessage_dateNull OrElse String.IsNullOrEmpty(sent.message_number) OrElse sent.message_date = Nothing Then Continue For
                Dim claimRow = registry.CreditorClaim.FindByclaim_id(sent.item_id)
                If claimRow Is Nothing Then Continue For
                ' Type 25 writes the mark into about_receiving, and the other queried type, 26,
                ' writes it into about_inclusion. Claims without a matching demand keep whatever
                ' the column already holds.
                If sent.message_type = 25 Then
                    claimRow("about_receiving") = PublishedMark
                Else
                    claimRow(AboutInclusionColumn) = PublishedMark
                End If
            Next
        End Sub

        ''' <summary>
        ''' True only for type values 1, 2, 3 and 10, so a value of 4 gives False.
        ''' </summary>
        Public Shared Function IsSpecialProcedureType(procedureType As Byte) As Boolean
            Return procedureType = 1 OrElse procedureType = 2 OrElse procedureType = 3 OrElse procedureType = 10
        End Function

        Public Const AboutReceivingColumn = "about_receiving"
        Public Const AboutInclusionColumn = "about_inclusion"
        Public Const IsClaimStatementColumn = "is_claim_statement"
        Private Const PublishedMark = "опубликовано"
        Public Const UnconsideredClaimsTitle = "Нерассмотренные заявления"

        ' Значение, показывающее, что требование включено. 
        Private Const IncludedStatus As Byte = 1

        ''' <summary>
        ''' Logger shared by all methods. LoadCreditorClaims writes a warning on each call.
        ''' </summary>
        Private Shared ReadOnly Log As log4net.ILog = OptimizationLog.Log

        ''' <summary>
        ''' Показывает является ли данное требование заявлением о включении требований кредиторов в РТК.
        ''' </summary>
        ''' <param name="claimRow">Требование.</param>
        ''' <returns>True - данное требование является заявлением о включении. False - в противном случае.</returns>
        Public Shared Function GetClaimStatementFlag(claimRow As CreditorRegistryDS.CreditorClaimRow) As Boolean
            Dim rs As Boolean = False
            Dim eq = IsClaimStatementColumn
            ' The result is False when the table has no is_claim_statement column or the value is
            ' DBNull. Otherwise the stored value is converted with CBool.
            If claimRow.Table.Columns.Contains(eq) AndAlso Not claimRow(eq).Equals(DBNull.Value) Then
                rs = CBool(claimRow(eq))
            End If
            Return rs
        End Function

        ''' <summary>
        ''' Заполняет объект <paramref name="revocationMarkData"/> данными из объекта <paramref name="claimRow"/>.
        ''' </summary>
        ''' <param name="claimRow">Данные по требованию.</param>
        ''' <param name="revocationMarkData">Объект для заполнения.</param>
        Public Shared Sub FillRevocationMarkData(claimRow As CreditorRegistryDS.CreditorClaimRow, revocationMarkData As ClaimReviewInfo)
            If claimRow Is Nothing Then
                Throw New ArgumentNullException("claimRow")
            End If

            If revocationMarkData Is Nothing Then
                Throw New ArgumentNullException("revocationMarkData")
            End If

            ' A null review_sent becomes status 0, cast to ReviewSentStatuses.
            Dim reviewSent = If(claimRow.Isreview_sentNull(), CInt(0), Convert.ToInt32(claimRow.review_sent))
            revocationMarkData.ReviewSent = CType(reviewSent, ReviewSentStatuses)

            ' Null date and amount fields set the targets to Nothing rather than leaving them
            ' unchanged, so values already in revocationMarkData are always overwritten.
            If Not claimRow.Isdate_review_sentNull() Then
                revocationMarkData.DateReviewSent = claimRow.date_review_sent
            Else
                revocationMarkData.DateReviewSent = Nothing
            End If

            If Not claimRow.Isstated_claim_amountNull Then
                revocationMarkData.StatedClaimAmount = claimRow.stated_claim_amount
            Else
                revocationMarkData.StatedClaimAmount = Nothing
            End If
        End Sub
    End Class

End Namespace
