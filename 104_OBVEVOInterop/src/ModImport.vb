' Provides the income and outcome panels of the account transaction import, scoped to one
' procedure id. SelectPanelItem builds one UCIncome and one UCOutcome for the given id and hands
' the wizard the panel that matches a transaction type. Each panel loads the procedure's accounts
' on first request, caches them, and fills the payer, category and debtor account fields through
' modal lookup dialogs. UCOutcome reuses the payer and debtor account dialogs of UCIncome and adds
' its own expense category and subcategory lookups.
Imports GALRIRIX.Economic.Import
Imports GALRIRIX.Economic.Import.Xls
Imports GALRIRIX.Objects
Imports GALRIRIX.Economic.Subjects.Import
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase.Lookup

Namespace OBVEVO.Interop
Public Class SelectPanelItem
    Implements ISelectPanelItem
    Public Property _manproc_id As Guid
    Private _panels() As PanelItem


    Sub New(manproc_id As Guid)
        Me._manproc_id = manproc_id
        _panels = New PanelItem() {New UCIncome(_manproc_id), New UCOutcome(_manproc_id)}
    End Sub

    Public ReadOnly Property Panels As PanelItem() Implements ISelectPanelItem.Panels
        Get
            Return _panels
        End Get
    End Property

    ''' <summary>
    ''' Matches on the exact Type object, so a subtype of a panel's CurrentType does not match;
    ''' returns Nothing when no panel fits.
    ''' </summary>
    Public Function SelectPanel(ByVal type As System.Type) As PanelItem Implements ISelectPanelItem.SelectPanel
        Return (From p In Panels Where p.CurrentType Is type).FirstOrDefault()
    End Function

End Class

Public Class UCIncome
    Inherits Economic.Objects.AccountTransactions.UCIncome

    Public Property _manproc_id As Guid
    Private _accounts() As UIParameter = Nothing
    Sub New(manproc_id As Guid)
        _manproc_id = manproc_id
    End Sub

    ''' <summary>
    ''' Loads accounts once and caches them for the panel's lifetime, so accounts added later are
    ''' not seen. Each account becomes a UIParameter labelled with the account name and carrying its
    ''' id. When the procedure has no accounts, a single default entry with no Id is returned
    ''' instead.
    ''' </summary>
    Public Overrides Function GetAccounts() As UIParameter()

        If _accounts Is Nothing Then
            Dim ToInsert As AccountDS = BO.AccountBO.GetAll(_manproc_id, Nothing, Nothing)
            _accounts = CType(ToInsert.Account, AccountDS.AccountDataTable).Select(New Func(Of AccountDS.AccountRow, UIParameter)(Function(r) New UIParameter(r.account_name) With {.Id = r.account_id})).ToArray()
            If _accounts.Count() = 0 Then
                _accounts = New UIParameter() {New UIParameter("Основной")}
            End If
        End If

        Return _accounts
    End Function

    Protected Overrides Function GetPayment() As String
        Return DialogGetPayment()
    End Function

    Protected Overrides Function GetCategory() As String
        Return DialogGetCategory()
    End Function

    Protected Overrides Function GetDeptorAccount() As Object
        Return DialogDeptorAccount()
    End Function

    ''' <summary>
    ''' Returns the full name of the chosen contact, or Nothing when the dialog is cancelled.
    ''' </summary>
    Public Shared Function DialogGetPayment() As String
        Dim f As New UIBase.Lookup.StandartLookup.FormLookup(New LookupSettings("Выбор контрагента", _
                                                                         New LookupFilter() {LSuiteFilters.ContactsAndChildren}, Nothing))
        If f.ShowDialog() = DialogResult.OK Then
            Dim row As ContactDS.ContactRow = f.MyState.SelectItem
            Return row.ContactFullName
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Offers only income categories; cancelling returns Nothing.
    ''' </summary>
    Public Shared Function DialogGetCategory() As String
        Dim f As New UIBase.Lookup.StandartLookup.FormLookup(New LookupSettings("Выбрать вид дохода", New LookupFilter() {LFilters.CategoriesIncomes}, Nothing))
        If f.ShowDialog() = DialogResult.OK Then
            Dim row As AccountDS.AccountCategoryRow = f.MyState.SelectItem
            Return row.category_name
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Shows the chosen debtor account as "bank - account" and keeps its id in Id; cancelling
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function DialogDeptorAccount() As Object
        Dim f As New UIBase.Lookup.StandartLookup.FormLookup(New LookupSettings("Выбор банковского счета", New LookupFilter() {LFilters.DeptorAccount}, Nothing))
        If f.ShowDialog() = DialogResult.OK Then
            Dim row As DeptorAccountDS.DeptorAccountRow = f.MyState.SelectItem
            Dim view As String = String.Format("{0} - {1}", row.bank_fullname, row.account)
            Return New UIParameter(view) With {.Id = row.deptor_account_id}
        Else
            Return Nothing
        End If
    End Function
End Class

Public Class UCOutcome
    Inherits Economic.Objects.AccountTransactions.UCOutcome

    Public Property _manproc_id As Guid
    Private _accounts() As UIParameter = Nothing
    Sub New(manproc_id As Guid)
        _manproc_id = manproc_id
    End Sub

    ''' <summary>
    ''' Same cached loading and default entry as UCIncome.GetAccounts.
    ''' </summary>
    Public Overrides Function GetAccounts() As UIParameter()
        If _accounts Is Nothing Then
            Dim ToInsert As AccountDS = BO.AccountBO.GetAll(_manproc_id, Nothing, Nothing)
            _accounts = CType(ToInsert.Account, AccountDS.AccountDataTable).Select( _
                New Func(Of AccountDS.AccountRow, UIParameter)(Function(r) New UIParameter(r.account_name) With {.Id = r.account_id})).ToArray()
            If _accounts.Count() = 0 Then
                _accounts = New UIParameter() {New UIParameter("Основной")}
            End If
        End If
        Return _accounts
    End Function
    Protected Overrides Function GetPayment() As String
        Return UCIncome.DialogGetPayment()
    End Function

    ''' <summary>
    ''' Offers expense categories, where the income panel offers income ones; cancelling returns
    ''' Nothing.
    ''' </summary>
    Protected Overrides Function GetCategory() As String
        Dim f As New UIBase.Lookup.StandartLookup.FormLookup(New LookupSettings("Выбрать вид расхода", New LookupFilter() {LFilters.CategoriesExpences}, Nothing))
        If f.ShowDialog() = DialogResult.OK Then
            Dim row As AccountDS.AccountCategoryRow = f.MyState.SelectItem
            Return row.category_name
        Else
            Return Nothing
        End If
    End Function

    Protected Overrides Function GetDeptorAccount() As Object
        Return UCIncome.DialogDeptorAccount()
    End Function

    ''' <summary>
    ''' The subcategory comes from the debit categories; cancelling returns Nothing.
    ''' </summary>
    Protected Overrides Function GetSubcategory() As String
        Dim f As New UIBase.Lookup.StandartLookup.FormLookup(New LookupSettings("Выбрать цель расхода", New LookupFilter() {LFilters.CategoriesDebits}, Nothing))
        If f.ShowDialog() = DialogResult.OK Then
            Dim row As AccountDS.AccountCategoryRow = f.MyState.SelectItem
            Return row.category_name
        Else
            Return Nothing
        End If
    End Function
End Class
End Namespace
