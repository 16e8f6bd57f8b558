Namespace BO

    ''' <summary>The values the parameters took in the documents generated in the procedures (DocumentParamValues).</summary>
    Public NotInheritable Class DocumentParamValuesBO

        Private Sub New()
        End Sub

        ''' <summary>Adds to the data set the values of a parameter of a document generated in an action of the procedure, newest first.</summary>
        Public Shared Sub GetByParam(ByVal manProcId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByVal paramId As Guid, ByVal ds As DocumentParamValuesDS)
            Call New DocumentParamValuesDSTableAdapters.DocumentParamValuesTableAdapter().FillByParam(ds.DocumentParamValues, manProcId, actionId, documentId, paramId)
        End Sub

    End Class

End Namespace
