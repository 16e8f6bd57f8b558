Namespace BO

    ''' <summary>The outgoing letters (MailOut rows).</summary>
    Partial Public NotInheritable Class MailOutBO

        Private Shared Function Adapter() As UpperTableAdapter
            Return New UpperTableAdapter("MailOut", "SELECT MO.* FROM MailOut AS MO", "mail_id")
        End Function

        Public Shared Function GetAll() As MailOutDS
            Dim result As New MailOutDS()
            Adapter().Fill(result.MailOut, "ORDER BY MO.send_date")
            Return result
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid) As MailOutDS
            Dim result As New MailOutDS()
            Adapter().Fill(result.MailOut, "MO.manproc_id = @p0 ORDER BY MO.send_date", manProcId)
            Return result
        End Function

        Public Shared Function GetById(ByVal mailId As Guid) As MailOutDS
            Dim result As New MailOutDS()
            Adapter().Fill(result.MailOut, "MO.mail_id = @p0", mailId)
            Return result
        End Function

        ''' <summary>Writes the reply link and the report text of the changed letters, the columns releases 3.96 to 3.99.1 had.</summary>
        Public Shared Sub Update396_3991(ByVal ds As MailOutDS)
            Adapter().UpdateColumns(ds.MailOut, "MailOut", "mail_id", "reply_id", "report_string", "include_report")
        End Sub

    End Class

    Namespace Mail

        ''' <summary>The incoming letters (MailIn rows).</summary>
        Partial Public NotInheritable Class MailInBO

            Private Shared Function Adapter() As UpperTableAdapter
                Return New UpperTableAdapter("MailIn", "SELECT MI.* FROM MailIn AS MI", "mail_id")
            End Function

            Public Shared Function GetByManProcId(ByVal manProcId As Guid) As MailDS
                Dim result As New MailDS()
                Adapter().Fill(result.MailIn, "MI.manproc_id = @p0 ORDER BY MI.receipt_date", manProcId)
                Return result
            End Function

            ''' <summary>Writes the reply link, the reply number and the report text of the changed letters, the columns release 3.96 had.</summary>
            Public Shared Sub Update396(ByVal ds As MailDS)
                Adapter().UpdateColumns(ds.MailIn, "MailIn", "mail_id", "reply_id", "number_reply", "report_string")
            End Sub

        End Class

        ''' <summary>The registries of letters sent together (MailRegistry rows).</summary>
        Partial Public NotInheritable Class MailRegistryBO

            ''' <summary>Inserts the added registries with the columns release 3.96 had.</summary>
            Public Shared Sub Create396(ByVal ds As MailRegistryDS)
                Dim adapter As New UpperTableAdapter("MailRegistry", "SELECT MR.* FROM MailRegistry AS MR", "registry_id")
                For Each row As MailRegistryDS.MailRegistryRow In ds.MailRegistry.Select(Nothing, Nothing, DataViewRowState.Added)
                    adapter.Run("INSERT INTO MailRegistry (registry_id, manproc_id, registry_name, registry_number, send_date, mail_count, notes, author) " &
                                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                                row.registry_id, row.manproc_id, row("registry_name"), row("registry_number"), row("send_date"),
                                row("mail_count"), row("notes"), If(row.Table.Columns.Contains("author"), row("author"), Nothing))
                    row.AcceptChanges()
                Next
            End Sub

        End Class

    End Namespace

End Namespace
