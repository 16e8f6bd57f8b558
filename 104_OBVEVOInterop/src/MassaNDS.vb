' NDS entry for the import wizard: a MassaBase ItemList row fixed to the NDS system group after
' the base defaults are applied, with Amount mapped to item_sum.
Imports OBVEVO.Data

Namespace OBVEVO.Interop
    Public Class MassaNDS
        Inherits OBVEVO.Interop.MassaBase
        Implements GALRIRIX.Economic.Objects.IMassaNDS


        Public Sub New(transaction As ItemListDS.ItemListRow, manproc_id As Guid)
            MyBase.new(transaction, manproc_id)

            _transaction.group_id = OBVEVO.Data.DBCommon.GetGuid(DBCommon.SystemItemGroups.NDS)
        End Sub
        ''' <summary>
        ''' Starts at 0 from the MassaBase defaults until it is set.
        ''' </summary>
        Public Property Amount As Double Implements GALRIRIX.Economic.Objects.IMassaNDS.Amount
            Get
                Return _transaction.item_sum
            End Get
            Set(value As Double)
                _transaction.item_sum = value
            End Set
        End Property
    End Class
End Namespace
