Imports System.Windows.Input

Namespace A
#Region " Команды арбитражных управляющих "

''' <summary>
''' Команда отображения мастера продлении процедур банкротства
''' </summary>
Public Interface IExtandProcedures : Inherits ICommand : End Interface


''' <summary>
''' Команда отображения анализа результатов банкротства
''' </summary>
Public Interface IAnalysisResultsBankruptcy : Inherits ICommand : End Interface


''' <summary>
''' Adds no members to ICommand; it only marks the accountant workplace command.
''' </summary>
Public Interface ICommandOpenAccountantWorkPlace : Inherits ICommand : End Interface

#End Region
End Namespace
