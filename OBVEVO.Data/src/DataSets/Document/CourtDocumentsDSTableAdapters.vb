Namespace CourtDocumentsDSTableAdapters

    ''' <summary>
    ''' Reads and writes the court acts of the procedures (CourtDocuments rows; file_path is kept
    ''' relative to the file store root when the act lies in the store).
    ''' </summary>
    Public Class CourtDocumentsTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("CourtDocuments", "SELECT CD.* FROM CourtDocuments AS CD", "id")
        End Sub

        ''' <summary>The acts that meet a condition on CD (values @p0 …), by publication date.</summary>
        Public Function FillWhere2(ByVal table As CourtDocumentsDS.CourtDocumentsDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(condition), "", condition & " ") & "ORDER BY CD.publish_date", values)
        End Function

        Public Function CountByManProcId(ByVal manProcId As Guid) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM CourtDocuments WHERE manproc_id = @p0", manProcId))
        End Function

        Public Function MaxCaseBookDate(ByVal manProcId As Guid) As Object
            Return Scalar("SELECT MAX(publish_date) FROM CourtDocuments WHERE manproc_id = @p0 AND casebook_doc_id IS NOT NULL", manProcId)
        End Function

        Public Function DeleteById(ByVal id As Guid) As Integer
            Return Execute("DELETE FROM CourtDocuments WHERE id = @p0", id)
        End Function

    End Class

End Namespace
