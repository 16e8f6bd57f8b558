Imports OBVEVO.Data.BudgetDSTableAdapters

Namespace BO

    ''' <summary>The budgets of the procedures (Budget): one per procedure, made when it is first opened.</summary>
    Public NotInheritable Class BudgetBO

        Private Sub New()
        End Sub

        Public Shared Function GetByManProcId(ByVal manProcId As Guid) As BudgetDS
            Dim result As New BudgetDS()
            Call New BudgetTableAdapter().FillByManProcId(result.Budget, manProcId)
            Return result
        End Function

        Public Shared Function GetById(ByVal budgetId As Guid) As BudgetDS
            Dim result As New BudgetDS()
            Call New BudgetTableAdapter().FillById(result.Budget, budgetId)
            Return result
        End Function

        ''' <summary>Makes the procedure's budget, composed and planned today, and returns its id.</summary>
        Public Shared Function CreateByManProcID(ByVal manProcId As Guid) As Guid
            Dim id As Guid = Guid.NewGuid()
            Call New BudgetTableAdapter().Insert(id, manProcId, Date.Today)
            Return id
        End Function

        Public Shared Sub Update(ByVal ds As BudgetDS)
            Call New BudgetTableAdapter().Update(ds.Budget)
        End Sub

    End Class

End Namespace
