Namespace Lookup
''' <summary>
''' Analytics search is off by default. LookupSettings also forces it off on its filters whenever
''' SupportIsActive is False.
''' </summary>
Public Class OptionsForAnalytics
    Public SearchInAnalytics As Boolean = False
    Private _category_search As String
    ''' <summary>
    ''' Категория, на появление которой нужно отреагировать при создании поисковой задачи для лукапа
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CategorySearch() As String
        Get
            Return _category_search
        End Get
        Set(ByVal value As String)
            _category_search = value
        End Set
    End Property


End Class
End Namespace
