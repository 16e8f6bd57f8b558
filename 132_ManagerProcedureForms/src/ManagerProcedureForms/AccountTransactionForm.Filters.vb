' Nested filter classes each hold their criterion in public fields and expose predicates over
' debtor account rows, attached files or account entries. Callers set the fields first and then
' call the predicate. The enums cover editing-setting flags, a payment kind and grid column
' selection.
Option Strict On
Imports System.Collections.Generic
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports AMA.Analytics
Imports GARTARO.Common
Imports GARTARO.Data
Imports GARTARO.Data.AddFormPayment
Imports GARTARO.Data.ASMobile
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Logger
Imports GARTARO.Data.CS.Logger.EventType
Imports GARTARO.Data.CS.Tag
Imports GARTARO.Domain
Imports GARTARO.Filters
Imports AMA.UIBase
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.DeptorAccountDS

Namespace ManagerProcedureForms

	' Transactions form, used in debtor accounts
	Partial Public Class AccountTransactionForm : Inherits System.Windows.Forms.Form

		Partial Friend NotInheritable Class AccountTypeFilter
			Public AccountType As AccountTypeEnum

			''' <summary>
			''' Copies the account type from another filter; when it is Nothing, AccountType keeps
			''' the enum's zero value.
			''' </summary>
			Public Sub New(other As AccountTypeFilter)
				If other IsNot Nothing Then
					AccountType = other.AccountType
				End If
			End Sub

			Friend Function IsAccountTypeMatch(row As DeptorAccountRow) As Boolean
				' A row whose account_type is null never matches; otherwise the stored integer is
				' compared with the enum's numeric value.
				Return Not row.Isaccount_typeNull() AndAlso row.account_type = CInt(AccountType)
			End Function

			Friend Function IsOpenAccountOfType(row As DeptorAccountRow) As Boolean
				' Same test as IsAccountTypeMatch, but closed rows are also rejected.
				Return Not row.Isaccount_typeNull() AndAlso row.account_type = CInt(AccountType) AndAlso Not row.is_close
			End Function
		End Class

		Friend NotInheritable Class AttachedFileNameFilter
			Public FileNames As List(Of String)

			Public Sub New()
			End Sub

			Friend Function MatchesFileName(file As AttachedFileInfo) As Boolean
				' FileNames must be set and hold at least one name, because only the first element
				' is compared.
				Return file.Name = FileNames(0)
			End Function
		End Class

		Friend NotInheritable Class DebtorAccountFilter
			Public OwnerForm As FormDebtorAccount
			Public SelectedAccountRow As DeptorAccountRow

			Public Sub New()
			End Sub

			Friend Function MatchesBankAccountId(row As DeptorAccountRow) As Boolean
				' Compares the row id as text with the owner form's bank account id, so OwnerForm
				' and its DebtorBankAccount must be set.
				Return row.deptor_account_id.ToString() = OwnerForm.DebtorBankAccount.DebtorBankAccountId
			End Function

			Private Function MatchesSelectedAccount(entry As AccountEntry) As Boolean
				' Entries without a DebtorAccount never match; SelectedAccountRow must be set
				' before this is called.
				Return entry.DebtorAccount IsNot Nothing AndAlso entry.DebtorAccount.deptor_account_id = SelectedAccountRow.deptor_account_id
			End Function
		End Class

		Friend NotInheritable Class AccountIdFilter2
			Public AccountId As Guid

			Public Sub New()
			End Sub

			Private Function MatchesAccountId(entry As AccountEntry) As Boolean
				Return entry.DebtorAccount IsNot Nothing AndAlso entry.DebtorAccount.deptor_account_id = AccountId
			End Function
		End Class

		''' <summary>Editing properties flags</summary>
		<Flags()>
		Public Enum AccountSettingFlags
			''' <summary>No details</summary>
			None = &H0
			''' <summary>Don't save in DB</summary>
			DontSaveInDB = &H1
			''' <summary>Don't edit amount</summary>
			ReadOnlyAmount = &H2
			''' <summary>Don't edit payment date</summary>
			ReadOnlyPaymentDate = &H4
			''' <summary>Don't edit form</summary>
			ReadOnlyForm = &H8
			''' <summary>Don't disable "Confirmed" field</summary>
			DontDisableConfirmedCheckBox = &H10
		End Enum

		''' <summary>Details menu item</summary>
		''' <exclude></exclude>
		Public Enum PaymentKind
			''' <summary>none</summary>
			None = &H0
			''' <summary>Bank fee transactions</summary>
			IsBankFee = &H1
		End Enum

		''' <summary>Grids columns visibility</summary>
		Private Enum PropertyKind As Byte
			All = &H0
			TransactionPaymentDate = &H1
			TransactionAmount = &H2
			''' <summary>
			''' These values are sequential, not bit flags: 3 equals TransactionPaymentDate Or
			''' TransactionAmount, so combining members with Or would be ambiguous.
			''' </summary>
			TransactionCategory = &H3
			MortgagedProperty = &H4
		End Enum

	End Class
End Namespace
