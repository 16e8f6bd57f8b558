Namespace OBVEVO.UI
''' <summary>
''' Конструктор пустого фильтра. используется для установки размещения фильтров в ряд если они не переполняются
''' </summary>
Public Class FilterSimpleEmpty
    Inherits FilterSimple

    ''' <summary>
    ''' Passes an empty title and command, so this item carries no name and runs nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New(String.Empty, String.Empty)
    End Sub
End Class
End Namespace
