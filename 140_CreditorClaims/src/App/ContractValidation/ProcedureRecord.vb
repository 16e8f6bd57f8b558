Namespace App.ContractValidation
''' <summary>
''' One procedure of the court-documents page's procedure list, as JSON. Written from its caller
''' (CourtDocumentsForm.ManagerProcedureItem.ToResult).
''' </summary>
Public Class ProcedureRecord(Of TId, TDebtor, TProcedure, TVerdict, TClosed)

    Public Property manprocId As TId
    Public Property debtorName As TDebtor
    Public Property procedureName As TProcedure
    Public Property verdictDefId As TVerdict
    Public Property closed As TClosed

    Public Sub New(ByVal id As TId, ByVal debtor As TDebtor, ByVal procedure As TProcedure, ByVal verdict As TVerdict, ByVal isClosed As TClosed)
        manprocId = id
        debtorName = debtor
        procedureName = procedure
        verdictDefId = verdict
        closed = isClosed
    End Sub

End Class
End Namespace
