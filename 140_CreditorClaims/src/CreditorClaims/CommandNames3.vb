Namespace CreditorClaims
    ''' <summary>
    ''' Other code receives these string values, not the constant names, so changing a value changes
    ''' what it sends or matches.
    ''' </summary>
    Public NotInheritable Class CommandNames3

        ' Генерируется при изменении размеров
        Public Const ResizeCommand As String = "Resize"

        ' редактирование свойств шаблона
        Public Const SettingsCommand As String = "Settings"
        ' Генерируется при добавлении нового элемента
        Public Const CreateItemCommand As String = "CreateItem"
        ' Генерируется при удалении элемента
        Public Const DeleteItemCommand As String = "DeleteItem"

        'Генерируется при пересчете плановых расходов
        Public Const CalcRealExpenseCommand As String = "CalcRealExpense"

        'Генерируется при печати бюджета
        Public Const PrintBudgetCommand As String = "PrintBudget"
        'Генерируется при пересчете ставки
        Public Const ReCalcSummCommand As String = "ReCalcSumm"

    End Class ' CommandNames3
End Namespace
