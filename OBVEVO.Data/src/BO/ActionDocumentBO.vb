Imports OBVEVO.Data.ActionDocumentDSTableAdapters

Namespace BO

    ''' <summary>The documents of the actions of the procedure types (ActionDocument).</summary>
    Public NotInheritable Class ActionDocumentBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As ActionDocumentDS
            Dim result As New ActionDocumentDS()
            Call New ActionDocumentTableAdapter() With {.Transaction = transaction}.FillWhere2(result.ActionDocument, condition, values)
            Return result
        End Function

        Public Shared Function GetAll() As ActionDocumentDS
            Return Read(Nothing, Nothing)
        End Function

        ''' <summary>The actions a document belongs to.</summary>
        Public Shared Function GetByDocumentId(ByVal documentId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ActionDocumentDS
            Return Read(transaction, "AD.document_id = @p0", documentId)
        End Function

        ''' <summary>The actions of a procedure type (or of its system type) a document belongs to.</summary>
        Public Shared Function GetByDocumentAndProcedure(ByVal procedureId As Guid, ByVal documentId As Guid) As ActionDocumentDS
            Return Read(Nothing, "AD.document_id = @p0 AND AD.procedure_id IN (@p1, @p2)", documentId, procedureId, ManagerProcedureBO.DefineParentId(procedureId))
        End Function

        ''' <summary>The documents of an action of a procedure type.</summary>
        Public Shared Function GetByAction(ByVal procedureId As Guid, ByVal actionId As Guid) As ActionDocumentDS
            Return Read(Nothing, "AD.procedure_id = @p0 AND AD.action_id = @p1", procedureId, actionId)
        End Function

        Public Shared Sub Insert(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByVal custom As Boolean)
            Call New ActionDocumentTableAdapter().Insert(procedureId, actionId, documentId, custom)
        End Sub

        ''' <summary>
        ''' Adds a document to an action of a procedure type; False (and message tells) when the
        ''' action already has it.
        ''' </summary>
        Public Shared Function AddDocumentToAction(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByRef message As String) As Boolean
            If GetByAction(procedureId, actionId).ActionDocument.Any(Function(r) r.document_id = documentId) Then
                message = "Документ уже включён в мероприятие"
                Return False
            End If
            Insert(procedureId, actionId, documentId, True)
            message = "Документ включён в мероприятие"
            Return True
        End Function

        Public Shared Sub Delete(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid)
            Call New ActionDocumentTableAdapter().Delete(procedureId, actionId, documentId)
        End Sub

    End Class

End Namespace
