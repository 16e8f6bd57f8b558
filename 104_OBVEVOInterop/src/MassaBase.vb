' Adapter that exposes an ItemList row as an IMassa for the import wizard. The constructor binds
' the row to the manproc and resets its defaults, and each property reads or writes one row column
' directly. Derived classes set their own group and map extra columns on the same row.
Imports OBVEVO.Data

Namespace OBVEVO.Interop

Public Class MassaBase
    Implements GALRIRIX.Economic.Objects.IMassa

#Region "Members"

    ''' <summary>
    ''' The row is supplied by the caller, and every property writes straight into it, so changes
    ''' reach its DataSet at once.
    ''' </summary>
    Protected _transaction As ItemListDS.ItemListRow
    Protected _manproc_id As Guid

#End Region

#Region "Constructors"

    Public Sub New(transaction As ItemListDS.ItemListRow, manproc_id As Guid)
        _transaction = transaction
        _manproc_id = manproc_id

        ' Runs inside the base constructor, so derived constructors, which set group_id
        ' afterwards, start from a reset row.
        SetDefaultValues(_transaction)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Prices, sum and tag are zeroed and the sold flag is cleared, so an import only has to set
    ''' the columns its sheet supplies.
    ''' </summary>
    Protected Sub SetDefaultValues(transaction As OBVEVO.Data.ItemListDS.ItemListRow)

        transaction.manproc_id = _manproc_id
        transaction.name = ""

        transaction.price_balance = 0
        transaction.price_estimation = 0
        transaction.price_permanent = 0
        transaction.price_sold = 0
        transaction.item_sold = False
        transaction.item_sum = 0
        transaction.tag = 0
    End Sub

#End Region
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

    Public Property Name As String Implements GALRIRIX.Economic.Objects.IMassa.Name
        Get
            Return _transaction.name
        End Get
        Set(value As String)
            ' A Nothing value is stored as an empty string instead of being passed to the row.
            If value Is Nothing Then
                _transaction.name = String.Empty
            Else
                _transaction.name = value
            End If

        End Set
    End Property

    Public Property Number As Integer Implements GALRIRIX.Economic.Objects.IMassa.Number
        Get
            Return _transaction.item_number
        End Get
        Set(value As Integer)
            ' Convert.ToInt16 throws for values outside -32768..32767, and the empty Catch then
            ' keeps the previous item_number; for example, 40000 leaves the number unchanged.
            Try
                _transaction.item_number = Convert.ToInt16(value)
            Catch : End Try

        End Set
    End Property
End Class
End Namespace
