' Fixed "Новый фильтр" menu entry that passes "FilterEditor" as the second FilterSimple argument.
Namespace OBVEVO.UI

    ''' <summary>
    ''' Фильтр "Новый фильтр"
    ''' </summary>
    Public Class FilterSimpleNew
        Inherits FilterSimple

        Public Sub New()
            MyBase.New("Новый фильтр", "FilterEditor")
        End Sub

    End Class

End Namespace
