' Wraps one row of the account-transaction table so the import library can read and write it
' through IAccountTransaction, with each property mapping onto a column of that row. The row and
' its owning ObjectsHome are passed in and kept. The home is only used when an account has to be
' found or created by name. Income and Outcome are thin subclasses that write the row's
' transaction type right after construction, so the type follows from which class wraps the row.
Imports OBVEVO.Data
Imports OBVEVO.Common.CS

Namespace OBVEVO.Interop
Public Class AccountTransaction
    Implements GALRIRIX.Economic.Objects.IAccountTransaction

    ''' <summary>
    ''' The wrapped row; every property reads and writes it directly, so changes land in whatever
    ''' dataset holds the row.
    ''' </summary>
    Protected _account_transaction As AccountDS.AccountTransactionRow
    ''' <summary>
    ''' Used only by the Account setter, to look up or add an account by name.
    ''' </summary>
    Protected _home As ObjectsHome
    Public Sub New(ByVal account_transaction As AccountDS.AccountTransactionRow, ByVal home As ObjectsHome)
        _account_transaction = account_transaction
        _home = home
    End Sub

    Public Sub Delete(t As BLL.ITransaction) Implements GALRIRIX.Economic.Objects.IAccountTransaction.Delete
    End Sub

    Public Sub StartEdit(t As BLL.ITransaction) Implements GALRIRIX.Economic.Objects.IAccountTransaction.StartEdit
    End Sub

    Public ReadOnly Property Type As Type Implements GALRIRIX.Economic.Objects.IAccountTransaction.Type
        Get
            ' Returns the runtime class, so an Income or Outcome wrapper reports its own type
            ' rather than AccountTransaction.
            Return Me.[GetType]()
        End Get
    End Property

    Public Property Note As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.Note
        Get
            Return _account_transaction.notes
        End Get
        Set(value As String)
            _account_transaction.notes = value
        End Set
    End Property
    ''' <summary>
    ''' Shares the category column with Category, so setting either one changes what both return.
    ''' </summary>
    Public Property GroupName As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.GroupName
        Get
            Return _account_transaction.category
        End Get
        Set(value As String)
            _account_transaction.category = value
        End Set
    End Property
    Public Property Amount As Double Implements GALRIRIX.Economic.Objects.IAccountTransaction.Amount
        Get
            Return CType(_account_transaction.amount, Double)
        End Get
        Set(value As Double)
            ' When the row's transaction_type is 2 the sign is flipped before storing: setting 150
            ' stores -150, and the getter then returns -150 as stored. The type must already be
            ' set when Amount is assigned; Income and Outcome set it in their constructors.
            If _account_transaction.transaction_type = 2 Then
                value = -value
            End If
            _account_transaction.amount = CType(value, Decimal)
        End Set
    End Property
    Public Property Contact As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.Contact
        Get
            Return _account_transaction.payer
        End Get
        Set(value As String)
            _account_transaction.payer = value
        End Set
    End Property
    Public Property DoumentNumber As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.DoumentNumber
        Get
            Return _account_transaction.docnum
        End Get
        Set(value As String)
            _account_transaction.docnum = value
        End Set
    End Property
    Public Property DocumentType As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.DocumentType
        Get
            Return _account_transaction.doctype
        End Get
        Set(value As String)
            _account_transaction.doctype = value
        End Set
    End Property
    Public Property DateDocument As Date Implements GALRIRIX.Economic.Objects.IAccountTransaction.DateDocument
        Get
            Return _account_transaction.transaction_date
        End Get
        Set(value As Date)
            ' Nothing for a Date is Date.MinValue, so any real date is stored, while an unset date
            ' is replaced with today's date at midnight.
            If value > Nothing Then
                _account_transaction.transaction_date = value
            Else
                _account_transaction.transaction_date = Date.Now.Date
            End If
        End Set
    End Property
    Public Property DateTransaction As Date Implements GALRIRIX.Economic.Objects.IAccountTransaction.DateTransaction
        Get
            Return _account_transaction.payment_date
        End Get
        Set(value As Date)
            ' Same rule as DateDocument: an unset date becomes today's date with the time part
            ' dropped.
            If value > Nothing Then
                _account_transaction.payment_date = value
            Else
                _account_transaction.payment_date = Date.Now.Date
            End If
        End Set
    End Property
    Public Property BasePayment As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.BasePayment
        Get
            Return _account_transaction.payment_basing
        End Get
        Set(value As String)
            _account_transaction.payment_basing = value
        End Set
    End Property
    Public Property Category As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.Category
        Get
            Return _account_transaction.category
        End Get
        Set(value As String)
            _account_transaction.category = value
        End Set
    End Property
    Public Property SubCategory As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.SubCategory
        Get
            Return _account_transaction.subcategory
        End Get
        Set(value As String)
            _account_transaction.subcategory = value
        End Set
    End Property
    Public Property DeptorAccount As Object Implements GALRIRIX.Economic.Objects.IAccountTransaction.DeptorAccount
        Get
            ' Reading always yields Nothing; only the setter has an effect, storing an id in
            ' deptor_account_id.
            Return Nothing
        End Get
        Set(value As Object)
            ' The exact-type test means a subclass of UIParameter, or any other object, is ignored
            ' and the column keeps its previous value.
            If value IsNot Nothing AndAlso value.GetType Is GetType(GALRIRIX.Economic.Import.UIParameter) Then
                _account_transaction.deptor_account_id = DirectCast(value, GALRIRIX.Economic.Import.UIParameter).Id
            End If
        End Set
    End Property
    Public Property Account As GALRIRIX.Economic.Import.UIParameter Implements GALRIRIX.Economic.Objects.IAccountTransaction.Account
        Get
            Return Nothing
        End Get
        Set(ByVal value As GALRIRIX.Economic.Import.UIParameter)
            ' An id that converts to a non-empty Guid is used as is; otherwise a non-empty name
            ' goes through ObjectsHome.CreateAccount, which returns a matching account or adds
            ' one, so the same name imported twice reuses one row. With neither an id nor a name,
            ' account_id is left unchanged.
            If value IsNot Nothing Then
                If CType(value.Id, Guid) <> Guid.Empty Then
                    _account_transaction.account_id = value.Id
                ElseIf Not String.IsNullOrEmpty(value.Name) Then
                    Dim account As AccountDS.AccountRow = _home.CreateAccount(value.Name)
                    _account_transaction.account_id = account.account_id
                End If
            End If
        End Set
    End Property


End Class

Public Class Income
    Inherits AccountTransaction
    Public Sub New(ByVal account_transaction As AccountDS.AccountTransactionRow, ByVal home As ObjectsHome)
        MyBase.New(account_transaction, home)
        ' Runs after the base constructor has stored the row. The Amount setter reads this column,
        ' so the type is in place before any amount is assigned.
        _account_transaction.transaction_type = CType(DBCommon.AccountTransactionType.atIncome, Integer)
    End Sub
End Class

Public Class Outcome
    Inherits AccountTransaction
    Public Sub New(ByVal account_transaction As AccountDS.AccountTransactionRow, ByVal home As ObjectsHome)
        MyBase.New(account_transaction, home)
        ' Same as Income, but writes the outcome type value.
        _account_transaction.transaction_type = CType(DBCommon.AccountTransactionType.atOutcome, Integer)
    End Sub
End Class
End Namespace
