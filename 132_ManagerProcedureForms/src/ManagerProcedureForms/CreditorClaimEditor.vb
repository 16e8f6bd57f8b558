' Loads, edits and saves one creditor claim together with its payment history, account
' transactions and collateral-property selections. LoadAndEditClaim fills a new registry dataset
' from the database and passes it to EditCurrentClaim, which shows the edit form and returns the
' edited datasets in a model. The caller can then hand these to SaveClaimChanges, which writes
' them in one transaction. CollateralClaimProvider exposes this load-and-edit path through an
' interface used by collateral-expense code.
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Interfaces
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms
Public Class CollateralClaimProvider
    Implements IExpensesForSecuringCollateralProperty
    ''' <summary>
    ''' Delegates directly; the result is Nothing for an empty claim id or a cancelled dialog.
    ''' </summary>
    Public Function OpenCurrentClaimProps(claimId As Guid, procedureId As Guid, Optional owner As IWin32Window = Nothing) As GARTARO.Data.CS.CurrentCreditorClaim.Models.CurrentCreditorClaimModel Implements IExpensesForSecuringCollateralProperty.OpenCurrentClaimProps
        Return CreditorClaimEditor.LoadAndEditClaim(claimId, procedureId, owner)
    End Function
End Class

Public Class CreditorClaimEditor

    Private Shared ReadOnly Logger As ILog = LogManager.GetLogger(GetType(CreditorClaimEditor))

    ''' <summary>
    ''' All writes share one ReadCommitted transaction on the global connection, so a failure in any
    ''' step undoes every earlier step. Registry rows are written before claims, and registries
    ''' without claims are deleted only after claims are updated. Claim history is saved after
    ''' account transactions.
    ''' </summary>
    Public Shared Function SaveClaimChanges(registry As OBVEVO.Data.CreditorRegistryDS,
                               accounts As OBVEVO.Data.AccountDS,
                               selections As IEnumerable(Of SelectionInfo)) As Boolean

        Dim transaction As IDbTransaction = Nothing
        Try

            transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

            CreditorRegistryBO.CreateCreditorRegistry(registry, transaction)
            CreditorClaimBO.UpdateAll(registry, transaction, Nothing)
            CreditorRegistryBO.DeleteWithNoClaimCommand(transaction)
            AccountTransactionBO.UpdateAll(accounts, transaction)
            CreditorClaimHistoryBO.UpdateAll(registry, transaction)

            ' Only the first claim in the dataset gets its collateral selections saved; with no
            ' claim rows this step is skipped.
            Dim claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = registry.CreditorClaim().FirstOrDefault()
            If claim IsNot Nothing Then
                SelectionCollateralPropertyController.SaveDataInDB(claim.claim_id, claim.is_mortgaged_property, selections, transaction)
            End If
            transaction.Commit()

            ' AcceptChanges runs only after Commit, so after a rollback the datasets keep their
            ' pending changes and a later save attempt sends them again. Only the
            ' AccountTransaction table of accounts is accepted.
            registry.AcceptChanges()
            accounts.AccountTransaction.AcceptChanges()
        Catch ex As Exception
            ' The transaction is Nothing when BeginTransaction itself failed, so there is nothing
            ' to roll back then; the error is logged, shown to the user and reported as False.
            If Not transaction Is Nothing Then transaction.Rollback()
            Logger.Error(ex)
            Alert.Error(ex.Message, ex, Nothing)
            Return False
        End Try
        Return True
    End Function

    Public Shared Function EditCurrentClaim(procedureId As Guid,
                              registry As OBVEVO.Data.CreditorRegistryDS,
                              Optional claimId As Guid = Nothing,
                              Optional selections As List(Of SelectionInfo) = Nothing,
                              Optional relatedId As Guid = Nothing,
                              Optional saveOptions As ClaimEditForm.FormSettingsHolder = Nothing,
                              Optional owner As IWin32Window = Nothing) As GARTARO.Data.CS.CurrentCreditorClaim.Models.CurrentCreditorClaimModel
        ' Without at least one claim row the form is not opened.
        If registry Is Nothing OrElse Not registry.CreditorClaim().Any Then Return Nothing
        Using dialog As New ClaimEditForm(procedureId, registry, claimId, selections, False, False, relatedId)
            ' saveOptions are applied only when supplied; otherwise the form keeps its own
            ' settings.
            If Not saveOptions Is Nothing Then
                dialog.FormSettings = saveOptions
            End If
            If dialog.ShowDialog(owner) = DialogResult.OK Then
                Return New GARTARO.Data.CS.CurrentCreditorClaim.Models.CurrentCreditorClaimModel With {
                    .RegistryDS = dialog.GetCreditorRegDS,
                    .AccDS = dialog.GetAccountDS,
                    .SelectionList = dialog.GetSelectionList
                }
            End If
        End Using
        Return Nothing
    End Function

    Public Shared Function LoadAndEditClaim(claimId As Guid, procedureId As Guid, Optional owner As IWin32Window = Nothing) As GARTARO.Data.CS.CurrentCreditorClaim.Models.CurrentCreditorClaimModel
        If claimId = Guid.Empty Then Return Nothing

        Dim registry As New OBVEVO.Data.CreditorRegistryDS

        ' Starts from a new dataset, so the form sees only this claim and its history, read
        ' outside any transaction.
        CreditorClaimBO.GetById(claimId, registry, Nothing, Nothing)

        ' DateTime.MaxValue is passed as the date bound for the history query.
        CreditorClaimHistoryBO.GetListByClaimID(claimId, DateTime.MaxValue, registry, Nothing)

        Return EditCurrentClaim(procedureId, registry, claimId, Nothing, Nothing, Nothing, owner)
    End Function
End Class
End Namespace
