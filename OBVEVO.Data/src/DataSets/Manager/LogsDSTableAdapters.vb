Imports GARTARO.Domain

Namespace LogsDSTableAdapters

    ''' <summary>
    ''' Reads the journal of the users' actions (Logs rows) with the debtor, the procedure
    ''' ("Должник, КП") and the user's login, filtered, sorted and page by page as the journal
    ''' form asks (UserActionLogFilter), and writes it.
    ''' </summary>
    Public Class LogsTableAdapter
        Inherits TableAdapterBase

        Private Const ProcedureName As String = "(D.name || ', ' || P.shortname)"

        Public Sub New()
            MyBase.New("Logs",
                "SELECT L.*, D.name AS _debtor_name, " & ProcedureName & " AS _procedure_name, U.login AS _user_name " &
                "FROM (((Logs AS L LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = L.manproc_id) " &
                "LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id) " &
                "LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id) " &
                "LEFT JOIN UserList AS U ON U.user_id = L.author", "logs_id")
        End Sub

        Public Function Fill(ByVal table As LogsDS.LogsDataTable) As Integer
            Return FillWhere(table, "ORDER BY L.date_change DESC")
        End Function

        ''' <summary>The page (the first is 1) of pageSize entries the filter finds, in its order.</summary>
        Public Function FillPage(ByVal table As LogsDS.LogsDataTable, ByVal page As Integer, ByVal pageSize As Integer, ByVal filter As UserActionLogFilter) As Integer
            Dim values As New List(Of Object)
            Dim condition As String = Where(filter, values)
            Dim order As String = " ORDER BY " & SortColumn(filter) & If(filter Is Nothing OrElse filter.IsSortAscending, " ASC", " DESC")
            values.Add(pageSize)
            values.Add(Math.Max(page - 1, 0) * pageSize)
            Return FillWhere(table, condition & order & " LIMIT @p" & (values.Count - 2) & " OFFSET @p" & (values.Count - 1), values.ToArray())
        End Function

        Public Function Count(ByVal filter As UserActionLogFilter) As Integer
            Dim values As New List(Of Object)
            Dim condition As String = Where(filter, values)
            Return Convert.ToInt32(Scalar(
                "SELECT COUNT(*) FROM (((Logs AS L LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = L.manproc_id) " &
                "LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id) " &
                "LEFT JOIN UserList AS U ON U.user_id = L.author" & If(condition = "", "", " WHERE " & condition), values.ToArray()))
        End Function

        Private Shared Function Where(ByVal filter As UserActionLogFilter, ByVal values As List(Of Object)) As String
            Dim conditions As New List(Of String)
            If filter Is Nothing Then Return String.Empty
            Dim add As Action(Of String, Object) =
                Sub(text, value)
                    conditions.Add(String.Format(text, "@p" & values.Count))
                    values.Add(value)
                End Sub
            If filter.DateBegin.HasValue Then add("L.date_change >= {0}", filter.DateBegin.Value)
            If filter.DateFinish.HasValue Then add("L.date_change <= {0}", filter.DateFinish.Value)
            If Not String.IsNullOrEmpty(filter.ActEvent) Then add("UPPER(L.act_event) LIKE {0}", "%" & filter.ActEvent.ToUpperInvariant() & "%")
            If Not String.IsNullOrEmpty(filter.AuthorUsername) Then add("U.login = {0}", filter.AuthorUsername)
            If Not String.IsNullOrEmpty(filter.ProcedureName) Then add("UPPER(" & ProcedureName & ") LIKE {0}", "%" & filter.ProcedureName.ToUpperInvariant() & "%")
            If Not String.IsNullOrEmpty(filter.NameSection) Then add("L.name_section = {0}", filter.NameSection)
            Return String.Join(" AND ", conditions)
        End Function

        Private Shared Function SortColumn(ByVal filter As UserActionLogFilter) As String
            Select Case If(filter Is Nothing, UserActionLogSortBy.None, filter.SortBy)
                Case UserActionLogSortBy.ManagerProcedureName : Return ProcedureName
                Case UserActionLogSortBy.Author : Return "U.login"
                Case UserActionLogSortBy.Description : Return "L.description"
                Case UserActionLogSortBy.NameSection : Return "L.name_section"
                Case UserActionLogSortBy.ActEvent : Return "L.act_event"
                Case Else : Return "L.date_change"
            End Select
        End Function

    End Class

End Namespace
