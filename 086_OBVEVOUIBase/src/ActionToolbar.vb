''' <summary>
''' Action with extra toolbar display options. The constructors only forward to the matching
''' Action constructor and set none of these properties, so callers assign them after
''' construction.
''' </summary>
Public Class ActionToolbar : Inherits Action

    Public Property IsAdd As Boolean

    Public Property IsVisibleText As Boolean

    ''' <summary>
    ''' The only option that starts as True. The others start as False, Nothing, or
    ''' FontStyle.Regular (value 0).
    ''' </summary>
    Public Property IsPrintPlus As Boolean = True

    ''' <summary>
    ''' Настраиваемые свойства стиля шрифта для панели инструментов
    ''' </summary>
    Public Property FontStyle As System.Drawing.FontStyle

    ''' <summary>
    ''' Настраиваемый текст всплывающей подсказки
    ''' </summary>
    Public Property ToolTipText As String

    ''' <summary>
    ''' Инициализация нового объекта действия
    ''' </summary>
    ''' <param name="command">Команда, соответствующая действию</param>
    Public Sub New(ByVal command As String)
        MyBase.new(command)
    End Sub

    ''' <summary>
    ''' Инициализация нового объекта действия
    ''' </summary>
    ''' <param name="command">Команда, соответствующая действию</param>
    ''' <param name="title">Текст действия, выводимый в UI</param>
    Public Sub New(ByVal command As String, ByVal title As String)
        MyBase.new(command, title)
    End Sub

    ''' <summary>
    ''' Инициализация нового объекта действия
    ''' </summary>
    ''' <param name="command">Команда, соответствующая действию</param>
    ''' <param name="title">Текст действия, выводимый в UI</param>
    ''' <param name="imageName">Имя файла, соответствующего изображению действия, выводимого в UI</param>
    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String)
        ' Overloads differ only by parameter types. With four arguments, the type of the
        ' fourth chooses between ActionTypes and Shortcut, so pass a typed enum value to reach
        ' the intended one.
        MyBase.new(command, title, imageName)
    End Sub

    ''' <summary>
    ''' Инициализация нового объекта действия
    ''' </summary>
    ''' <param name="command">Команда, соответствующая действию</param>
    ''' <param name="title">Текст действия, выводимый в UI</param>
    ''' <param name="imageName">Имя файла, соответствующего изображению действия, выводимого в UI</param>
    ''' <param name="actionType">Тип действия (<see cref="ActionTypes"/>)</param>
    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, ByVal actionType As ActionTypes)
        MyBase.new(command, title, imageName, actionType)
    End Sub

    ''' <summary>
    ''' Инициализация нового объекта действия
    ''' </summary>
    ''' <param name="command">Команда, соответствующая действию, инициирующему вывод подменю</param>
    ''' <param name="title">Текст действия, выводимый в UI</param>
    ''' <param name="imageName">Имя файла, соответствующего изображению действия, выводимого в UI</param>
    ''' <param name="actionType">Тип действия (<see cref="ActionTypes"/>)</param>
    ''' <param name="subActions">Набор действий при инициации вывода подменю <see cref="UIBase.Action"/>[]</param>
    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, ByVal actionType As ActionTypes, ByVal subActions() As Action)
        ' subActions is passed through unchanged and is used when the action opens a submenu.
        MyBase.new(command, title, imageName, actionType, subActions)
    End Sub

    ''' <summary>
    ''' Инициализация нового объекта действия
    ''' </summary>
    ''' <param name="command">Команда, соответствующая действию</param>
    ''' <param name="title">Текст действия, выводимый в UI</param>
    ''' <param name="imageName">Имя файла, соответствующего изображению действия, выводимого в UI</param>
    ''' <param name="shortcut">Комбинация клавиш, соответствующая действию</param>
    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, ByVal shortcut As Shortcut)
        MyBase.new(command, title, imageName, shortcut)
    End Sub

End Class
