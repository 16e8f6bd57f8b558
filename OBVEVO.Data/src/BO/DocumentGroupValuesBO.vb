Imports OBVEVO.Data.DocumentGroupValuesDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The documents of the groups of templates with the actions they are attached to
    ''' (DocumentGroupValues read with Document, DocumentGroup, ActionDocument, ActionList): the
    ''' lists of the template catalog.
    ''' </summary>
    Public NotInheritable Class DocumentGroupValuesBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal condition As String, ByVal ParamArray values As Object()) As DocumentGroupValuesDS
            Dim result As New DocumentGroupValuesDS()
            Call New DocumentGroupValuesTableAdapter().FillWhere2(result.DocumentGroupValues, condition, values)
            Return result
        End Function

        ''' <summary>The catalog's condition: excluded templates only when asked, names containing a text when one is given (@p0).</summary>
        Private Shared Function Catalog(ByVal condition As String, ByVal withExcluded As Boolean) As String
            Return "(COALESCE(CAST(@p0 AS text), '') = '' OR LOWER(D.name) LIKE '%' || LOWER(CAST(@p0 AS text)) || '%')" & If(withExcluded, "", " AND D.excluded IS NOT TRUE") & If(String.IsNullOrEmpty(condition), "", " AND " & condition)
        End Function

        Public Shared Function GetAll() As DocumentGroupValuesDS
            Return Read(Nothing)
        End Function

        Public Shared Function GetByDocumentId(ByVal documentId As Guid) As DocumentGroupValuesDS
            Return Read("DG.document_id = @p0", documentId)
        End Function

        ''' <summary>A document's first group row, Nothing when it has none.</summary>
        Public Shared Function GetRowByDocumentId(ByVal documentId As Guid) As DocumentGroupValuesDS.DocumentGroupValuesRow
            Return GetByDocumentId(documentId).DocumentGroupValues.FirstOrDefault()
        End Function

        Public Shared Function GetByDocumentIdAndActionID(ByVal documentId As Guid, ByVal actionId As Guid) As DocumentGroupValuesDS
            Return Read("DG.document_id = @p0 AND AD.action_id = @p1", documentId, actionId)
        End Function

        ''' <summary>The templates of a group for a procedure type (its own and those of its system type).</summary>
        Public Shared Function GetTemplatesByGroupID(ByVal procedureId As Guid, ByVal groupId As Guid) As DocumentGroupValuesDS
            Return Read("DG.documentgroup_id = @p0 AND (AD.procedure_id IS NULL OR AD.procedure_id = @p1 OR AD.procedure_id = @p2) AND D.excluded IS NOT TRUE",
                        groupId, procedureId, ManagerProcedureBO.DefineParentId(procedureId))
        End Function

        ''' <summary>The templates of the catalog, through a text when one is given.</summary>
        Public Shared Function GetTemplates(ByVal withExcluded As Boolean) As DocumentGroupValuesDS
            Return Read(Catalog(Nothing, withExcluded), CObj(Nothing))
        End Function

        Public Shared Function GetTemplates(ByVal text As String, ByVal withExcluded As Boolean) As DocumentGroupValuesDS
            Return Read(Catalog(Nothing, withExcluded), text)
        End Function

        ''' <summary>The user's templates (custom) or the system ones.</summary>
        Public Shared Function GetTemplatesByCustomDoc(ByVal custom As Boolean, ByVal withExcluded As Boolean, ByVal text As String) As DocumentGroupValuesDS
            Return Read(Catalog("COALESCE(D.custom, FALSE) = @p1", withExcluded), text, custom)
        End Function

        ''' <summary>The templates attached to no action.</summary>
        Public Shared Function GetUnlinkedTemplates(ByVal withExcluded As Boolean, ByVal text As String) As DocumentGroupValuesDS
            Return Read(Catalog("AD.action_id IS NULL", withExcluded), text)
        End Function

        ''' <summary>
        ''' The templates of the actions of a procedure type (and of its system type when asked);
        ''' the documents of the meetings of participants of construction only when asked.
        ''' </summary>
        Public Shared Function GetTemplatesByProcedureID(ByVal procedureId As Guid, ByVal withSystemType As Boolean, ByVal withExcluded As Boolean, ByVal withBuildings As Boolean, ByVal text As String) As DocumentGroupValuesDS
            Dim result As DocumentGroupValuesDS = Read(Catalog("(AD.procedure_id = @p1 OR AD.procedure_id = @p2)", withExcluded), text, procedureId, If(withSystemType, ManagerProcedureBO.DefineParentId(procedureId), procedureId))
            If Not withBuildings Then
                For Each row As DocumentGroupValuesDS.DocumentGroupValuesRow In result.DocumentGroupValues.Where(Function(r) Not r.Isdocumentgroup_idNull() AndAlso DocumentGroupBO.DocumentsOnBuildings.Contains(r.documentgroup_id)).ToList()
                    result.DocumentGroupValues.RemoveDocumentGroupValuesRow(row)
                Next
            End If
            Return result
        End Function

        ''' <summary>The names of the blanks documents are printed on (the group "Бланки").</summary>
        Public Shared Function GetBlankNames() As ArrayList
            Dim blanks As New DocumentDS()
            Call New DocumentDSTableAdapters.DocumentTableAdapter().FillByGroupName(blanks.Document, "Бланки")
            Return New ArrayList(blanks.Document.Where(Function(r) Not r.IsnameNull()).Select(Function(r) r.name).ToList())
        End Function

        ''' <summary>Leaves one row per document (per document and action when grouped by action).</summary>
        Public Shared Sub RemoveDuplicateDocuments(ByVal ds As DocumentGroupValuesDS, ByVal byAction As Boolean)
            Dim seen As New HashSet(Of String)
            For Each row As DocumentGroupValuesDS.DocumentGroupValuesRow In ds.DocumentGroupValues.ToList()
                Dim key As String = row.document_id.ToString() & If(byAction AndAlso Not row.Isaction_idNull(), "|" & row.action_id.ToString(), "")
                If Not seen.Add(key) Then ds.DocumentGroupValues.RemoveDocumentGroupValuesRow(row)
            Next
            ds.DocumentGroupValues.AcceptChanges()
        End Sub

    End Class

End Namespace
