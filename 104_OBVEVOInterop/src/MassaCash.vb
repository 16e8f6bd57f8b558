' Cash item for the import wizard: a MassaBase row placed in the CashAssets system group, with
' amount, currency, cash type and bank mapped onto item_sum, valuta, type6 and bank.
Imports OBVEVO.Data

Namespace OBVEVO.Interop
    Public Class MassaCash
        Inherits OBVEVO.Interop.MassaBase
        Implements Economic.Objects.IMassaCash

        Public Sub New(transaction As ItemListDS.ItemListRow, ByVal manproc_id As Guid)
            MyBase.new(transaction, manproc_id)

            ' Assigned after MyBase.New has reset the row, which fixes the group for every cash
            ' item.
            _transaction.group_id = OBVEVO.Data.DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)
        End Sub

        Public Property Amount As Double Implements Economic.Objects.IMassaCash.Amount
            Get
                Return _transaction.item_sum
            End Get
            Set(value As Double)
                _transaction.item_sum = value
            End Set
        End Property

        Public Property QuantityUnit As String Implements Economic.Objects.IMassaCash.QuantityUnit
            Get
                Return _transaction.valuta
            End Get
            Set(value As String)
                _transaction.valuta = value
            End Set
        End Property

        Public Property TypeCash As Integer Implements Economic.Objects.IMassaCash.TypeCash
            Get
                Return _transaction.type6
            End Get
            Set(value As Integer)
                _transaction.type6 = value
            End Set
        End Property

        ''' <summary>
        ''' The getter always returns Nothing. The setter accepts only an object whose exact type is
        ''' UIParameter and stores its Id in bank; anything else, including Nothing or a subclass,
        ''' is ignored.
        ''' </summary>
        Public Property Bank As Object Implements Economic.Objects.IMassaCash.Bank
            Get
                Return Nothing
            End Get
            Set(value As Object)
                If value IsNot Nothing AndAlso value.GetType Is GetType(Economic.Import.UIParameter) Then

                    _transaction.bank = CType(value, Economic.Import.UIParameter).Id
                End If
            End Set
        End Property

    End Class
End Namespace
