Namespace BO

    ''' <summary>The documents of the actions of the current procedure, for the documents view (ViewDocumentsDS).</summary>
    Public NotInheritable Class ViewDocumentsBO

        Private Sub New()
        End Sub

        ''' <summary>By group of documents.</summary>
        Public Shared Function GetByGroup(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid) As ViewDocumentsDS
            Dim result As New ViewDocumentsDS()
            Call New ViewDocumentsDSTableAdapters.ViewDocumentsTableAdapter().FillByProcedure(result.ViewDocuments, managerId, procedureId, deptorId, "G.name, D.name")
            Return result
        End Function

        ''' <summary>By action, in the order of the actions.</summary>
        Public Shared Function GetByAction(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid) As ViewDocumentsDS
            Dim result As New ViewDocumentsDS()
            Call New ViewDocumentsDSTableAdapters.ViewDocumentsTableAdapter().FillByProcedure(result.ViewDocuments, managerId, procedureId, deptorId, "A.priority, A.name, D.name")
            Return result
        End Function

    End Class

End Namespace
