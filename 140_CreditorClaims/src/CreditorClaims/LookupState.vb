' Lookup view state that reads the debtor and procedure ids from the current grid row, returning
' Guid.Empty when no row is set.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class LookupState
    Inherits BaseState

    ''' <summary>
    ''' Set from outside; both properties read it on every call.
    ''' </summary>
    Public _currentRow As Xceed.Grid.DataRow
    Public ReadOnly Property DebtorID() As Guid
        Get
            If _currentRow Is Nothing Then Return Guid.Empty
            ' CType throws if the cell does not hold a Guid, for example DBNull.
            Return CType(_currentRow.Cells("deptor_id").Value, Guid)
        End Get
    End Property

    Public ReadOnly Property ProcedureID() As Guid
        Get
            If _currentRow Is Nothing Then Return Guid.Empty
            Return CType(_currentRow.Cells("procedure_id").Value, Guid)
        End Get
    End Property

    Public Sub New(ByVal ownerView As IView)
        MyBase.New(ownerView)
    End Sub

End Class
End Namespace
