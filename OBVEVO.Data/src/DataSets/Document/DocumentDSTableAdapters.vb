Namespace DocumentDSTableAdapters

    ''' <summary>
    ''' Reads and writes the documents: the system and user templates, blanks and headers
    ''' (Document rows; custom marks the user's, excluded those taken out of the lists).
    ''' </summary>
    Public Class DocumentTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Document", "SELECT D.* FROM Document AS D", "document_id")
        End Sub

        ''' <summary>The documents that meet a condition on D (values @p0 …), by name.</summary>
        Public Function FillWhere2(ByVal table As DocumentDS.DocumentDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition & " ORDER BY D.name", values)
        End Function

        ''' <summary>The documents of a named group of documents (Бланки, Шапки …).</summary>
        Public Function FillByGroupName(ByVal table As DocumentDS.DocumentDataTable, ByVal groupName As String) As Integer
            Return FillWhere2(table, "D.document_id IN (SELECT DG.document_id FROM DocumentGroupValues AS DG INNER JOIN DocumentGroup AS G ON G.documentgroup_id = DG.documentgroup_id WHERE G.name = @p0)", groupName)
        End Function

        Public Function UpdateColumns(ByVal documentId As Guid, ByVal columns As String(), ByVal ParamArray values As Object()) As Integer
            Dim sets As String = String.Join(", ", columns.Select(Function(c, i) c & " = @p" & i))
            Return Execute("UPDATE Document SET " & sets & " WHERE document_id = @p" & columns.Length, values.Concat({CObj(documentId)}).ToArray())
        End Function

    End Class

End Namespace

Namespace DocumentGroupDSTableAdapters

    ''' <summary>Reads the groups of documents (DocumentGroup rows with their documentgroup_id).</summary>
    Public Class DocumentGroupTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DocumentGroup", "SELECT G.* FROM DocumentGroup AS G", "documentgroup_id")
        End Sub

        Public Function Fill(ByVal table As DocumentGroupDS.DocumentGroupDataTable) As Integer
            Return FillWhere(table, "ORDER BY G.name")
        End Function

    End Class

End Namespace

Namespace DocumentGroupValuesDSTableAdapters

    ''' <summary>
    ''' Reads and writes which group a document belongs to (DocumentGroupValues: document_id,
    ''' documentgroup_id), read with the document, its group and the actions of the procedure
    ''' types it is attached to (ActionDocument, ActionList): a document not attached to any
    ''' action comes once with an empty action.
    ''' </summary>
    Public Class DocumentGroupValuesTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT DG.document_id, DG.documentgroup_id, AD.procedure_id AS procedure_id, AD.action_id AS action_id, D.name AS documentname," &
            " D.custom AS customdoc, A.name AS actionname, D.extend AS extend, D.template AS template, D.description AS docdescription, COALESCE(D.excluded, FALSE) AS excluded," &
            " D.ref_document_id AS ref_document_id, AD.custom AS customactiondoc, G.name AS groupname, A.priority AS actionpriority" &
            " FROM DocumentGroupValues AS DG INNER JOIN Document AS D ON DG.document_id = D.document_id" &
            " LEFT JOIN DocumentGroup AS G ON DG.documentgroup_id = G.documentgroup_id" &
            " LEFT JOIN ActionDocument AS AD ON DG.document_id = AD.document_id LEFT JOIN ActionList AS A ON A.action_id = AD.action_id"

        Public Sub New()
            MyBase.New("DocumentGroupValues", SelectText, "document_id", "documentgroup_id")
        End Sub

        ''' <summary>The rows that meet a condition (values @p0 …), by group and name.</summary>
        Public Function FillWhere2(ByVal table As DocumentGroupValuesDS.DocumentGroupValuesDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(condition), "", condition & " ") & "ORDER BY G.name, D.name", values)
        End Function

        Public Function Insert(ByVal documentId As Guid, ByVal groupId As Guid) As Integer
            Return Execute("INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@p0, @p1)", documentId, groupId)
        End Function

        Public Function SetGroup(ByVal documentId As Guid, ByVal groupId As Guid) As Integer
            Return Execute("UPDATE DocumentGroupValues SET documentgroup_id = @p0 WHERE document_id = @p1", groupId, documentId)
        End Function

    End Class

End Namespace
