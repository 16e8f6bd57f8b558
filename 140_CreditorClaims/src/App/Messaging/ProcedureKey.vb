Namespace App.Messaging
''' <summary>
''' The procedure a court-documents page works on, as JSON: its id, the court's verdict id and the
''' name of its court contact. Written from its caller (CourtDocumentsForm.GetProcedureInfo).
''' </summary>
Public Class ProcedureKey(Of TId, TVerdict, TName)

    Public Property manProcId As TId
    Public Property verdictDefId As TVerdict
    Public Property contactName As TName

    Public Sub New(ByVal id As TId, ByVal verdict As TVerdict, ByVal name As TName)
        manProcId = id
        verdictDefId = verdict
        contactName = name
    End Sub

End Class
End Namespace
