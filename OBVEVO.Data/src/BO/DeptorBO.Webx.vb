Namespace BO

    ' Members of DeptorBO that the data-exchange libraries (026 OBVEVO.DataExchange, 085 OBVEVO.CaseBook) call.
    Partial Public NotInheritable Class DeptorBO

        ''' <summary>The INN of every debtor that has one, by debtor id.</summary>
        Public Shared Function GetAllDebtorInns() As Dictionary(Of Guid, String)
            Dim table As New DataTable()
            Call New BOQuery().Fill(table, "SELECT deptor_id, inn FROM Deptor WHERE inn IS NOT NULL")
            Return table.Rows.Cast(Of DataRow)().ToDictionary(Function(r) CType(r("deptor_id"), Guid), Function(r) CStr(r("inn")))
        End Function

    End Class

End Namespace
