' Shows debtor debt records filtered by the current procedure id, sorted by debtor name with the
' inn beside it.
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms
Public Class DebtorDebtsList
    Inherits LookupFilterBase

    Public Sub New()
        Title = "Дебиторы"
        Columns = New ColumnInfo() {New ColumnInfo("DebitorName", "Наименование", 100, True, True, GridColumnTypes.String, SortDirection.Ascending, 0), _
                                    New ColumnInfo("inn")}
    End Sub

    ''' <summary>
    ''' Loads context ids first, then filters by ManProcId with empty filter text.
    ''' </summary>
    Public Overrides Function LoadData() As System.Data.DataTable
        LoadContextIds()
        Return DeptorDebtsBO.GetFiltered(ManProcId, String.Empty).DeptorsDebt
    End Function


End Class

End Namespace
