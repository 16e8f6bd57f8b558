' Holds the display titles of the application's modules as string constants, and a node type that
' either pairs a command with optional string arguments and a RegistrationMode parent, or groups
' an array of child nodes.
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public NotInheritable Class ModuleTitles

Public Const PrintDocuments As String = "Печать документов"

Public Const Counterparties As String = "Контрагенты"
Public Const CreditorRegister As String = "Реестр кредиторов"
Public Const CurrentClaims As String = "Текущие требования"
Public Const ResidentialRegister As String = "Реестр жилых помещений"
Public Const RecordKeeping As String = "Делопроизводство"


Public Const BankruptcyEstate As String = "Конкурсная масса"
Public Const Analysis As String = "Анализ"
Public Const IncomeAndExpenses As String = "Доходы/Расходы"
Public Const CashOperations As String = "Денежные операции"
Public Const Meetings As String = "Собрания"
Public Const Analytics As String = "Аналитикс"
Public Const Planning As String = "Планирование"

End Class


Public Class ActionNode
    Public Parent As RegistrationMode

    Public Command As OBVEVO.UIBase.Action
    Public Arguments As String()
    ''' <summary>
    ''' Only the array constructor sets this, so nodes built from a command keep Nothing here.
    ''' </summary>
    Public Children As ActionNode() = Nothing

    Private _view As IView = Nothing

    Public Sub New(ByVal action As OBVEVO.UIBase.Action, ByVal masterMetadata As RegistrationMode)
        Me.Parent = masterMetadata
        Command = action
    End Sub

    ''' <summary>
    ''' The string array is stored as Arguments unchanged; the two-argument constructor leaves
    ''' Arguments as Nothing.
    ''' </summary>
    Public Sub New(ByVal action As OBVEVO.UIBase.Action, ByVal pathes As String(), ByVal masterMetadata As RegistrationMode)
        Arguments = pathes
        Me.Parent = masterMetadata
        Command = action
    End Sub

    ''' <summary>
    ''' Array of metadatas
    ''' </summary>
    ''' <param name="metas"></param>
    Public Sub New(ByVal metas As ActionNode())
        ' A grouping node built here has Command, Arguments and Parent left as Nothing.
        Children = metas
    End Sub

End Class

End Namespace
