Namespace Lookup
Public Class LookupSettings
    Public ReadOnly Title As String
    Public ReadOnly Filters As LookupFilter()
    Public IsMultiSelect As Boolean
    Public FilterDefault As LookupFilter
    ''' <summary>
    ''' Доступность кнопки удаления объекта из системы (объекта, противоположного
    ''' текущему окну лукапа). Пример: UCListComboLookup для выбора счёта должника.
    '''  Когда выбираем счёт, можно его удалить.
    ''' </summary>
    ''' <remarks></remarks>
    Public IsBtnDelVisible As Boolean = False
    Public IsUnderTesting As Boolean
    Public TypeOfLookup As TypeLookup
    Public IsBtnCreateVisible As Boolean = True
    Public Shared SupportIsActive As Boolean
    Private Sub New(ByVal title As String)
        Me.Title = title
    End Sub


    Public Sub New(ByVal title As String, ByVal lookupFilters As LookupFilter(), Optional ByVal type As TypeLookup = TypeLookup.Lookup)
        Me.New(title)
        Me.Filters = lookupFilters
        ' SupportIsActive is read only at construction, so changing it later leaves existing
        ' settings as they are. When False, this turns off analytics search on the filter objects
        ' themselves, which may be shared instances such as LFilters fields. Filters must then be
        ' non-null and hold no Nothing.
        If Not LookupSettings.SupportIsActive Then
            For Each item In Filters
                item.Analytics.SearchInAnalytics = False
            Next
        End If
        Me.TypeOfLookup = type
    End Sub
End Class
End Namespace
