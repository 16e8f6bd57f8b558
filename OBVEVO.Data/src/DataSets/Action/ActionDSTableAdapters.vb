Namespace ActionDSTableAdapters

    ''' <summary>Reads and writes the actions of the procedure types (ActionList rows: the plan's measures).</summary>
    Public Class ActionTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ActionList", "SELECT A.* FROM ActionList AS A", "action_id")
        End Sub

        Public Function FillWhere2(ByVal table As ActionDS.ActionDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition & " ORDER BY A.priority, A.name", values)
        End Function

    End Class

End Namespace

Namespace ActionDocumentDSTableAdapters

    ''' <summary>
    ''' Reads and writes which documents the actions of the procedure types have (ActionDocument
    ''' rows), read with the document's name, kind and group.
    ''' </summary>
    Public Class ActionDocumentTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ActionDocument", "SELECT AD.procedure_id, AD.action_id, AD.document_id, AD.custom, D.name AS d_name, D.extend AS doctype, DG.documentgroup_id AS d_documentgroup_id" &
                " FROM ActionDocument AS AD LEFT JOIN Document AS D ON D.document_id = AD.document_id LEFT JOIN DocumentGroupValues AS DG ON DG.document_id = AD.document_id",
                "procedure_id", "action_id", "document_id")
        End Sub

        Public Function FillWhere2(ByVal table As ActionDocumentDS.ActionDocumentDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(condition), "", condition & " ") & "ORDER BY D.name", values)
        End Function

        Public Function Insert(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByVal custom As Boolean) As Integer
            Return Execute("INSERT INTO ActionDocument (procedure_id, action_id, document_id, custom) VALUES (@p0, @p1, @p2, @p3)", procedureId, actionId, documentId, custom)
        End Function

        Public Function Delete(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid) As Integer
            Return Execute("DELETE FROM ActionDocument WHERE procedure_id = @p0 AND action_id = @p1 AND document_id = @p2", procedureId, actionId, documentId)
        End Function

    End Class

End Namespace

Namespace ActionStatusDSTableAdapters

    ''' <summary>Reads and writes the state of the actions in the procedures (ActionStatus rows: planned date, done).</summary>
    Public Class ActionStatusTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ActionStatus", "SELECT S.* FROM ActionStatus AS S", "manproc_id", "action_id")
        End Sub

        Public Function FillByManProcId(ByVal table As ActionStatusDS.ActionStatusDataTable, ByVal manProcId As Guid, ByVal actionId As Guid?) As Integer
            Return FillWhere(table, "S.manproc_id = @p0 AND (@p1 OR S.action_id = @p2) ORDER BY S.planned_date", manProcId, Not actionId.HasValue, If(actionId, Guid.Empty))
        End Function

        Public Function Delete(ByVal manProcId As Guid, ByVal actionId As Guid) As Integer
            Return Execute("DELETE FROM ActionStatus WHERE manproc_id = @p0 AND action_id = @p1", manProcId, actionId)
        End Function

    End Class

End Namespace

Namespace AppointmentDSTableAdapters

    ''' <summary>Reads and writes the tasks and events of the planning calendar (Appointments rows).</summary>
    Public Class AppointmentsTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Appointments", "SELECT AP.* FROM Appointments AS AP", "appointment_id")
        End Sub

        ''' <summary>The tasks that meet a condition on AP (values @p0 …), by date.</summary>
        Public Function FillWhere2(ByVal table As AppointmentDS.AppointmentsDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(condition), "", condition & " ") & "ORDER BY AP.appointment_date", values)
        End Function

        Public Function Save(ByVal values As Dictionary(Of String, Object), ByVal isNew As Boolean) As Integer
            Dim id As Object = values("appointment_id")
            If isNew Then
                Return Execute("INSERT INTO Appointments (" & String.Join(", ", values.Keys) & ") VALUES (" & String.Join(", ", values.Keys.Select(Function(k, i) "@p" & i)) & ")", values.Values.ToArray())
            End If
            Dim sets As String = String.Join(", ", values.Keys.Select(Function(k, i) k & " = @p" & i))
            Return Execute("UPDATE Appointments SET " & sets & " WHERE appointment_id = @p" & values.Count, values.Values.Concat({id}).ToArray())
        End Function

        Public Function Run(ByVal text As String, ByVal ParamArray values As Object()) As Integer
            Return Execute(text, values)
        End Function

    End Class

End Namespace

Namespace MessagesDSTableAdapters

    ''' <summary>Reads and writes the messages of the users' message list (Messages rows).</summary>
    Public Class MessagesTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Messages", "SELECT M.* FROM Messages AS M", "message_id")
        End Sub

        Public Function FillByUser(ByVal table As MessagesDS.MessagesDataTable, ByVal userId As Guid) As Integer
            Return FillWhere(table, "M.user_id = @p0 AND M.is_deleted IS NOT TRUE ORDER BY M.date_created DESC", userId)
        End Function

        Public Function CountFor(ByVal userId As Guid, ByVal objectType As Integer, ByVal objectId As Guid) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Messages WHERE user_id = @p0 AND object_type = @p1 AND object_id = @p2", userId, objectType, objectId))
        End Function

        Public Function Insert(ByVal userId As Guid, ByVal objectType As Integer, ByVal objectId As Guid, ByVal title As String) As Integer
            Return Execute("INSERT INTO Messages (message_id, user_id, object_type, object_id, title, date_created, is_readed, is_deleted) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, FALSE, FALSE)",
                           Guid.NewGuid(), userId, objectType, objectId, title, Date.Now)
        End Function

        Public Function Run(ByVal text As String, ByVal ParamArray values As Object()) As Integer
            Return Execute(text, values)
        End Function

    End Class

End Namespace
