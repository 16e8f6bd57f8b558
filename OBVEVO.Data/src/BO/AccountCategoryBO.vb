Imports OBVEVO.Data.AccountDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The lookup lists of kinds of incomes ("I"), expenses ("E"), debits ("D"), identity
    ''' documents ("P") and groups of a citizen's property ("G"): AccountCategory rows.
    ''' </summary>
    Public NotInheritable Class AccountCategoryBO

        ''' <summary>The identity document of a citizen of Russia, the kind a new person gets.</summary>
        Public Shared ReadOnly PassportID As New Guid("a0000001-0000-0000-0000-000000000000")

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As AccountCategoryTableAdapter
            Return New AccountCategoryTableAdapter() With {.Transaction = transaction}
        End Function

        Public Shared Function GetAll() As AccountDS
            Dim result As New AccountDS()
            Adapter().Fill(result.AccountCategory)
            Return result
        End Function

        Public Shared Function GetByType(ByVal categoryType As String) As AccountDS
            Dim result As New AccountDS()
            Adapter().FillByType(result.AccountCategory, categoryType)
            Return result
        End Function

        ''' <summary>The user's groups of a citizen's property ("G").</summary>
        Public Shared Function GetPersonalItemGroup(ByVal categoryType As String) As AccountDS
            Return GetByType(categoryType)
        End Function

        Public Shared Function GetById(ByVal categoryId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Dim result As New AccountDS()
            Adapter(transaction).FillById(result.AccountCategory, categoryId)
            Return result
        End Function

        Public Shared Function GetNameById(ByVal categoryId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim rows As AccountDS.AccountCategoryDataTable = GetById(categoryId, transaction).AccountCategory
            Return If(rows.Count = 0 OrElse rows(0).Iscategory_nameNull(), String.Empty, rows(0).category_name)
        End Function

        ''' <summary>Adds a kind to a list and returns its id.</summary>
        Public Shared Function Create(ByVal name As String, ByVal categoryType As String) As Guid
            Dim id As Guid = Guid.NewGuid()
            Adapter().Insert(id, name, categoryType)
            Return id
        End Function

        ''' <summary>Renames a kind.</summary>
        Public Shared Sub Update(ByVal categoryId As Guid, ByVal name As String)
            Adapter().UpdateName(categoryId, name)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As AccountDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.AccountCategory)
        End Sub

        Public Shared Sub Delete(ByVal categoryId As Guid)
            Adapter().DeleteById(categoryId)
        End Sub

        ''' <summary>
        ''' The expense kind a team member's costs are booked under: the kind of that name in the
        ''' list, added to the expenses when the list has none.
        ''' </summary>
        Public Shared Function GetIdForManProcTeamByCategoryName(ByVal name As String, ByVal ds As AccountDS) As AccountDS.AccountCategoryRow
            Dim found As AccountDS.AccountCategoryRow = ds.AccountCategory.FirstOrDefault(Function(c) Not c.Iscategory_nameNull() AndAlso String.Equals(c.category_name, name, StringComparison.OrdinalIgnoreCase))
            Return If(found, GetById(Create(name, "E")).AccountCategory(0))
        End Function

    End Class

End Namespace
