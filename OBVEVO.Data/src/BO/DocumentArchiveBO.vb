Imports OBVEVO.Data.DocumentArchiveDSTableAdapters

Namespace BO

    ''' <summary>The documents generated in the procedures' actions (DocumentArchive).</summary>
    Public NotInheritable Class DocumentArchiveBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal fill As Func(Of DocumentArchiveTableAdapter, DocumentArchiveDS.DocumentArchiveDataTable, Integer)) As DocumentArchiveDS
            Dim result As New DocumentArchiveDS()
            fill(New DocumentArchiveTableAdapter(), result.DocumentArchive)
            For Each row As DocumentArchiveDS.DocumentArchiveRow In result.DocumentArchive
                If row.Isrow_idNull() Then row.row_id = row.id
            Next
            result.AcceptChanges()
            Return result
        End Function

        Public Shared Function GetByID(ByVal id As Guid) As DocumentArchiveDS
            Return Read(Function(a, t) a.FillById(t, id))
        End Function

        ''' <summary>The documents generated in an action of a procedure.</summary>
        Public Shared Function GetListByKeys(ByVal manProcId As Guid, ByVal actionId As Guid) As DocumentArchiveDS
            Return Read(Function(a, t) a.FillByKeys(t, manProcId, actionId))
        End Function

        ''' <summary>
        ''' Keeps a generated document: its file's bytes (compressed when zipped), the content of
        ''' the generation it came from, and returns its id.
        ''' </summary>
        Public Shared Function Insert(ByVal manProcId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByVal dateCreated As Date, ByVal lastUpdated As Date,
                                      ByVal documentName As String, ByVal documentType As Short, ByVal document As Byte(), ByVal generationData As Byte(), ByVal zipped As Boolean) As Guid
            Dim id As Guid = Guid.NewGuid()
            Call New DocumentArchiveTableAdapter().Insert(New Dictionary(Of String, Object) From {
                {"id", id}, {"row_id", id}, {"manproc_id", manProcId}, {"action_id", actionId}, {"document_id", documentId}, {"date_created", dateCreated},
                {"last_updated", lastUpdated}, {"document_name", documentName}, {"type", documentType}, {"document", document}, {"generation_data", generationData}, {"zipped_data", zipped}})
            Return id
        End Function

        Public Shared Sub Rename(ByVal id As Guid, ByVal name As String)
            Call New DocumentArchiveTableAdapter().Rename(id, name)
        End Sub

        Public Shared Sub Delete(ByVal id As Guid)
            Call New DocumentArchiveTableAdapter().DeleteById(id)
        End Sub

    End Class

End Namespace
