' Holds small predicate objects and enums for the account transaction form. Each filter class
' keeps the value to match in public fields, which the caller sets or which a constructor copies
' from another instance. Each filter exposes a method that tests one row or item against that
' value, so a filter must be filled before its method is called. CallbackCache offers row tests
' that keep no state, through one shared instance. The enums describe field behaviour, transaction
' kinds and account kinds.
Imports GARTARO.Data.CS.AttachedFile
Imports OBVEVO.Data

Namespace CreditorClaims
	Partial Public Class AccountTransactionForm
		Inherits System.Windows.Forms.Form

		Partial Friend NotInheritable Class CallbackCache

			''' <summary>
			''' One shared instance serves every caller, since none of these predicates keeps state
			''' between calls.
			''' </summary>
			Friend Shared ReadOnly Instance As New CallbackCache()

			''' <summary>
			''' Skips rows marked Deleted, because reading column values of a deleted DataRow throws
			''' in ADO.NET. The six history-row predicates below apply the same test to
			''' CreditorClaimHistoryRow.
			''' </summary>
			Friend Function IsClaimNotDeleted(row As CreditorRegistryDS.CreditorClaimRow) As Boolean
				Return row.RowState <> DataRowState.Deleted
			End Function

			Friend Function IsClaimActive(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
				Return row.RowState <> DataRowState.Deleted
			End Function

			Friend Function IsClaimLive(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
				Return row.RowState <> DataRowState.Deleted
			End Function

			Friend Function IsClaimRecordActive(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
				Return row.RowState <> DataRowState.Deleted
			End Function

			Friend Function IsClaimRowKept(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
				Return row.RowState <> DataRowState.Deleted
			End Function

			Friend Function IsClaimRowLive(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
				Return row.RowState <> DataRowState.Deleted
			End Function

			Friend Function IsClaimRowPresent(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
				Return row.RowState <> DataRowState.Deleted
			End Function

			Friend Function HasAccountId(row As DeptorAccountDS.DeptorAccountRow) As Boolean
				Return row.deptor_account_id = row.deptor_account_id
			End Function
			Friend Function IsAccountClosed(row As DeptorAccountDS.DeptorAccountRow) As Boolean
				Return row.is_close
			End Function
			Friend Function IsAccountClosedCheck(row As DeptorAccountDS.DeptorAccountRow) As Boolean
				Return row.is_close
			End Function
			''' <summary>
			''' Negation of is_close, so it passes only accounts whose close flag is False.
			''' </summary>
			Friend Function IsAccountOpen(row As DeptorAccountDS.DeptorAccountRow) As Boolean
				Return Not row.is_close
			End Function

			Friend Function AsText(value As Object) As String
				' TryCast yields Nothing for any value that is not already a String, such as a
				' boxed number, rather than converting it.
				Return TryCast(value, String)
			End Function
			Friend Function ToText(value As String) As String
				Return value.ToString()
			End Function
		End Class

		Friend NotInheritable Class TransactionFilter
			Public Transaction As AccountDS.AccountTransactionRow
			''' <summary>
			''' Copies the match value from another filter; passing Nothing leaves Transaction
			''' unset, so the caller must assign it before matching.
			''' </summary>
			Public Sub New(other As TransactionFilter)
				If other IsNot Nothing Then
					Me.Transaction = other.Transaction
				End If
			End Sub
			Private Function MatchesDebtorAccount(item As AccountItem2) As Boolean
				' Items without a DebtorAccount never match, and AndAlso ensures the id is read
				' only after that check passes.
				Return item.DebtorAccount IsNot Nothing AndAlso item.DebtorAccount.deptor_account_id = Me.Transaction.deptor_account_id
			End Function
		End Class

		Friend NotInheritable Class DebtFilter
			Public DebtListForm As GARTARO.Data.CS.DebitorDebt.Forms.FormListDebtorsDebtForIncome
			Public Sub New(other As DebtFilter)
				If other IsNot Nothing Then
					Me.DebtListForm = other.DebtListForm
				End If
			End Sub
			Friend Function MatchesSelectedDebt(row As DeptorsDebtDS.DeptorsDebtRow) As Boolean
				' SelectedId is parsed into a Guid on every call, so it must hold text in a Guid
				' format.
				Return row.ID = New Guid(Me.DebtListForm.SelectedId)
			End Function
		End Class

		Friend NotInheritable Class AccountFilter
			Public AccountId As Guid
			Public Sub New()
			End Sub
			Friend Function MatchesAccountId(row As AccountDS.AccountRow) As Boolean
				Return row.account_id = Me.AccountId
			End Function
		End Class

		Friend NotInheritable Class AccountTypeFilter
			Public AccountType As DBCommon.AccountTypeEnum
			Public Sub New(other As AccountTypeFilter)
				If other IsNot Nothing Then
					Me.AccountType = other.AccountType
				End If
			End Sub
			Friend Function HasAccountType(row As DeptorAccountDS.DeptorAccountRow) As Boolean
				' The null test comes first because the typed column accessor throws on a null
				' value, and AndAlso stops before reading it.
				Return Not row.Isaccount_typeNull AndAlso row.account_type = CInt(Me.AccountType)
			End Function
			Friend Function HasOpenAccountType(row As DeptorAccountDS.DeptorAccountRow) As Boolean
				' Same test as HasAccountType, but closed accounts are also rejected.
				Return Not row.Isaccount_typeNull AndAlso row.account_type = Me.AccountType AndAlso Not row.is_close
			End Function
		End Class

		Friend NotInheritable Class AttachedFileNameFilter
			Public FileNames As List(Of String)
			Public Sub New()
			End Sub
			Friend Function MatchesFileName(fileInfo As AttachedFileInfo) As Boolean
				' Only the first file name is compared, so FileNames must hold at least one entry.
				Return fileInfo.Name = Me.FileNames(0)
			End Function
		End Class

		Friend NotInheritable Class DebtorAccountFilter
			Public DebtorAccountForm As GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount
			Public SelectedAccount As DeptorAccountDS.DeptorAccountRow
			Public Sub New()
			End Sub
			Friend Function MatchesBankAccountId(row As DeptorAccountDS.DeptorAccountRow) As Boolean
				' Compares the row's Guid in text form with the id string held by the form's bank
				' account, so both sides must use the same text format.
				Return row.deptor_account_id.ToString() = Me.DebtorAccountForm.DebtorBankAccount.DebtorBankAccountId
			End Function
			Private Function MatchesSelectedAccount(item As AccountItem2) As Boolean
				Return item.DebtorAccount IsNot Nothing AndAlso item.DebtorAccount.deptor_account_id = Me.SelectedAccount.deptor_account_id
			End Function
		End Class

		Friend NotInheritable Class DebtorAccountIdFilter
			Public TargetId As Guid
			Public Sub New()
			End Sub
			Private Function MatchesTargetAccount(item As AccountItem2) As Boolean
				Return item.DebtorAccount IsNot Nothing AndAlso item.DebtorAccount.deptor_account_id = Me.TargetId
			End Function
		End Class

		''' <summary>
		''' Each member is a distinct bit, so members combine; for example, ReadOnlyAmount Or
		''' ReadOnlyPaymentDate gives 2 Or 4 = 6, and HasFlag tests a single bit.
		''' </summary>
		<Flags> _
		Public Enum FieldOptions
			None = 0
			DontSaveInDB = 1 << 0
			ReadOnlyAmount = 1 << 1
			ReadOnlyPaymentDate = 1 << 2
			ReadOnlyForm = 1 << 3
			DontDisableConfirmedCheckBox = 1 << 4
		End Enum

		''' <summary>
		''' Not marked Flags, so members are plain values: None is 0 and IsBankFee is 1.
		''' </summary>
		Public Enum TransactionFlags
			None
			IsBankFee
		End Enum

		''' <summary>
		''' Backed by a Byte; members take the values 0 through 4 in the order listed.
		''' </summary>
		Private Enum AccountKind As Byte
			All
			TransactionPaymentDate
			TransactionAmount
			TransactionCategory
			MortgagedProperty
		End Enum
	End Class
End Namespace
