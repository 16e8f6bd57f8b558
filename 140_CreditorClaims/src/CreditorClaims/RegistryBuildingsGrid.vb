' Builds a grid of construction objects in the creditor registry as of a given date. Static column
' and grouping arrays are handed to the base view through overridden properties. The controller
' comes from a shared buildings controller instance, and view state is created and read as
' BuildingContentState. After the base interface loads, the two money columns get a centered cell
' viewer.
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid

Namespace CreditorClaims
''' <summary>
''' Грид для объектов строительств в реестре на конкретною даты
''' </summary>
Public Class RegistryBuildingsGrid
    Inherits RegistryRequirementView
    Public Const RegistryObjectGridName As String = "RegistryObjectBuildings grid"

    ''' <summary>
    ''' Field names here are the keys used in LoadInterface. The number column carries the initial
    ''' ascending sort, and the two sum columns are typed as currency.
    ''' </summary>
    Private Shared columns() As ColumnInfo = {
        New ColumnInfo("number", "№", 30, True, True, SortDirection.Ascending, 0),
        New ColumnInfo("name", "Наименование", 300, True, True),
        New ColumnInfo("fulladdress", "Адрес", 480, True, True),
        New ColumnInfo("building_sum", "Уплачено застройщику", 300, True, True, GridColumnTypes.Currency),
        New ColumnInfo("building_rest", "Размер неисполненных обязательств", 300, True, True, GridColumnTypes.Currency)
    }

    Private Shared groups() As GroupingInfo = { _
                New GroupingInfo("Одним списком", "WithoutGroupingSettings")}


    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' The getter always returns the shared buildings controller, whatever was assigned; the setter
    ''' only forwards the value to the base class.
    ''' </summary>
    Public Overrides Property Controller() As OBVEVO.UIBase.IController
        Get
            Return BuildingsController.RegistryObjectBuildingsControllerInstance
        End Get
        Set(ByVal value As OBVEVO.UIBase.IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New BuildingContentState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' DirectCast throws if State holds any type other than BuildingContentState, and
            ' yields Nothing when State is Nothing.
            Return DirectCast(State, BuildingContentState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return columns
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            Return "_queueString"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return RegistryObjectGridName
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return groups
        End Get
    End Property

    Private ReadOnly Property MyContentViewState() As BuildingContentState
        Get
            Return DirectCast(State, BuildingContentState)
        End Get
    End Property

    Protected Overrides Sub InitView()
        MyBase.InitView()

    End Sub

    Public Overrides Sub LoadInterface(ByVal [readOnly] As Boolean)
        MyBase.LoadInterface([readOnly])

        ' Columns are looked up by the same field names as the columns array, so renaming a column
        ' there means changing these keys too.
        ContentViewGrid.Grid.Columns("building_sum").CellViewer = New CenteredTextRow()
        ContentViewGrid.Grid.Columns("building_rest").CellViewer = New CenteredTextRow()
    End Sub
End Class
End Namespace
