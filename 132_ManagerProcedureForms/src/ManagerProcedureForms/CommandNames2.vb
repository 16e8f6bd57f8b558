' Command names are shared as string constants, so senders and handlers match on one definition
' instead of repeated literals.
Namespace ManagerProcedureForms
Public NotInheritable Class CommandNames2
#Region "Cmd"
    ''' <summary>
    ''' Each value is the constant's name without the Command suffix, for example ReCalcSummCommand
    ''' is "ReCalcSumm".
    ''' </summary>
    Public Const ResizeCommand As String = "Resize"
    Public Const SettingsCommand As String = "Settings"
    Public Const CreateItemCommand As String = "CreateItem"
    Public Const DeleteItemCommand As String = "DeleteItem"
    Public Const CalcRealExpenseCommand As String = "CalcRealExpense"
    Public Const PrintBudgetCommand As String = "PrintBudget"
    Public Const ReCalcSummCommand As String = "ReCalcSumm"
#End Region
End Class
End Namespace
