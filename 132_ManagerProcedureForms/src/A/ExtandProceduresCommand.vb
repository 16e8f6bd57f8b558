Namespace A
#Region " Команды арбитражных управляющих "

''' <summary>
''' Команда отображения мастера продлении процедур банкротства
''' </summary>
Public Class ExtandProceduresCommand : Inherits RelayCommand
		''' <summary>
		''' No predicate is passed, so CanExecute is always True; the action receives the command
		''' parameter.
		''' </summary>
		Public Sub New(ByVal executeAction As Action(Of Object))
			MyBase.New(executeAction)
		End Sub
	End Class

	''' <summary>
	''' Команда отображения анализа результатов банкротства
	''' </summary>
	Public Class AnalysisResultsBankruptcyCommand : Inherits RelayCommand
		Public Sub New(ByVal executeAction As Action(Of Object))
			MyBase.New(executeAction)
		End Sub
	End Class


#End Region


#Region " Команды бухгалтера "

	''' <summary>
	''' Команда открытия рабочего места Бухгалтера
	''' </summary>
	Public Class CommandOpenAccountantWorkPlace : Inherits RelayCommand
		''' <summary>
		''' Likewise always executable, with the parameter passed on.
		''' </summary>
		Public Sub New(ByVal executeAction As Action(Of Object))
			MyBase.New(executeAction)
		End Sub
End Class

#End Region

End Namespace
