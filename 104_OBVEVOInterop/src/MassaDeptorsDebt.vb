' Adapter that presents a DeptorsDebt row as an IMassaDeptorsDebt for the import wizard. The
' constructor binds the row to the manproc and resets it to defaults, after which each property
' reads or writes one row column. Several setters normalise their input: Nothing becomes an empty
' string or a dash, a missing date is ignored, and Name always reads empty and ignores writes.
Imports OBVEVO.Data

Namespace OBVEVO.Interop
Public Class MassaDeptorsDebt
    Implements GALRIRIX.Economic.Objects.IMassaDeptorsDebt

    ''' <summary>
    ''' The row is supplied by the caller, and all properties read and write it directly.
    ''' </summary>
    Protected _transaction As Data.DeptorsDebtDS.DeptorsDebtRow
    Protected _manproc_id As Guid

    Public Sub New(transaction As DeptorsDebtDS.DeptorsDebtRow, manproc_id As Guid)
        _transaction = transaction
        _manproc_id = manproc_id

        ' Defaults are applied once, at construction, so a new row starts with debt number 1, a
        ' zero sum and status 0.
        SetDefaultValues(_transaction)
    End Sub

    Protected Sub SetDefaultValues(transaction As OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow)

        transaction.manproc_id = _manproc_id

        transaction.price_sold = 0
        transaction.item_sold = False

        ' EnsureDebtNumber replaces only null or non-positive numbers, so this default of 1 is
        ' kept at commit unless Number is set.
        transaction.DebtNumber = 1

        transaction.DebitorName = String.Empty
        transaction.DebitorAddress = String.Empty

        transaction.Summ = 0

        transaction.DebtStatus = 0
    End Sub

    ''' <summary>
    ''' Delete and StartEdit have empty bodies; the transaction passed in is not used.
    ''' </summary>
    Public Sub Delete(t As OBVEVO.Common.CS.BLL.ITransaction) Implements GALRIRIX.Economic.Objects.IMassa.Delete
    End Sub

    Public Sub StartEdit(t As OBVEVO.Common.CS.BLL.ITransaction) Implements GALRIRIX.Economic.Objects.IMassa.StartEdit
    End Sub

    Public ReadOnly Property Type As Type Implements GALRIRIX.Economic.Objects.IMassa.Type
        Get
            Return Me.GetType
        End Get
    End Property

    Public Property Note As String Implements GALRIRIX.Economic.Objects.IMassa.Note
        Get
            Return _transaction.comment
        End Get
        Set(value As String)
            _transaction.comment = value
        End Set
    End Property

    Public Property GroupName As String Implements GALRIRIX.Economic.Objects.IMassa.GroupName
        Get
            Return _transaction.comment
        End Get
        Set(value As String)
            _transaction.comment = value
        End Set
    End Property

    ''' <summary>
    ''' Always reads as an empty string and discards writes; the debtor's name is held by Debitor.
    ''' </summary>
    Public Property Name As String Implements GALRIRIX.Economic.Objects.IMassa.Name
        Get
            Return String.Empty
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' No range check is made here; a value of 0 or less on the first row is renumbered later by
    ''' EnsureDebtNumber.
    ''' </summary>
    Public Property Number As Integer Implements Economic.Objects.IMassaDeptorsDebt.Number
        Get
            Return _transaction.DebtNumber
        End Get
        Set(value As Integer)
            _transaction.DebtNumber = value
        End Set
    End Property

    Public Property Amount As Double Implements Economic.Objects.IMassaDeptorsDebt.Amount
        Get
            Return _transaction.Summ
        End Get
        Set(value As Double)
            _transaction.Summ = value
        End Set
    End Property

    Public Property AssessedValue As Double Implements Economic.Objects.IMassaDeptorsDebt.AssessedValue
        Get
            Return _transaction.DebtValue
        End Get
        Set(value As Double)
            _transaction.DebtValue = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Nothing leaves the stored DebtDate unchanged instead of clearing it.
    ''' </summary>
    Public Property [Date] As Date? Implements Economic.Objects.IMassaDeptorsDebt.Date
        Get
            Return _transaction.DebtDate
        End Get
        Set(value As Date?)
            If value.HasValue Then
                _transaction.DebtDate = value.Value
            End If
        End Set
    End Property

    Public Property Debitor As String Implements Economic.Objects.IMassaDeptorsDebt.Debitor
        Get
            Return _transaction.DebitorName
        End Get
        Set(value As String)
            ' Nothing becomes an empty string, the same value SetDefaultValues uses.
            If value Is Nothing Then
                _transaction.DebitorName = String.Empty
            Else
                _transaction.DebitorName = value
            End If
        End Set
    End Property

    Public Property DebitorAddress As String Implements Economic.Objects.IMassaDeptorsDebt.DebitorAddress
        Get
            Return _transaction.DebitorAddress
        End Get
        Set(value As String)
            ' Both Nothing and an empty string are stored as a dash, so a blank address cell still
            ' gives a non-empty DebitorAddress. Until this setter runs, the default from
            ' SetDefaultValues stays empty.
            If String.IsNullOrEmpty(value) Then
                _transaction.DebitorAddress = "-"
            Else
                _transaction.DebitorAddress = value
            End If
        End Set
    End Property

    Public Property INN As String Implements Economic.Objects.IMassaDeptorsDebt.INN
        Get
            Return _transaction.inn
        End Get
        Set(value As String)
            _transaction.inn = value
        End Set
    End Property

    Public Property IsExclude As Boolean Implements Economic.Objects.IMassaDeptorsDebt.IsExclude
        Get
            Return _transaction.item_exclude
        End Get
        Set(value As Boolean)
            _transaction.item_exclude = value
        End Set
    End Property
End Class
End Namespace
