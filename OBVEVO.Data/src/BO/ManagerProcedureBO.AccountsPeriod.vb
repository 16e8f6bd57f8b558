Namespace BO

    Partial Public NotInheritable Class ManagerProcedureBO

        ''' <summary>The period the manager's report on the accounts covers, from the row the report form edits.</summary>
        Public Shared Sub UpdateAccountsPeriod(ByVal row As ManagerProcedureDS.ManagerProcedureRow)
            Adapter(Nothing).UpdateColumns(row.manproc_id,
                "accounts_report_au_period_start", row("accounts_report_au_period_start"),
                "accounts_report_au_period_end", row("accounts_report_au_period_end"))
        End Sub

    End Class

End Namespace
