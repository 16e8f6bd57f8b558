Imports OBVEVO.Data.BudgetSettingsDSTableAdapters

Namespace BO

    ''' <summary>Which kinds of incomes and expenses each kind of budget line sums (BudgetSettings).</summary>
    Public NotInheritable Class BudgetSettingsBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The kinds of a list ("I" incomes, "E" expenses) for a kind of line, each marked
        ''' whether the line sums it (isBinding); only the bound ones when asked.
        ''' </summary>
        Public Shared Function GetSettings(ByVal itemTypeId As Guid, ByVal budgetId As Guid, ByVal categoryType As String, ByVal onlyBound As Boolean) As BudgetSettingsDS
            Dim result As New BudgetSettingsDS()
            Call New BudgetSettingsTableAdapter().FillCategories(result.BudgetSettings, itemTypeId, categoryType)
            If onlyBound Then
                For Each row As BudgetSettingsDS.BudgetSettingsRow In result.BudgetSettings.Where(Function(r) Not r.isBinding).ToList()
                    result.BudgetSettings.RemoveBudgetSettingsRow(row)
                Next
            End If
            Return result
        End Function

        ''' <summary>The kinds a kind of line sums.</summary>
        Public Shared Function GetByBudgetItemId(ByVal itemTypeId As Guid) As BudgetSettingsDS
            Dim result As New BudgetSettingsDS()
            Call New BudgetSettingsTableAdapter().FillByItemTypeId(result.BudgetSettings, itemTypeId)
            Return result
        End Function

        ''' <summary>The kinds of line that sum a kind of expense (with the line kind's name).</summary>
        Public Shared Function GetByCategoryID(ByVal categoryId As Guid) As BudgetSettingsDS
            Dim result As New BudgetSettingsDS()
            Call New BudgetSettingsTableAdapter().FillByCategoryId(result.BudgetSettings, categoryId)
            Return result
        End Function

        ''' <summary>The names of the kinds of line a kind is bound to, one a line.</summary>
        Public Shared Function GetMessageForDel(ByVal ds As BudgetSettingsDS) As String
            Return String.Join(vbCrLf, ds.BudgetSettings.Rows.Cast(Of DataRow)().Select(Function(r) If(r.Table.Columns.Contains("name") AndAlso Not r.IsNull("name"), CStr(r("name")), "")))
        End Function

        ''' <summary>
        ''' Binds the kinds now chosen to a kind of line and unbinds those no longer chosen; with
        ''' deleteDuplicates a newly bound kind leaves the other kinds of line that summed it, so
        ''' that no amount is counted in two lines.
        ''' </summary>
        Public Shared Sub InsertWithDeleteDuplicateSettings(ByVal itemTypeId As Guid, ByVal newCategories As List(Of Guid), ByVal oldCategories As List(Of Guid), ByVal budgetId As Guid, ByVal deleteDuplicates As Boolean)
            Dim adapter As New BudgetSettingsTableAdapter()
            For Each categoryId As Guid In oldCategories.Except(newCategories)
                adapter.Delete(itemTypeId, categoryId, False)
            Next
            For Each categoryId As Guid In newCategories.Except(oldCategories)
                If deleteDuplicates Then adapter.Delete(itemTypeId, categoryId, True)
                adapter.Insert(itemTypeId, categoryId)
            Next
        End Sub

    End Class

End Namespace
