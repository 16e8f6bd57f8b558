' Holds the UI state of a grid-based content view: selection, current row and its Guid key,
' loading flag, search column, grid settings and the active pair of filters, and builds the filter
' lists shown in the filter pickers. Subclasses supply the data source, key column, predefined
' filters and filter type by overriding the Overridable members, whose base versions return
' Nothing or empty lists. Changing the selection, grid settings or filter raises the toolbar
' state-changed event through the base class. CurrentRow records its key only while IsLoading is
' False, and IsLoading starts as True, so the loading code must clear it afterwards.
Imports Xceed.Grid
Imports Xceed.Grid.Collections
Imports OBVEVO.Data.ViewDocumentsDS
Imports OBVEVO.Data
Imports OBVEVO.UI
Imports OBVEVO.Common.CS
Imports OBVEVO.UIBase
Imports OBVEVO.Data.BO
Imports GARTARO.Filters.Core
Imports OBVEVO.Common

Namespace CreditorClaims
    Public Class GridViewState
        Inherits BaseState

        Private m_SelectedRows As IList
        Private m_CurrentRow As System.Data.DataRow
        ''' <summary>
        ''' Stays Guid.Empty until a row whose key column holds a Guid is assigned while not
        ''' loading, or until CurrentIndex is set directly.
        ''' </summary>
        Private m_CurrentIndex As Guid = Guid.Empty
        ''' <summary>
        ''' Starts True, so rows assigned during the first load do not overwrite CurrentIndex.
        ''' </summary>
        Private m_IsLoading As Boolean = True
        Private m_SearchColumn As String
        Private m_GridSettings As USettings.GridSettings
        Private m_CurrentFilter As FilterPair ' фильтр
        Private m_SavedFilter As Boolean = True ' Начальные фильтры будут накладываться при первой загрузке
        Private m_ApplyingSettings As Boolean = False


        'Протектед оставил тут на будущее, при случае поменять на public если надо
        Protected ReadOnly Property AMAState As WorkspaceState
            Get
                ' Throws if the view's controller does not implement MainController.
                Return DirectCast(Me.View.Controller, MainController).AMAState
            End Get
        End Property

        Public Sub New(ByVal ownerView As IView)
            MyBase.New(ownerView)
        End Sub

        ''' <summary>
        ''' DirectCast throws InvalidCastException if the owning view is not a BaseContentView.
        ''' GridContentView below has the same requirement for ExtGridControl.
        ''' </summary>
        Protected ReadOnly Property ContentView() As BaseContentView
            Get
                Return DirectCast(View, BaseContentView)
            End Get
        End Property

        Protected ReadOnly Property GridContentView() As ExtGridControl
            Get
                Return DirectCast(View, ExtGridControl)
            End Get
        End Property

        Public ReadOnly Property GridControl() As BaseXceedListControl
            Get
                Return GridContentView.ContentViewGrid
            End Get
        End Property

        ''' <summary>
        ''' The base has no table. Subclasses that own data override this.
        ''' </summary>
        Public Overridable ReadOnly Property DataSource() As DataTable
            Get
                Return Nothing
            End Get
        End Property

        Public Property SelectedRows() As IList
            Get
                ' Created lazily, so the getter never returns Nothing. After the setter stores
                ' Nothing, the next read yields a fresh empty list.
                If m_SelectedRows Is Nothing Then
                    m_SelectedRows = New ArrayList
                End If
                Return m_SelectedRows
            End Get
            Set(ByVal Value As IList)
                m_SelectedRows = Value
                ' Refreshes the toolbar with the same event as NotifyToolbarChanged, then resets
                ' the navigation panel for the workspace state.
                RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ContentView.ContentViewToolbar)
                UiCommandHelper.ResetNavigationPanel(AMAState)
            End Set
        End Property

        Public Property CurrentRow() As System.Data.DataRow
            Get
                Return m_CurrentRow
            End Get
            Set(ByVal Value As System.Data.DataRow)
                ' Before the row is replaced, the outgoing row is published as LastCurrentRow2.
                ' The exact type check (GetType Is) means subclasses of ViewDocumentsRow and all
                ' other row types clear it instead.
                If Not m_CurrentRow Is Nothing AndAlso m_CurrentRow.GetType Is GetType(ViewDocumentsRow) Then
                    ViewDocumentsController.LastCurrentRow2 = CType(m_CurrentRow, ViewDocumentsRow)
                Else
                    ViewDocumentsController.LastCurrentRow2 = Nothing
                End If

                m_CurrentRow = Value
                If Value Is Nothing Then
                    ' Goes through the SelectedRows setter, so clearing the row also empties the
                    ' selection, refreshes the toolbar and resets navigation.
                    SelectedRows = Nothing
                Else
                    If Not m_IsLoading Then
                        ' Throws if the row lacks the column named by IndexColumnName. A value
                        ' that is not a Guid, such as DBNull, leaves CurrentIndex unchanged.
                        Dim myValue As Object = m_CurrentRow(IndexColumnName)
                        If TypeOf myValue Is Guid Then
                            m_CurrentIndex = CType(myValue, Guid)
                        End If
                    End If

                End If
            End Set
        End Property

        Public Overridable ReadOnly Property IndexColumnName() As String
            Get
                Return "id"
            End Get
        End Property

        Public Property CurrentIndex() As Guid
            Get
                Return m_CurrentIndex
            End Get
            Set(ByVal Value As Guid)
                m_CurrentIndex = Value
            End Set
        End Property

        Public Overridable Sub ClearDataSource()
        End Sub

        Public Property IsLoading() As Boolean
            Get
                Return m_IsLoading
            End Get
            Set(ByVal Value As Boolean)
                m_IsLoading = Value
            End Set
        End Property

        Public Property SearchColumn() As String
            Get
                Return m_SearchColumn
            End Get
            Set(ByVal Value As String)
                m_SearchColumn = Value
            End Set
        End Property

        Public Property CurrentGridSettings() As USettings.GridSettings
            Get
                Return m_GridSettings
            End Get
            Set(ByVal Value As USettings.GridSettings)
                m_GridSettings = Value
                ' Grid settings affect the toolbar, so it is refreshed on every assignment.
                NotifyToolbarChanged()
            End Set
        End Property

        Public Sub NotifyToolbarChanged()
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ContentView.ContentViewToolbar)
        End Sub

#Region "Filters"

        Public Property CurrentFilter() As FilterPair
            Get
                ' Filled lazily on first read with the first predefined filter and, if there is
                ' one, the first second-level filter. With the base's empty lists it stays
                ' Nothing. Assigning Nothing makes the next read rebuild this default.
                If (m_CurrentFilter Is Nothing) AndAlso Me.PredefinedFilters IsNot Nothing AndAlso Me.PredefinedFilters.Count > 0 Then
                    m_CurrentFilter = New FilterPair
                    ' CType throws if the list element is not a NamedCustomDBFilter.
                    m_CurrentFilter.First = CType(Me.PredefinedFilters(0), NamedCustomDBFilter)
                    If Not Me.SecondPredefinedFilters Is Nothing AndAlso Me.SecondPredefinedFilters.Count > 0 Then
                        m_CurrentFilter.Second = CType(Me.SecondPredefinedFilters(0), NamedCustomDBFilter)
                    End If
                End If
                Return m_CurrentFilter
            End Get
            Set(ByVal Value As FilterPair)
                m_CurrentFilter = Value
                NotifyToolbarChanged()
            End Set
        End Property

        Public Overridable ReadOnly Property FilterSpec() As FilterItemsSpecs
            Get
                Return Nothing
            End Get
        End Property


        Public Overridable ReadOnly Property AMAFilterType() As AMAFilterTypes
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property IsFirstFilterVisible() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list on each call, so items added to the result are lost.
        ''' </summary>
        Public Overridable ReadOnly Property PredefinedFilters() As IList
            Get
                Return New ArrayList
            End Get
        End Property

        Public Overridable ReadOnly Property SecondPredefinedFilters() As IList
            Get
                Return New ArrayList
            End Get
        End Property

        Public Overridable ReadOnly Property BlocksFilters() As List(Of List(Of FilterSimple))
            Get
                ' Block order is predefined filters first, then the user's saved filters. A source
                ' that is Nothing or empty contributes no block.
                Dim retVal As New List(Of List(Of FilterSimple))
                Dim filtersList As List(Of FilterSimple)
                filtersList = ToFilterSimpleList(PredefinedFilters)
                If filtersList IsNot Nothing Then retVal.Add(filtersList)
                filtersList = ToFilterSimpleList(GetUserFilters())
                If filtersList IsNot Nothing Then retVal.Add(filtersList)
                Return retVal
            End Get
        End Property

        Public Overridable ReadOnly Property IsCreateFilter() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Function GetUserFilters() As ArrayList
            ' User filters are looked up by the string form of AMAFilterType, so subclasses must
            ' override that property to get their own saved filters.
            Return UserFilter.Instance.GetNamedCustomDBFilters(Me.AMAFilterType.ToString)
        End Function

        Public ReadOnly Property Filters() As FilterSimple()
            Get
                Dim result As New List(Of FilterSimple)
                ' BlocksFilters is rebuilt on each access, so this getter rebuilds the lists and
                ' queries user filters up to three times. Example: predefined [A, B], user [C],
                ' IsCreateFilter True gives A, B, Empty, C, Empty, New.
                If Not (Me.BlocksFilters Is Nothing) AndAlso (Me.BlocksFilters.Count > 0) Then
                    Dim addEmptyRow As Boolean = False
                    For Each filtersList As List(Of FilterSimple) In Me.BlocksFilters

                        If Not (filtersList Is Nothing) AndAlso (filtersList.Count > 0) Then
                            ' A separator goes only between non-empty blocks, never before the
                            ' first one. If no block has filters, the result stays empty and even
                            ' the New entry is not added.
                            If addEmptyRow Then result.Add(New FilterSimpleEmpty)
                            For Each filter As FilterSimple In filtersList
                                result.Add(filter)
                            Next
                            addEmptyRow = True
                        End If

                    Next
                    If IsCreateFilter Then
                        result.Add(New FilterSimpleEmpty)
                        result.Add(New FilterSimpleNew)
                    End If

                End If
                Return result.ToArray
            End Get

        End Property

        Public ReadOnly Property SecondFilters() As FilterSimple()
            Get
                ' Yields an empty array, never Nothing, when there are no second-level filters.
                ' Each entry carries only the filter's name.
                Dim filters As New List(Of SecondFilterSimple)
                If Not (Me.SecondPredefinedFilters Is Nothing) AndAlso Me.SecondPredefinedFilters.Count > 0 Then
                    Dim filtClear As IEnumerable(Of NamedCustomDBFilter) = Me.SecondPredefinedFilters.Cast(Of NamedCustomDBFilter)()

                    filters = filtClear.Select(Function(x) New SecondFilterSimple(x.Name)).ToList
                End If
                Return filters.ToArray
            End Get
        End Property

        Protected Function ToFilterSimpleList(ByVal filters As IList) As List(Of FilterSimple)
            ' Returns Nothing rather than an empty list, which BlocksFilters relies on to skip the
            ' block. ToList forces the Cast, so a non-NamedCustomDBFilter element throws here.
            If Not (filters Is Nothing) AndAlso filters.Count > 0 Then
                Dim filtClear As IEnumerable(Of NamedCustomDBFilter) = filters.Cast(Of NamedCustomDBFilter)()
                Return filtClear.Select(Function(x) New FilterSimple(x.Name)).ToList
            End If

            Return Nothing
        End Function

        Public Sub InitializeStoredFilters()
            ' Both methods delegate to FilterStorageBO without using any state of this instance.
            FilterStorageBO.InitFilters()
        End Sub

        Public Sub SaveStoredFilters()
            FilterStorageBO.SaveFilters()
        End Sub

        Public Property SavedFilter() As Boolean
            Get
                Return m_SavedFilter
            End Get
            Set(ByVal Value As Boolean)
                m_SavedFilter = Value
            End Set
        End Property

        ''' <summary>
        ''' Runs after the first load so the initial filters marked by SavedFilter are not applied
        ''' again. Overrides that need their own first-load handling should still clear the flag.
        ''' </summary>
        Protected Overridable Sub CheckFirstLoading()
            If m_SavedFilter Then
                m_SavedFilter = False
            End If
        End Sub

        Public Property ApplyingSettings() As Boolean
            Get
                Return m_ApplyingSettings
            End Get
            Set(ByVal Value As Boolean)
                m_ApplyingSettings = Value
            End Set
        End Property

#End Region
    End Class

End Namespace
