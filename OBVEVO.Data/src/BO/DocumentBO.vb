Imports OBVEVO.Data.DocumentDSTableAdapters
Imports OBVEVO.Data.DocumentGroupValuesDSTableAdapters

Namespace BO

    ''' <summary>The documents: system and user templates, their blanks and headers (Document).</summary>
    Public NotInheritable Class DocumentBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter() As DocumentTableAdapter
            Return New DocumentTableAdapter()
        End Function

        Private Shared Function Read(ByVal condition As String, ByVal ParamArray values As Object()) As DocumentDS
            Dim result As New DocumentDS()
            Adapter().FillWhere2(result.Document, condition, values)
            Return result
        End Function

        Public Shared Function GetById(ByVal documentId As Guid) As DocumentDS
            Return Read("D.document_id = @p0", documentId)
        End Function

        ''' <summary>A document's row, Nothing when there is none.</summary>
        Public Shared Function GetRowById(ByVal documentId As Guid) As DocumentDS.DocumentRow
            Return GetById(documentId).Document.FirstOrDefault()
        End Function

        Public Shared Function GetNameById(ByVal documentId As Guid) As String
            Dim row As DocumentDS.DocumentRow = GetRowById(documentId)
            Return If(row Is Nothing OrElse row.IsnameNull(), String.Empty, row.name)
        End Function

        Public Shared Function GetByName(ByVal name As String) As DocumentDS
            Return Read("D.name = @p0", name)
        End Function

        ''' <summary>The id of the document of that name (Guid.Empty for none).</summary>
        Public Shared Function GetIdByName(ByVal name As String) As Guid
            Dim found As DocumentDS = GetByName(name)
            Return If(found.Document.Count = 0, Guid.Empty, found.Document(0).document_id)
        End Function

        ''' <summary>The documents attached to an action of a procedure type.</summary>
        Public Shared Function GetDocListByAction(ByVal procedureId As Guid, ByVal actionId As Guid) As DocumentDS
            Return Read("D.document_id IN (SELECT AD.document_id FROM ActionDocument AS AD WHERE AD.procedure_id = @p0 AND AD.action_id = @p1)", procedureId, actionId)
        End Function

        ''' <summary>The headers of documents (the group "Шапки").</summary>
        Public Shared Function GetHeaders() As DocumentDS
            Dim result As New DocumentDS()
            Adapter().FillByGroupName(result.Document, "Шапки")
            Return result
        End Function

        Public Shared Sub Update(ByVal ds As DocumentDS)
            Adapter().Update(ds.Document)
        End Sub

        ''' <summary>The kind of meeting the documents of a group (or of a document's group) belong to.</summary>
        Public Shared Function GetAssemblyTypeByDocumentGroup(ByVal documentOrGroupId As Guid) As AssemblyType
            Dim groups As New List(Of Guid) From {documentOrGroupId}
            groups.AddRange(DocumentGroupValuesBO.GetByDocumentId(documentOrGroupId).DocumentGroupValues.Where(Function(r) Not r.Isdocumentgroup_idNull()).Select(Function(r) r.documentgroup_id))
            If groups.Any(Function(g) DocumentGroupBO.DocumentsOnBuildings.Contains(g)) Then Return AssemblyType.Builders
            If groups.Any(Function(g) DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(g)) Then Return AssemblyType.Workers
            If groups.Any(Function(g) DocumentGroupBO.DocumentsOnCommCreditors.Contains(g)) Then Return AssemblyType.Committee
            Return AssemblyType.Creditors
        End Function

        ''' <summary>A name no document has: the name itself, else with " (копия)" for a copy, then numbered.</summary>
        Public Shared Function GenerateNewTemplateName(ByVal name As String, ByVal maxNumber As Integer, ByVal isCopy As Boolean) As String
            Dim baseName As String = If(isCopy, name & " (копия)", name)
            If GetIdByName(baseName) = Guid.Empty Then Return baseName
            For number As Integer = 2 To maxNumber
                Dim candidate As String = baseName & " " & number
                If GetIdByName(candidate) = Guid.Empty Then Return candidate
            Next
            Return baseName & " " & Guid.NewGuid().ToString("N").Substring(0, 6)
        End Function

        ''' <summary>Adds a user's template (its file in the user's template folder) to a group and returns its id.</summary>
        Public Shared Function CreateTemplate(ByVal name As String, ByVal templateFile As String, ByVal description As String, ByVal groupId As Guid, ByVal onBlank As Boolean,
                                              ByVal blankId As Guid, ByVal extend As String, ByVal custom As Boolean, ByVal mailType As String) As Guid
            Dim ds As New DocumentDS()
            Dim row As DocumentDS.DocumentRow = ds.Document.NewDocumentRow()
            row.document_id = Guid.NewGuid()
            row.name = name
            row.template = templateFile
            row.type = DBCommon.DocumentType.Template
            FillTemplate(row, description, onBlank, blankId, extend, custom, mailType)
            ds.Document.AddDocumentRow(row)
            Update(ds)
            If groupId <> Guid.Empty Then Call New DocumentGroupValuesTableAdapter().Insert(row.document_id, groupId)
            Return row.document_id
        End Function

        Public Shared Sub UpdateTemplate(ByVal documentId As Guid, ByVal name As String, ByVal description As String, ByVal groupId As Guid, ByVal onBlank As Boolean,
                                         ByVal blankId As Guid, ByVal extend As String, ByVal custom As Boolean, ByVal mailType As String)
            Dim ds As DocumentDS = GetById(documentId)
            If ds.Document.Count = 0 Then Return
            ds.Document(0).name = name
            FillTemplate(ds.Document(0), description, onBlank, blankId, extend, custom, mailType)
            Update(ds)
            If groupId <> Guid.Empty Then
                Dim groups As New DocumentGroupValuesTableAdapter()
                If groups.SetGroup(documentId, groupId) = 0 Then groups.Insert(documentId, groupId)
            End If
        End Sub

        Private Shared Sub FillTemplate(ByVal row As DocumentDS.DocumentRow, ByVal description As String, ByVal onBlank As Boolean, ByVal blankId As Guid, ByVal extend As String, ByVal custom As Boolean, ByVal mailType As String)
            row.description = description
            row.onblank = onBlank
            If onBlank AndAlso blankId <> Guid.Empty Then row.blank_id = blankId Else row.Setblank_idNull()
            row.extend = extend
            row.custom = custom
            row.mail_type = mailType
        End Sub

        ''' <summary>Takes a template out of the lists, or back.</summary>
        Public Shared Sub ExcludeDoc(ByVal documentId As Guid, ByVal excluded As Boolean)
            Adapter().UpdateColumns(documentId, {"excluded"}, excluded)
        End Sub

        ''' <summary>
        ''' Whether a user's document can be removed: not when documents were generated from it in
        ''' procedures; errorFilename then names a file listing them.
        ''' </summary>
        Public Shared Function RemoveUserDocument(ByVal documentId As Guid, ByRef errorFilename As String) As Boolean
            Dim used As New DataTable()
            Call New BOQuery().Fill(used, "SELECT DA.document_name, DA.date_created, MP.manproc_id FROM DocumentArchive AS DA LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = DA.manproc_id" &
                " WHERE DA.document_id = @p0 ORDER BY DA.date_created", documentId)
            If used.Rows.Count = 0 Then Return True
            errorFilename = IO.Path.Combine(IO.Path.GetTempPath(), "document-" & documentId.ToString("N") & ".log")
            IO.File.WriteAllLines(errorFilename, {"Документ использован в сформированных документах процедур:"}.Concat(
                used.Rows.Cast(Of DataRow)().Select(Function(r) String.Format("{0} от {1:dd.MM.yyyy}", r("document_name"), r("date_created")))))
            Return False
        End Function

        ''' <summary>Deletes a document with its groups, actions and parameters.</summary>
        Public Shared Sub Delete(ByVal documentId As Guid)
            Dim query As New BOQuery()
            For Each table As String In {"DocumentGroupValues", "ActionDocument", "DocumentParams", "Document"}
                query.Run("DELETE FROM " & table & " WHERE document_id = @p0", documentId)
            Next
        End Sub

    End Class

End Namespace
