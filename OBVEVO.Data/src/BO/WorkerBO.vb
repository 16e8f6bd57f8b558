Imports System.Xml
Imports OBVEVO.Common
Imports OBVEVO.Data.WorkerDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The debtor's workers (Worker rows). A worker is a person contact (Worker.contact_id) with
    ''' the worker's position, notification of the dismissal and the dismissal order; the names,
    ''' address and sex the worker rows carry are the contact's, and saving a worker saves them to
    ''' its contact (making one for a worker without).
    ''' </summary>
    Public NotInheritable Class WorkerBO

        Private Sub New()
        End Sub

        Private Shared Function Find(ByVal condition As String, ByVal values As Object(), Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As WorkerDS
            Dim result As New WorkerDS()
            Call New WorkerTableAdapter() With {.Transaction = transaction, .Connection = connection}.FillBy(result.Worker, condition, values)
            Return result
        End Function

        Private Const ByName As String = " ORDER BY lastname, firstname, middlename"
        Private Const NotFired As String = "(W.fired IS NULL OR W.fired = @p1)"

#Region "Reading"

        Public Shared Function GetById(ByVal workerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As WorkerDS
            Return Find("W.worker_id = @p0", {workerId}, transaction)
        End Function

        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal connection As IDbConnection = Nothing) As WorkerDS
            Return Find("W.deptor_id = @p0" & ByName, {deptorId}, Nothing, connection)
        End Function

        ''' <summary>The debtor's workers who are not dismissed and take part in the creditors' meetings.</summary>
        Public Shared Function GetByDeptorIdAndIsMemberAssembly(ByVal deptorId As Guid) As WorkerDS
            Return Find("W.deptor_id = @p0 AND " & NotFired & " AND W.is_member_assembly = @p2" & ByName, {deptorId, False, True})
        End Function

        ''' <summary>The debtor's dismissed workers.</summary>
        Public Shared Function GetFiredWorkerByDeptorId(ByVal deptorId As Guid) As WorkerDS
            Return Find("W.deptor_id = @p0 AND W.fired = @p1" & ByName, {deptorId, True})
        End Function

        ''' <summary>The debtor's workers dismissed (by the order's date) during the procedure: from its start to its end, if it ended.</summary>
        Public Shared Function GetFiredWorkersInProcedure(ByVal deptorId As Guid, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As WorkerDS
            Dim condition As String = "W.deptor_id = @p0 AND W.fired = @p1 AND W.order_date IS NOT NULL"
            Dim values As New List(Of Object) From {deptorId, True}
            If Not procedure.Isprocedure_startNull() Then
                values.Add(procedure.procedure_start.Date)
                condition &= " AND W.order_date >= @p" & (values.Count - 1)
            End If
            If Not procedure.Isprocedure_finishNull() Then
                values.Add(procedure.procedure_finish.Date.AddDays(1))
                condition &= " AND W.order_date < @p" & (values.Count - 1)
            End If
            Return Find(condition & ByName, values.ToArray())
        End Function

        ''' <summary>The workers who are the given contact.</summary>
        Public Shared Function GetWorkerByCreditorId(ByVal contactId As Guid) As WorkerDS
            Return Find("W.contact_id = @p0", {contactId})
        End Function

        ''' <summary>A worker's full name (last, first and middle name); empty for none.</summary>
        Public Shared Function GetWorkerName(ByVal workerId As Guid) As String
            Dim row As WorkerDS.WorkerRow = GetById(workerId).Worker.FirstOrDefault()
            If row Is Nothing Then Return String.Empty
            Return FullName(row)
        End Function

        Private Shared Function FullName(ByVal row As WorkerDS.WorkerRow) As String
            Return String.Join(" ", {Text(row, "lastname"), Text(row, "firstname"), Text(row, "middlename")}.Where(Function(p) p <> String.Empty))
        End Function

        Private Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
            Return If(row.IsNull(column), String.Empty, Convert.ToString(row(column)).Trim())
        End Function

        Private Shared Function DateText(ByVal row As DataRow, ByVal column As String) As String
            Return If(row.IsNull(column), String.Empty, CDate(row(column)).ToString("dd.MM.yyyy"))
        End Function

        ''' <summary>
        ''' A worker for the documents about the dismissal: a &lt;worker&gt; element of the document
        ''' with the name (fio, lastname, firstname, middlename), sex, position, address, the
        ''' notification date, the order's date and number, and the debtor (the procedure's
        ''' debtor name). Nothing without a worker.
        ''' </summary>
        Public Shared Function PrepareWorkerNode(ByVal row As WorkerDS.WorkerRow, ByVal document As XmlDocument, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As XmlNode
            If row Is Nothing Then Return Nothing
            Dim node As XmlElement = document.CreateElement("worker")
            Dim add = Sub(name As String, value As String)
                          Dim child As XmlElement = document.CreateElement(name)
                          child.InnerText = value
                          node.AppendChild(child)
                      End Sub
            add("id", row.worker_id.ToString())
            add("fio", FullName(row))
            add("lastname", Text(row, "lastname"))
            add("firstname", Text(row, "firstname"))
            add("middlename", Text(row, "middlename"))
            add("sex", If(row.IsNull("sex"), String.Empty, If(row.sex, "женский", "мужской")))
            add("position", Text(row, "position"))
            add("address", StringUtils.Address(Text(row, "post_index"), Text(row, "region1"), Text(row, "city"), Text(row, "a_address")))
            add("date_notification", DateText(row, "date_notification"))
            add("order_date", DateText(row, "order_date"))
            add("order_number", Text(row, "order_number"))
            add("deptor", If(procedure Is Nothing OrElse Not procedure.Table.Columns.Contains("d_name") OrElse procedure.IsNull("d_name"), String.Empty, Convert.ToString(procedure("d_name"))))
            Return node
        End Function

#End Region

#Region "Writing"

        ''' <summary>A new worker row of the data set (not yet added) with a new id, working, not at the meetings.</summary>
        Public Shared Function NewWorkerRow(ByVal ds As WorkerDS) As WorkerDS.WorkerRow
            Dim row As WorkerDS.WorkerRow = ds.Worker.NewWorkerRow()
            row.worker_id = Guid.NewGuid()
            row.fired = False
            row.is_member_assembly = False
            Return row
        End Function

        ''' <summary>Saves the workers added to the data set with their contacts.</summary>
        Public Shared Sub Create(ByVal ds As WorkerDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Update(ds, transaction)
        End Sub

        ''' <summary>Saves the data set's added, changed and deleted workers, the names and address to each one's contact.</summary>
        Public Shared Sub Update(ByVal ds As WorkerDS, Optional ByVal transaction As IDbTransaction = Nothing)
            BOQuery.InTransaction(transaction, Sub(tr)
                                                   Dim query As New BOQuery(tr)
                                                   For Each row As WorkerDS.WorkerRow In ds.Worker
                                                       If row.RowState = DataRowState.Added OrElse row.RowState = DataRowState.Modified Then SaveContact(row, query)
                                                   Next
                                                   Call New WorkerTableAdapter() With {.Transaction = tr}.Update(ds.Worker)
                                               End Sub)
        End Sub

        ''' <summary>Writes the worker's names, address and sex to its person contact, making the contact when the worker has none yet.</summary>
        Private Shared Sub SaveContact(ByVal row As WorkerDS.WorkerRow, ByVal query As BOQuery)
            Dim hasName As Boolean = Text(row, "lastname") <> String.Empty OrElse Text(row, "firstname") <> String.Empty
            Dim values As Object() = {Value(row, "lastname"), Value(row, "firstname"), Value(row, "middlename"), Value(row, "post_index"),
                Value(row, "region1"), Value(row, "city"), Value(row, "a_address"), Not row.IsNull("sex") AndAlso row.sex}
            If row.Iscontact_idNull() Then
                If Not hasName Then Return
                row.contact_id = Guid.NewGuid()
                query.Run("INSERT INTO Contact (lastname, firstname, middlename, post_index, region1, city, a_address, sex, contact_id, type_id) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                    values.Concat({CObj(row.contact_id), DBCommon.GetGuid(DBCommon.ContactType.Person)}).ToArray())
            ElseIf hasName Then
                query.Run("UPDATE Contact SET lastname = @p0, firstname = @p1, middlename = @p2, post_index = @p3, region1 = @p4, city = @p5, a_address = @p6, sex = @p7 WHERE contact_id = @p8",
                    values.Concat({CObj(row.contact_id)}).ToArray())
            End If
        End Sub

        Private Shared Function Value(ByVal row As DataRow, ByVal column As String) As Object
            Return If(row.IsNull(column), Nothing, row(column))
        End Function

        ''' <summary>Dismisses the workers by an order of the date.</summary>
        Public Shared Sub DismissWorkersByDate(ByVal workerIds As IEnumerable(Of Guid), ByVal orderDate As Date)
            BOQuery.InTransaction(Nothing, Sub(tr)
                                               Dim query As New BOQuery(tr)
                                               For Each workerId As Guid In workerIds
                                                   query.Run("UPDATE Worker SET order_date = @p0, fired = @p1 WHERE worker_id = @p2", orderDate.Date, True, workerId)
                                               Next
                                           End Sub)
        End Sub

#End Region

    End Class

End Namespace
