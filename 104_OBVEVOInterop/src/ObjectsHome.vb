' Base home for the import library: it turns each imported item into a new row in an in-memory
' dataset and wraps that row in an object the library can fill. StartTransaction must run first.
' It loads the procedure's accounts and creates empty item-list and debtor-debt datasets, then
' asks the subclass for the transaction object. Each Add method creates a row through its BO
' factory, stamps the current user as author, adds the row to the matching table and returns a
' wrapper. Subclasses decide how rows are committed and may adjust preview rows.
Imports OBVEVO.Objects
Imports OBVEVO.Data
Imports OBVEVO.Common.CS

Namespace OBVEVO.Interop
Public MustInherit Class ObjectsHome
    Implements GALRIRIX.Economic.Objects.IEOHome

    Private _connection As IDbConnection
    ''' <summary>
    ''' These datasets are filled by StartTransaction; the Add methods and CreateAccount append to
    ''' them, so they are Nothing until StartTransaction has run.
    ''' </summary>
    Public ds_account_tr As AccountDS
    Public ds_massa As ItemListDS
    Public ds_massa_deptors_debt As DeptorsDebtDS
    Public _manproc_id As Guid
    Private _time_provider As New SimpleTimeProvider()

    ''' <summary>
    ''' Subclasses return the transaction used for the import; StartTransaction calls it only after
    ''' the datasets are ready.
    ''' </summary>
    Protected MustOverride Function CreateTransaction(ByVal connection As IDbConnection) As BLL.ITransaction

    Public Sub New(ByVal connection As IDbConnection, manproc_id As Guid)
        _connection = connection
        _manproc_id = manproc_id
    End Sub

    Public Function StartTransaction() As BLL.ITransaction Implements Economic.Objects.IEOHome.StartTransaction
        ' Calling this again replaces all three datasets, so rows added earlier are no longer held
        ' by this home.
        ds_account_tr = Data.BO.AccountBO.GetAll(_manproc_id, Nothing, Nothing)
        ds_massa = New Data.ItemListDS()
        ds_massa_deptors_debt = New Data.DeptorsDebtDS()
        Return CreateTransaction(_connection)
    End Function

    Public ReadOnly Property TimeProvider As ITimeProvider Implements Economic.Objects.IEOHome.TimeProvider
        Get
            Return _time_provider
        End Get
    End Property


    Public Function AddIncome(t As BLL.ITransaction) As Economic.Objects.IAccountTransaction Implements Economic.Objects.IEOHome.AddIncome
        ' The transaction argument is not read; the row goes into ds_account_tr. It is added to
        ' the table before payment_date is checked, and a missing payment date becomes the current
        ' date and time.
        Dim row As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(ds_account_tr)
        row.author = AccessInspector.Instance.User_Id
        ds_account_tr.AccountTransaction.AddAccountTransactionRow(row)

        If row.Ispayment_dateNull Then row.payment_date = Date.Now
        Dim i As New Income(row, Me)
        Return i
    End Function

    Public Function AddOutcome(t As BLL.ITransaction) As Economic.Objects.IAccountTransaction Implements Economic.Objects.IEOHome.AddOutcome
        Dim row As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(ds_account_tr)
        row.author = AccessInspector.Instance.User_Id
        ds_account_tr.AccountTransaction.AddAccountTransactionRow(row)
        ' Same steps as AddIncome, but the row is wrapped as Outcome.
        If row.Ispayment_dateNull Then row.payment_date = Date.Now
        Dim i As New Outcome(row, Me)
        Return i
    End Function

    Public Function AddMassaCash(t As BLL.ITransaction) As Economic.Objects.IMassaCash Implements Economic.Objects.IEOHome.AddMassaCash
        Dim row As ItemListDS.ItemListRow = BO.ItemListBO.NewItemListRow(ds_massa)
        row.author = AccessInspector.Instance.User_Id
        ' The wrapper is built before the row joins ItemList, and it gets the procedure id rather
        ' than this home.
        Dim i As MassaCash = New MassaCash(row, Me._manproc_id)
        ds_massa.ItemList.AddItemListRow(row)
        Return i
    End Function

    Public Function AddMassaDeptorsDebt(t As BLL.ITransaction) As Economic.Objects.IMassaDeptorsDebt Implements Economic.Objects.IEOHome.AddMassaDeptorsDebt
        ' Debtor-debt rows go into their own dataset, not into ds_massa.
        Dim row As DeptorsDebtDS.DeptorsDebtRow = BO.DeptorDebtsBO.NewDeptorsDebtRow(ds_massa_deptors_debt)
        row.author = AccessInspector.Instance.User_Id
        Dim i As New MassaDeptorsDebt(row, Me._manproc_id)
        ds_massa_deptors_debt.DeptorsDebt.AddDeptorsDebtRow(row)
        Return i
    End Function

    Public Function AddMassaNDS(t As BLL.ITransaction) As Economic.Objects.IMassaNDS Implements Economic.Objects.IEOHome.AddMassaNDS
        Dim row As ItemListDS.ItemListRow = BO.ItemListBO.NewItemListRow(ds_massa)
        row.author = AccessInspector.Instance.User_Id
        Dim i As MassaNDS = New MassaNDS(row, Me._manproc_id)
        ds_massa.ItemList.AddItemListRow(row)
        Return i
    End Function

    Public Function AddMassaObject(t As BLL.ITransaction) As Economic.Objects.IMassaObject Implements Economic.Objects.IEOHome.AddMassaObject
        Dim row As ItemListDS.ItemListRow = BO.ItemListBO.NewItemListRow(ds_massa)
        row.author = AccessInspector.Instance.User_Id
        Dim i As MassaObject = New MassaObject(row, Me._manproc_id)
        ds_massa.ItemList.AddItemListRow(row)
        Return i
    End Function

    Public Function FindDuplicate(em As Economic.Import.IEconomicItem) As Economic.Import.IEconomicItem Implements Economic.Objects.IEOHome.FindDuplicate
        Return Nothing
    End Function

    Public ReadOnly Property EconomicItems As System.Collections.IList Implements Economic.Objects.IEOHome.EconomicItems
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property AddedItems As System.Collections.IList Implements Economic.Objects.IEOHome.AddedItems
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property CustomFields As System.Collections.IList Implements Economic.Objects.IEOHome.CustomFields
        Get
            Return Nothing
        End Get
    End Property

    Public Function AddCustomField(em As Economic.Import.IEconomicItem, name As String, value As String) As Economic.Import.ICustomField Implements Economic.Objects.IEOHome.AddCustomField
        Return Nothing
    End Function

    Public Sub PreviewRow(row As Economic.Import.PreviewRowBase) Implements Economic.Objects.IEOHome.PreviewRow
        ' Routes the interface call to DoPreviewRow, which does nothing here and is overridden by
        ' AccountTransactionsHome.
        DoPreviewRow(row)
    End Sub

    Protected Overridable Sub DoPreviewRow(row As Economic.Import.PreviewRowBase)

    End Sub

    Public Function CreateAccount(name As String) As AccountDS.AccountRow
        ' Names are compared in lower case, so "Bank" and "BANK" resolve to one row. The name must
        ' not be Nothing, and StartTransaction must already have loaded ds_account_tr.
        Dim account As AccountDS.AccountRow = ds_account_tr.Account.FirstOrDefault(Function(d) d.account_name.ToLower() = name.ToLower())
        If account Is Nothing Then
            ' The new account exists only in the dataset, tied to this procedure, and later calls
            ' with the same name return it.
            account = BO.AccountBO.NewAccountRow(ds_account_tr)
            account.account_name = name
            account.manproc_id = _manproc_id
            ds_account_tr.Account.AddAccountRow(account)
        End If
        Return account
    End Function

    Public Sub ChangeFields(item As GALRIRIX.Economic.Import.IEconomicItem) Implements GALRIRIX.Economic.Objects.IEOHome.ChangeFields
    End Sub
End Class

End Namespace
