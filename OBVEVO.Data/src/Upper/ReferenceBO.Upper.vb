Namespace BO

    ''' <summary>The documents of the actions of the procedure types (ActionDocument rows).</summary>
    Partial Public NotInheritable Class ActionDocumentBO

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As UpperTableAdapter
            Return New UpperTableAdapter("ActionDocument", "SELECT AD.* FROM ActionDocument AS AD", "procedure_id", "action_id", "document_id") With {.Transaction = transaction}
        End Function

        Public Shared Function GetAll() As ActionDocumentDS
            Dim result As New ActionDocumentDS()
            Adapter().Fill(result.ActionDocument, Nothing)
            Return result
        End Function

        ''' <summary>The actions a document belongs to.</summary>
        Public Shared Function GetByDocumentId(ByVal documentId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ActionDocumentDS
            Dim result As New ActionDocumentDS()
            Adapter(transaction).Fill(result.ActionDocument, "AD.document_id = @p0", documentId)
            Return result
        End Function

        ''' <summary>
        ''' Adds the document to the action of the procedure type; message tells what happened (the
        ''' document was added, or the action already had it, which adds nothing).
        ''' </summary>
        Public Shared Sub AddDocumentToAction(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByRef message As String)
            Dim result As New ActionDocumentDS()
            Dim adapter As UpperTableAdapter = BO.ActionDocumentBO.Adapter()
            adapter.Fill(result.ActionDocument, "AD.procedure_id = @p0 AND AD.action_id = @p1 AND AD.document_id = @p2", procedureId, actionId, documentId)
            If result.ActionDocument.Count > 0 Then
                message = "Документ уже включён в мероприятие"
                Return
            End If
            adapter.Run("INSERT INTO ActionDocument (procedure_id, action_id, document_id) VALUES (@p0, @p1, @p2)", procedureId, actionId, documentId)
            message = "Документ включён в мероприятие"
        End Sub

    End Class

    ''' <summary>The objects under construction of builder debtors (Building rows).</summary>
    Partial Public NotInheritable Class BuildingBO

        Private Shared Function Adapter() As UpperTableAdapter
            Return New UpperTableAdapter("Building", "SELECT B.* FROM Building AS B", "building_id")
        End Function

        Public Shared Function GetAll() As BuildingDS
            Dim result As New BuildingDS()
            Adapter().Fill(result.Building, "ORDER BY B.name")
            Return result
        End Function

        Public Shared Sub Update(ByVal ds As BuildingDS)
            Adapter().Update(ds.Building)
        End Sub

    End Class

End Namespace
