Namespace viewManagerProcedureListDSTableAdapters

    ''' <summary>Reads the procedures as the procedure selector lists them: with the debtor's names and numbers and the type's name.</summary>
    Public Class ViewManagerProcedureListTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ManagerProcedure",
                "SELECT MP.manproc_id, MP.manager_id, MP.deptor_id, MP.procedure_id, MP.contact_id, MP.closed, MP.procedure_start, MP.procedure_finish, " &
                "MP.procedure_continue, MP.verdict_def_id, D.name AS d_name, D.name AS d_shortname, D.first_name AS d_firstname, D.last_name AS d_lastname, " &
                "D.middle_name AS d_middlename, D.inn, D.ogrn, D.snils, D.city, D.region1, COALESCE(P.readablename, P.name) AS procedure_type_name " &
                "FROM (ManagerProcedure AS MP LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id",
                "manproc_id")
        End Sub

        ''' <summary>The procedures (of one manager when managerId is given), only the open ones unless showClosed.</summary>
        Public Function Fill(ByVal table As viewManagerProcedureListDS.ViewManagerProcedureListDataTable, ByVal showClosed As Boolean, ByVal managerId As Guid?) As Integer
            Dim conditions As New List(Of String)
            Dim values As New List(Of Object)
            If managerId.HasValue Then
                conditions.Add("MP.manager_id = @p" & values.Count)
                values.Add(managerId.Value)
            End If
            If Not showClosed Then
                conditions.Add("(MP.closed = @p" & values.Count & " OR MP.closed IS NULL)")
                values.Add(False)
            End If
            Return FillWhere(table, String.Join(" AND ", conditions) & " ORDER BY D.name, MP.procedure_start", values.ToArray())
        End Function

    End Class

End Namespace
