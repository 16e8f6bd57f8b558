''' <summary>
''' Интерфейс предстовления
''' </summary>
''' <remarks></remarks>
Public Interface IView

    ''' <summary>
    ''' Сохранением статуса будет заниматься коллекция, которая обернет IState
    ''' </summary>
    Property Controller() As IController
    ''' <summary>
    ''' IState exposes View back, so a view and its state refer to each other.
    ''' </summary>
    Property State() As IState

End Interface
