' Saves and opens current creditor claims. SaveRegistryInTransaction writes a CreditorRegistryDS,
' an AccountDS and the collateral selection inside one database transaction, and accepts in-memory
' changes only after every step succeeds. ShowClaimDialog runs the claim edit form over a dataset
' and packs its edited datasets and selection into a CurrentCreditorClaimModel. OpenCurrentClaim
' first loads a claim and its history by id, then hands them to ShowClaimDialog.
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.CurrentCreditorClaim.Models

Namespace CreditorClaims
    Public Class CreditorClaimService
        Private Shared ReadOnly Logger As log4net.ILog =
            log4net.LogManager.GetLogger(GetType(CreditorClaimService))


        ''' <summary>   Сохраняет расшифровку погашения текущего требования (и залогового имущества)
        '''             в текущей транзакции </summary>
        Public Shared Function SaveRegistryInTransaction(ByVal creditorReg As OBVEVO.Data.CreditorRegistryDS, ByVal account As OBVEVO.Data.AccountDS,
                                                ByVal selectionList As IEnumerable(Of BankruptcyEstate.SelectionCollateralProperty.SelectionInfo)) As Boolean
            Dim transaction As IDbTransaction = Nothing
            Try

                ' Every write below shares this transaction on g_Connection, so a failure in any
                ' of them lands in the Catch and rolls them all back.
                transaction = OBVEVO.Data.DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

                OBVEVO.Data.BO.CreditorRegistryBO.CreateCreditorRegistry(creditorReg, transaction)

                OBVEVO.Data.BO.CreditorClaimBO.UpdateAll(creditorReg, transaction)

                OBVEVO.Data.BO.CreditorRegistryBO.DeleteWithNoClaimCommand(transaction)

                OBVEVO.Data.BO.AccountTransactionBO.UpdateAll(account, transaction)

                OBVEVO.Data.BO.CreditorClaimHistoryBO.UpdateAll(creditorReg, transaction)
                ' обновляет залоговое (или отдельный статус, для погашение расходов на обеспечение сохранности залогового имущества)
                Dim claimHistory As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow =
                        creditorReg.CreditorClaim.FirstOrDefault
                ' Only the first claim row is used. With no claim rows, the collateral selection
                ' is not saved.
                If (claimHistory IsNot Nothing) Then
                    BankruptcyEstate.SelectionCollateralProperty.SelectionCollateralPropertyController.
                    SaveDataInDB(claimHistory.claim_id,
                                 claimHistory.is_mortgaged_property,
                                 selectionList,
                                 transaction)
                End If

                transaction.Commit()

                ' AcceptChanges runs only after Commit, so on failure the datasets keep their
                ' pending changes and the call can be repeated.
                creditorReg.AcceptChanges()
                account.AccountTransaction.AcceptChanges()

                Return True
            Catch ex As Exception
                ' transaction stays Nothing if BeginTransaction itself failed, leaving nothing to
                ' roll back. The error is logged, shown to the user and reported as False instead
                ' of being thrown.
                If (transaction IsNot Nothing) Then transaction.Rollback()
                Logger.Error(ex)
                OBVEVO.Common.Alert.Error(ex.Message, ex)
                Return False
            End Try
        End Function

        ''' <summary>   Получает контекст для диалога погашения текущего требования создавая его при необходимости </summary>
        Public Shared Function ShowClaimDialog(by_CreditorID As Guid,
                                                      by_CreditorReg As OBVEVO.Data.CreditorRegistryDS,
                                                      Optional byDebtorId As Guid = Nothing,
                                                      Optional listSelection As List(Of BankruptcyEstate.SelectionCollateralProperty.SelectionInfo) = Nothing,
                                                      Optional linkedTransactionId As Guid = Nothing,
                                                      Optional ctx As ClaimEditForm.FormSettingsHolder = Nothing,
                                                      Optional parent As IWin32Window = Nothing) As CurrentCreditorClaimModel
            ' A null dataset, or one without claim rows, returns Nothing without opening the form.
            If (by_CreditorReg Is Nothing OrElse Not by_CreditorReg.CreditorClaim.Any) Then
                Return Nothing
            End If
            Using dlg As New ClaimEditForm(by_CreditorID, by_CreditorReg, byDebtorId, listSelection, False, False, linkedTransactionId)
                If ctx IsNot Nothing Then
                    ' Settings are replaced only when a holder is passed; otherwise the form keeps
                    ' its own.
                    dlg.FormSettings = ctx
                End If
                ' The model is built from the form's getters before Using disposes it. It is only
                ' returned, not saved here. Any other dialog result returns Nothing.
                If (dlg.ShowDialog(parent) = Windows.Forms.DialogResult.OK) Then
                    Return New CurrentCreditorClaimModel With {
                            .RegistryDS = dlg.GetCreditorRegDS,
                            .AccDS = dlg.GetAccountDS,
                            .SelectionList = dlg.GetSelectionList
                        }
                End If
            End Using
            Return Nothing
        End Function

        ''' <summary>   Получает контекст для диалога погашения текущего требования создавая его при необходимости.
        '''   Не создает новую запись истории из такого диалога </summary>
        Public Shared Function OpenCurrentClaim(claimId As Guid, bankruptcyId As Guid, Optional owner As IWin32Window = Nothing) As CurrentCreditorClaimModel
            If (claimId = Guid.Empty) Then
                Return Nothing
            End If

            Dim creditorRegDs As New OBVEVO.Data.CreditorRegistryDS

            ' Date.MaxValue as the cutoff loads history for every date. If no claim has this id,
            ' CreditorClaim stays empty and ShowClaimDialog returns Nothing.
            OBVEVO.Data.BO.CreditorClaimBO.GetById(claimId, creditorRegDs)
            OBVEVO.Data.BO.CreditorClaimHistoryBO.GetListByClaimID(claimId, Date.MaxValue, creditorRegDs)

            Dim rezult As CurrentCreditorClaimModel = ShowClaimDialog(bankruptcyId, creditorRegDs, claimId,
                                                                             Nothing, Nothing, Nothing, owner)
            Return rezult
        End Function
    End Class
End Namespace
