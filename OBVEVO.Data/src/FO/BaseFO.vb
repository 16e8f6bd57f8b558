Imports System.Data
Imports GARTARO.Filters.Core
Imports OBVEVO.Common.CS.DataMap

Namespace FO

    ''' <summary>
    ''' The tables and columns of the database the users' filters of the lists can name (a filter's
    ''' condition reads "Table.column = @fcolumn0"); the filter dialogs take it as their home.
    ''' Registry is no table: its filter_queue and filter_part carry the queue and part the
    ''' registry lists take out of a filter and read by themselves.
    ''' </summary>
    Public Class AMADataMap
        Inherits DatabaseDescription

        ''' <summary>The one description the filter objects' tables stand in.</summary>
        Friend Shared ReadOnly Current As New AMADataMap()

        ''' <summary>The table of the description with the name, made on first use.</summary>
        Friend Function Table(ByVal name As String, ByVal title As String) As TableDList
            SyncLock Me
                Dim result As TableDList = FindTableByName(name)
                If result Is Nothing Then result = New TableDList(Me, Nothing, name, title, title)
                Return result
            End SyncLock
        End Function

    End Class

    ''' <summary>What the filter objects share to describe their fields and predefined filters.</summary>
    Public NotInheritable Class FOHelper

        Private Sub New()
        End Sub

        ''' <summary>A column of a table as the filters name it.</summary>
        Public Shared Function Column(ByVal table As String, ByVal tableTitle As String, ByVal name As String, ByVal type As SqlDbType, ByVal title As String) As UFieldD
            Dim list As TableDList = AMADataMap.Current.Table(table, tableTitle)
            Dim existing As UFieldD = list.FindFieldByName(name)
            If existing IsNot Nothing Then Return existing
            Return New UFieldD(list, name, type, 0, title)
        End Function

        ''' <summary>A predefined filter with the name and the conditions (all of them filled in).</summary>
        Public Shared Function Filter(ByVal specs As FilterItemsSpecs, ByVal name As String, ByVal ParamArray items As CustomFilterItem()) As NamedCustomDBFilter
            Dim result As New NamedCustomDBFilter(specs, name)
            For Each item As CustomFilterItem In items
                result.FieldFilters.Add(item)
            Next
            Return result
        End Function

        ''' <summary>The filter of the list with the name among the filters, else Nothing.</summary>
        Public Shared Function FindByName(ByVal filters As IList, ByVal name As String) As NamedCustomDBFilter
            For Each item As Object In filters
                Dim named As NamedCustomDBFilter = TryCast(item, NamedCustomDBFilter)
                If named IsNot Nothing AndAlso named.Name = name Then Return named
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' A list's filter object: the fields a user's filter can name (F of each derived object) and
    ''' the filters the list offers ready-made — the first choice (PredefinedFilters, the first of
    ''' which, AllFilter, takes everything) and the second (SecondPredefinedFilters).
    ''' </summary>
    Public MustInherit Class BaseFO

        Private ReadOnly _all As NamedCustomDBFilter
        Private ReadOnly _predefined As New ArrayList()
        Private ReadOnly _second As New ArrayList()

        Protected Sub New(ByVal specs As FilterItemsSpecs, ByVal allName As String)
            _all = New NamedCustomDBFilter(specs, allName)
            _predefined.Add(_all)
        End Sub

        ''' <summary>The filter that takes the whole list.</summary>
        Public ReadOnly Property AllFilter As NamedCustomDBFilter
            Get
                Return _all
            End Get
        End Property

        Public Overridable ReadOnly Property PredefinedFilters As IList
            Get
                Return _predefined
            End Get
        End Property

        Public Overridable ReadOnly Property SecondPredefinedFilters As IList
            Get
                Return _second
            End Get
        End Property

        Protected Sub AddPredefined(ByVal filter As NamedCustomDBFilter)
            _predefined.Add(filter)
        End Sub

        Protected Sub AddSecond(ByVal filter As NamedCustomDBFilter)
            _second.Add(filter)
        End Sub

    End Class

End Namespace
