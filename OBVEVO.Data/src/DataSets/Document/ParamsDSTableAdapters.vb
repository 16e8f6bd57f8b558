Namespace ParamsDSTableAdapters

    ''' <summary>
    ''' Reads the parameters of the document templates: the links of documents to parameters
    ''' (DocumentParams: document_id, param_id, parent_id, parent_action_id) with the parameters
    ''' themselves (Params: name, type, datasource, dataname, visible).
    ''' </summary>
    Public Class ParamsTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT DP.document_id, P.name, P.type, P.datasource, P.dataname, DP.param_id, DP.parent_id, DP.parent_action_id, P.visible" &
            " FROM DocumentParams AS DP LEFT JOIN Params AS P ON P.param_id = DP.param_id"

        Public Sub New()
            MyBase.New("DocumentParams", SelectText, "document_id", "param_id")
        End Sub

        Public Function Fill(ByVal table As ParamsDS.ParamsDataTable) As Integer
            Return FillWhere(table, Nothing)
        End Function

        Public Function FillByDocumentId(ByVal table As ParamsDS.ParamsDataTable, ByVal documentId As Guid) As Integer
            Return FillWhere(table, "DP.document_id = @p0 ORDER BY P.name", documentId)
        End Function

        ''' <summary>The parameters themselves (Params) that meet a condition on their param_id column.</summary>
        Public Function FillParams(ByVal table As ParamsDS.ParamsDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillText(table, "SELECT NULL AS document_id, P.name, P.type, P.datasource, P.dataname, P.param_id, NULL AS parent_id, NULL AS parent_action_id, P.visible" &
                " FROM Params AS P WHERE (" & condition & ") ORDER BY P.name", values)
        End Function

    End Class

End Namespace

Namespace DocumentParamValuesDSTableAdapters

    ''' <summary>
    ''' Reads the values the parameters took in the documents generated in a procedure
    ''' (DocumentParamValues rows with the parameter's dataname and datasource).
    ''' </summary>
    Public Class DocumentParamValuesTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DocumentParamValues", "SELECT V.*, P.dataname AS _dataname, P.datasource AS _datasource FROM DocumentParamValues AS V" &
                " LEFT JOIN Params AS P ON P.param_id = V.param_id", "value_id")
        End Sub

        Public Function FillByParam(ByVal table As DocumentParamValuesDS.DocumentParamValuesDataTable, ByVal manProcId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByVal paramId As Guid) As Integer
            Return FillWhere(table, "V.manproc_id = @p0 AND V.action_id = @p1 AND V.document_id = @p2 AND V.param_id = @p3 ORDER BY V.generation_date DESC", manProcId, actionId, documentId, paramId)
        End Function

    End Class

End Namespace

Namespace ViewDocumentsDSTableAdapters

    ''' <summary>
    ''' Reads the documents of a procedure's actions as the documents view shows them: each
    ''' document attached to an action of the procedure type, with the action's state in the
    ''' manager's procedure of the debtor (ActionStatus) and the document's group.
    ''' </summary>
    Public Class ViewDocumentsTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ActionDocument", "SELECT AD.action_id, AD.document_id AS dd_document_id, D.name AS dd_document_name, D.custom AS dd_document_custom, D.name AS d_name," &
                " A.name AS a_name, A.priority AS a_priority, A.deadline_desc AS a_deadline, S.planned_date AS a_deadline_date, S.done_action AS a_done, A.custom AS a_custom, S.is_hided AS a_is_hided," &
                " G.name AS g_groupname, P.shortname AS p_shortname, MP.manager_id, MP.procedure_id, MP.deptor_id" &
                " FROM ManagerProcedure AS MP INNER JOIN ActionDocument AS AD ON AD.procedure_id = MP.procedure_id" &
                " INNER JOIN Document AS D ON D.document_id = AD.document_id INNER JOIN ActionList AS A ON A.action_id = AD.action_id" &
                " LEFT JOIN ActionStatus AS S ON S.action_id = AD.action_id AND S.manproc_id = MP.manproc_id" &
                " LEFT JOIN DocumentGroupValues AS DG ON DG.document_id = AD.document_id LEFT JOIN DocumentGroup AS G ON G.documentgroup_id = DG.documentgroup_id" &
                " LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id", "action_id", "document_id")
        End Sub

        Public Function FillByProcedure(ByVal table As ViewDocumentsDS.ViewDocumentsDataTable, ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal orderBy As String) As Integer
            Return FillWhere(table, "MP.manager_id = @p0 AND MP.procedure_id = @p1 AND MP.deptor_id = @p2 ORDER BY " & orderBy, managerId, procedureId, deptorId)
        End Function

    End Class

End Namespace
