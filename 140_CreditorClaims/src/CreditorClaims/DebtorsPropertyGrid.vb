' Grid view of a debtor's property records. It defines the default groupings and columns, gives
' the grid a fixed name, and links the grid to the shared controller and to a view-state object.
' Reading Controller returns the static DebtorsPropertyController instance, not the value passed
' to the setter. Each read of CurrentState builds a fresh DebtorsPropertyViewState bound to this
' grid. ContentViewState casts the state the base class already holds.
Imports Interop.Instruction
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' Представление имущества должника.
''' </summary>
Public Class DebtorsPropertyGrid : Inherits ExtGridControl
    ''' <summary>
    ''' Группировки по умолчанию.
    ''' </summary>
    Private Shared groupingInfos As GroupingInfo() = New GroupingInfo() _
    {
        New GroupingInfo("По имуществу", "PropName"),
        New GroupingInfo("По третьему лицу", "PropOwner")
    }

    ''' <summary>
    ''' Колонки по умолчанию.
    ''' </summary>
    Private Shared columnInfos As ColumnInfo() = New ColumnInfo() _
    {
        New ColumnInfo("PropNumber", "Номер", 50, True, True, Xceed.Grid.SortDirection.Ascending, 0),
        New ColumnInfo("PropName", "Имущество", 250, True, True),
        New ColumnInfo("PropOwner", "В пользовании", 250, True, True),
        New ColumnInfo("PropPriceEstimation", "Рыночная стоимость", 120, True, True, GridColumnTypes.Currency),
        New ColumnInfo("PropNote", "Примечание", 200, True, True),
        New ColumnInfo("PropPricePermanent", "Остаточная стоимость", 120, True, False, GridColumnTypes.Currency),
        New ColumnInfo("PropPriceBalance", "Первоначальная стоимость", 120, True, False, GridColumnTypes.Currency)
    }

    Public Sub New()
        MyBase.New()
        ' Turns on the instruction link for this grid. The "ServiceInstruction" command in the
        ' controller opens it.
        IsShowInstruction = True
    End Sub


    ''' <summary>
    ''' Контроллер.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            ' Whichever DebtorsPropertyController was constructed last. This is Nothing until one
            ' has been created.
            Return DebtorsPropertyController.DebtorsPropertyControllerInstance
        End Get
        Set(ByVal value As IController)
            ' Stored in the base class only. The getter above never reads it back.
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Состояние.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' Not cached: every read allocates a new state object for this grid.
            Return New DebtorsPropertyViewState(Me)
        End Get
    End Property

    ''' <summary>
    ''' Состояние.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' DirectCast throws InvalidCastException if the base State holds any other
            ' GridViewState type.
            Return DirectCast(State, DebtorsPropertyViewState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As IList
        Get
            ' The same shared array is returned to every grid instance, so changing it affects all
            ' of them.
            Return groupingInfos
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As IList
        Get
            ' Shared array. The "PropNumber" entry carries the default ascending sort at index 0.
            ' The last two currency columns are created with the fifth flag False, unlike the
            ' rest.
            Return columnInfos
        End Get
    End Property

    ''' <summary>
    ''' Имя табличного представления.
    ''' </summary>
    Public Overrides ReadOnly Property GridName() As String
        Get
            ' Fixed name, identical for all instances of this grid.
            Return "DebtorsProperty grid"
        End Get
    End Property

End Class
End Namespace
