' Holds one payment record per account, with its identifiers, bank details, amount, date,
' direction and transfer-pairing fields, as settable properties with no logic of its own.
Imports OBVEVO.Reports
Imports GARTARO.Domain
Imports OBVEVO.Data

Namespace Global.A
    ''' <summary>
    ''' TransactionType 3 combined with MergeId is how AccountList finds paired transfers to exclude
    ''' from its totals.
    ''' </summary>
    Friend Class Account

        Public Property AccountId As Guid

        Public Property DebtorAccountId As Guid

        Public Property AccountGroup As AccountingGroupsEnum

        Public Property DebtorAccountType As DBCommon.AccountTypeEnum

        Public Property Category As String

        Public Property BankName As String

        Public Property BankAddress As String

        Public Property BankAccount As String

        ''' <summary>
        ''' Only this flag gives the payment's direction, because nothing here constrains the sign
        ''' of PaymentSum.
        ''' </summary>
        Public Property IsIncome As Boolean

        Public Property PaymentSum As Decimal

        Public Property PaymentDate As Date

        Public Property Notes As String

        Public Property TransactionType As Integer

        ''' <summary>
        ''' Nullable, so a row can carry no pairing identifier at all.
        ''' </summary>
        Public Property MergeId As Guid?

    End Class
End Namespace
