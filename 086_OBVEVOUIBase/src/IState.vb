''' <summary>
''' Должен содержать данные состояния формы. 
''' Изменение какого либо свойства,
'''  задаёт новый статус и соответствующие состояние View
''' </summary>
''' <remarks></remarks>
Public Interface IState
    ''' <summary>
    ''' Представление, которому принад лежит состояние
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property View() As IView

    ''' <summary>
    ''' Typed as Object, so readers must cast it to whatever type the state expects.
    ''' </summary>
    Property ActionArgs() As Object
End Interface
