Namespace DocumentArchiveDSTableAdapters

    ''' <summary>
    ''' Reads and writes the documents generated in procedures (DocumentArchive rows: the file's
    ''' bytes in document, zipped_data when they are compressed, row_id = id).
    ''' </summary>
    Public Class DocumentArchiveTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DocumentArchive", "SELECT DA.* FROM DocumentArchive AS DA", "id")
        End Sub

        Public Function FillById(ByVal table As DocumentArchiveDS.DocumentArchiveDataTable, ByVal id As Guid) As Integer
            Return FillWhere(table, "DA.id = @p0", id)
        End Function

        Public Function FillByKeys(ByVal table As DocumentArchiveDS.DocumentArchiveDataTable, ByVal manProcId As Guid, ByVal actionId As Guid) As Integer
            Return FillWhere(table, "DA.manproc_id = @p0 AND DA.action_id = @p1 ORDER BY DA.date_created", manProcId, actionId)
        End Function

        Public Function Insert(ByVal values As Dictionary(Of String, Object)) As Integer
            Return Execute("INSERT INTO DocumentArchive (" & String.Join(", ", values.Keys) & ") VALUES (" & String.Join(", ", values.Keys.Select(Function(k, i) "@p" & i)) & ")", values.Values.ToArray())
        End Function

        Public Function Rename(ByVal id As Guid, ByVal name As String) As Integer
            Return Execute("UPDATE DocumentArchive SET document_name = @p0, last_updated = @p1 WHERE id = @p2", name, Date.Now, id)
        End Function

        Public Function DeleteById(ByVal id As Guid) As Integer
            Return Execute("DELETE FROM DocumentArchive WHERE id = @p0", id)
        End Function

    End Class

End Namespace
