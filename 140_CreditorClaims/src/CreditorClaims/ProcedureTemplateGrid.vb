' Defines how the procedure-template grid looks. It has four fixed columns: full name, short name,
' a boolean user flag and parent type. It has no default grouping and a fixed grid name. The
' Controller getter always returns the shared ProcedureTemplateController2 instance, whatever was
' assigned, while the setter still passes the value to the base class. CurrentState builds a new
' ProcedureGridController on each read, and ContentViewState casts the stored State back to that
' type. RefreshView saves the settings and then reloads the interface.
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Grids

Namespace CreditorClaims
''' <summary>
''' Определяет внешний вид грида шаблонов процедур
''' </summary>
Public Class ProcedureTemplateGrid
    Inherits ExtGridControl

    ''' <summary>
    ''' Shared, so every grid instance returns this same array from DefaultColumns.
    ''' </summary>
    Private Shared _baseColumns() As ColumnInfo = _
                            New ColumnInfo() { _
                                            New ColumnInfo("readablename", "Процедура", 100, True, True), _
                                            New ColumnInfo("shortname", "Процедура (кратк.)", 120, True, True), _
                                            New ColumnInfo("custom", "Польз.", 70, True, True, GridColumnTypes.Boolean), _
                                            New ColumnInfo("parent_name", "Тип", 150, True, True)}

    Public Overrides Property Controller() As IController
        Get
            Return ProcedureTemplateController2.ProcedureTplControllerInstance
        End Get
        Set(ByVal Value As IController)
            MyBase.Controller = Value
        End Set
    End Property

#Region " Определение состояния вида "

    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New ProcedureGridController(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return CType(Me.State, ProcedureGridController)
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            ' Nothing here means the grid starts with no grouping.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return _baseColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "Procedures templates grid"
        End Get
    End Property    

    Public Overrides Sub RefreshView()
        ' Settings are not saved while they are being applied, so a refresh during loading does
        ' not write back settings that are only half applied.
        If Not ContentViewState.ApplyingSettings Then SaveSettings()
        LoadInterface(True)
    End Sub

End Class
End Namespace
