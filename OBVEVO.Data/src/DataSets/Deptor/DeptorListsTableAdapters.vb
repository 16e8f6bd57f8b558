' The TableAdapters of the debtor's lists: bank accounts, debts owed to the debtor, bank cards,
' contacts bound to the debtor, property, and the kinds of obligations. Each reads its typed
' table with a condition (values as @p0, @p1 …) and writes the table's changes by its key.

Namespace DeptorAccountDSTableAdapters

    ''' <summary>
    ''' Reads the debtor's bank accounts with the bank's name and address (from the bank contact,
    ''' account_contact_id) and the debtor's name, and writes DeptorAccount rows. Every row's owner
    ''' is a debtor (object_type), and main_account/account_is_main tell the accounts appointed main.
    ''' </summary>
    Public Class DeptorAccountTableAdapter
        Inherits TableAdapterBase

        Private Shared ReadOnly SelectText As String =
            "SELECT DA.*, " & CreditorRegistryDSTableAdapters.RegistrySql.ContactName("C") & " AS _bank_name, " &
            CreditorRegistryDSTableAdapters.RegistrySql.ContactName("C") & " AS bank_fullname, C.inn AS bank_inn, C.post_index AS bank_post_index, " &
            "C.region1 AS bank_region1, C.city AS bank_city, C.a_address AS bank_a_address, D.name AS deptor, " &
            CStr(DBCommon.AccountOwnerObjectType_Deptor) & " AS object_type, COALESCE(DA.account_type = " & CStr(CInt(DBCommon.AccountTypeEnum.Main)) & ", FALSE) AS main_account, " &
            "COALESCE(DA.account_type = " & CStr(CInt(DBCommon.AccountTypeEnum.Main)) & ", FALSE) AS account_is_main " &
            "FROM (DeptorAccount AS DA LEFT JOIN Contact AS C ON C.contact_id = DA.account_contact_id) " &
            "LEFT JOIN Deptor AS D ON D.deptor_id = DA.deptor_id"

        Public Sub New()
            MyBase.New("DeptorAccount", SelectText, "deptor_account_id")
        End Sub

        Friend Function FillBy(ByVal table As DeptorAccountDS.DeptorAccountDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace

Namespace DeptorsDebtDSTableAdapters

    ''' <summary>Reads and writes the debts owed to the debtor (DeptorsDebt rows).</summary>
    Public Class DeptorsDebtTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DeptorsDebt", "SELECT DD.* FROM DeptorsDebt AS DD", "ID")
        End Sub

        Friend Function FillBy(ByVal table As DeptorsDebtDS.DeptorsDebtDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace

Namespace DebtorBankCardDSTableAdapters

    ''' <summary>Reads and writes the debtor's bank cards (DebtorBankCard rows).</summary>
    Public Class DebtorBankCardTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DebtorBankCard", "SELECT BC.* FROM DebtorBankCard AS BC", "card_id")
        End Sub

        Friend Function FillBy(ByVal table As DebtorBankCardDS.DebtorBankCardDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace

Namespace DeptorContactsDSTableAdapters

    ''' <summary>
    ''' Reads the bindings of contacts to debtors (DeptorContacts rows) with the debtor's name
    ''' (d_name) and writes them, each found by debtor and contact.
    ''' </summary>
    Public Class DeptorContactsTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DeptorContacts", "SELECT DC.contact_id, DC.deptor_id, D.name AS d_name FROM DeptorContacts AS DC LEFT JOIN Deptor AS D ON D.deptor_id = DC.deptor_id", "deptor_id", "contact_id")
        End Sub

        Friend Function FillBy(ByVal table As DeptorContactsDS.DeptorContactsDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace

Namespace DeptorsPropertyDSTableAdapters

    ''' <summary>Reads and writes the property of a citizen debtor (DeptorsProperty rows).</summary>
    Public Class DeptorsPropertyTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DeptorsProperty", "SELECT DP.* FROM DeptorsProperty AS DP", "ID")
        End Sub

        Friend Function FillBy(ByVal table As DeptorsPropertyDS.DeptorsPropertyDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace

Namespace CommitmentDSTableAdapters

    ''' <summary>Reads and writes the kinds of obligations a claim may rest on (Commitment rows).</summary>
    Public Class CommitmentTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Commitment", "SELECT CM.* FROM Commitment AS CM", "commitment_id")
        End Sub

        Friend Function FillBy(ByVal table As CommitmentDS.CommitmentDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace
