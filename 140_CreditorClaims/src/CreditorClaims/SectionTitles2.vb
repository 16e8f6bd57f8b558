' Collects the Russian display titles of the application's sections as string constants, so menus
' and other code share one spelling of each title.
Namespace CreditorClaims
    ''' <summary>
    ''' The class holds only Const values, which are compiled into calling code, so changing a title
    ''' means rebuilding every caller that uses it.
    ''' </summary>
    Public NotInheritable Class SectionTitles2
        Public Const PrintDocuments As String = "Печать документов"
        Public Const Counterparties As String = "Контрагенты"
        Public Const CreditorRegister As String = "Реестр кредиторов"
        Public Const CurrentClaims As String = "Текущие требования"
        Public Const ResidentialRegister As String = "Реестр жилых помещений"
        Public Const RecordsManagement As String = "Делопроизводство"
        Public Const BankruptcyEstate As String = "Конкурсная масса"
        Public Const Analysis As String = "Анализ"
        Public Const IncomeAndExpenses As String = "Доходы/Расходы"
        Public Const CashOperations As String = "Денежные операции"
        Public Const Meetings As String = "Собрания"
        Public Const AnalyticsSection As String = "Аналитикс"
        Public Const Planning As String = "Планирование"

    End Class

End Namespace
