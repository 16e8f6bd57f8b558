Imports OBVEVO.Data.ParamsDSTableAdapters

Namespace BO

    ''' <summary>The parameters of the document templates (DocumentParams with Params).</summary>
    Public NotInheritable Class ParamBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll() As ParamsDS
            Dim result As New ParamsDS()
            Call New ParamsTableAdapter().Fill(result.Params)
            Return result
        End Function

        ''' <summary>The parameters of a document.</summary>
        Public Shared Function GetById(ByVal documentId As Guid) As ParamsDS
            Dim result As New ParamsDS()
            Call New ParamsTableAdapter().FillByDocumentId(result.Params, documentId)
            Return result
        End Function

        ''' <summary>A parameter itself.</summary>
        Public Shared Function GetByParamId(ByVal paramId As Guid) As ParamsDS
            Dim result As New ParamsDS()
            Call New ParamsTableAdapter().FillParams(result.Params, "P.param_id = @p0", paramId)
            Return result
        End Function

        ''' <summary>A parameter by the id a document row keeps as text (r_name, r_addr).</summary>
        Public Shared Function GetByParamId(ByVal paramId As String) As ParamsDS
            Return GetByParamId(New Guid(paramId))
        End Function

        ''' <summary>
        ''' The parameters a generated document uses: those the condition on param_id names (the
        ''' generator's "param_id = '{…}' OR …"), as parameters of the document.
        ''' </summary>
        Public Shared Function GetBySetQuery(ByVal documentId As Guid, ByVal paramCondition As String) As ParamsDS
            Dim result As New ParamsDS()
            Call New ParamsTableAdapter().FillParams(result.Params, paramCondition.Replace("param_id", "P.param_id"))
            For Each row As ParamsDS.ParamsRow In result.Params
                row.document_id = documentId
            Next
            result.AcceptChanges()
            Return result
        End Function

    End Class

End Namespace
