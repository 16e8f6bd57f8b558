Imports OBVEVO.Common.CS.UI.Grids
Imports System.Windows.Forms
Imports System.Data
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.UIBase.Lookup

Namespace Lookup
''' <summary>
''' Base for lookup data sources. Subclasses supply LoadData, and when IsCreateNewObject is set they
''' may offer a create dialog through CreateDialogNewObject.
''' </summary>
Public MustInherit Class LookupFilter
    Public Title As String
    Public IsFirstFilterInList As Boolean = False
    ''' <summary>
    ''' Содержит ли фильтр в себе аналитику, по которой надо вести поиск
    ''' </summary>
    Public Analytics As OptionsForAnalytics = New OptionsForAnalytics()
    ''' <summary>
    ''' UCListLookup uses Columns(0).FieldName as the default title field and compares every column
    ''' to find a newly created row. The array must therefore be non-empty and name fields present
    ''' in the LoadData table.
    ''' </summary>
    Public Columns As ColumnInfo()
    ''' <summary>
    ''' Дочерние списки фильтров. Каждый из них, как правило, должен начинаться с
    ''' не-первого фильтра, то есть, с заголовка iteration (не могут вложенные проход в них)
    ''' </summary>
    Public Children As LookupFilter()
    ''' <summary>
    ''' Lists and combo boxes display a filter through ToString, which gives its Title.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Title
    End Function
    ''' <summary>
    ''' Возможность создания нового объекта из данного фильтра. На данный момент
    ''' реально есть только для одного фильтра - Контакты (LFilters.Contacts).
    ''' </summary>
    Public IsCreateNewObject As Boolean



    ''' <summary>
    ''' Загрузка объектов для выгрузки в комбо-бокс,
    ''' завершение инициализации фильтра (если это стало необходимым в,
    ''' процессе заполнения доступных ИД - например, в тех случаях, когда
    ''' объекты должны подходить по некоторым основным критерияим,
    ''' например, Организации должны быть из текущего региона)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function LoadData() As DataTable

    ''' <summary>
    ''' Создание объекта-формы для создания объекта, из которого был вызван фильтр
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CreateDialogNewObject() As Form
        ' Nothing means no dialog. UCListLookup then raises Selected for the create-new entry
        ' itself.
        Return Nothing
    End Function
    ''' <summary>
    ''' Создание объекта-формы для создания объекта, из которого был вызван фильтр
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CreateDialogNewObjectOfAnalytics(contact As ContactLite, showForms As Boolean, Optional forcedShowForms As Boolean = True) As DataRow
        ' Nothing means no row was created.
        Return Nothing
    End Function

    ''' <summary>
    ''' Удаление объекта соответствующего фильтра. Справочная информация.
    ''' Применяется как автоматизация работы кнопок, стоящих рядом с лукапами
    ''' для их объединения в таких местах, как дерево должников, аккаунты
    ''' должников, пакет аккаунома и т.д.
    ''' </summary>
    ''' <param name="deletedObject">удаляемый объект</param>
    ''' <remarks></remarks>
    Public Overridable Sub DeleteObject(ByVal owner As Form, ByVal deletedObject As Object)

    End Sub

    ''' <summary>
    ''' One array shared by every filter, so changing an element changes it for all of them. Only
    ''' stitle carries a sort, ascending.
    ''' </summary>
    Public Shared ColumnsAnalytics As ColumnInfo() = New ColumnInfo() {
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.analytics_image, String.Empty, 7, True, True),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.addressf, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.ogrn, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.okpo, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.region, String.Empty, 100, True, False, GridColumnTypes.String),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.stitle, String.Empty, 100, True, False, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
                        New ColumnInfo(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.title, String.Empty, 100, True, False, GridColumnTypes.String)}
    ''' <summary>
    ''' Context ids; each is Guid.Empty until set.
    ''' </summary>
    Public DocID As Guid
    Public ManProcId As Guid
    Public ManagerID As Guid
    Public ProcedureID As Guid
    Public DeptorID As Guid
End Class
End Namespace
