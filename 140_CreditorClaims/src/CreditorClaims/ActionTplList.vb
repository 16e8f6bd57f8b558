' Shows the action templates for the selected procedure template in a grid built on
' ExtGridControl, with fixed default columns, alongside a set of command-name constants. The grid
' always reports the shared ActionTemplate controller and uses an ActionTemplateDataSource as its
' state. RefreshView loads nothing until a procedure template is selected. Once one is, it saves
' the grid settings and reloads the interface.
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Common.CS.UI.Grids
Namespace CreditorClaims
Public Class ActionTemplateGrid
	Inherits ExtGridControl

    ''' <summary>
    ''' Shared by every grid instance; only the priority column is given a sort direction
    ''' (ascending), and only custom is given the Boolean column type.
    ''' </summary>
    Private Shared columns() As ColumnInfo = _
  {
    New ColumnInfo("priority", "Приоритет", 80, True, True, Xceed.Grid.SortDirection.Ascending, 0),
    New ColumnInfo("custom", "Польз.", 70, True, True, GridColumnTypes.Boolean),
    New ColumnInfo("name", "Наименование", 200, True, True),
    New ColumnInfo("c_date", "Контрольная дата", 200, True, True)
  }
	Public Sub New()
		MyBase.New()
    End Sub	

    Public Overrides Property Controller() As OBVEVO.UIBase.IController
        Get
            ' The getter ignores any value passed to the setter and always returns the shared
            ' instance.
            Return ActionTemplateController.ActionTplControllerInstance
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IController)
            MyBase.Controller = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' Builds a new data source around this grid on each read.
            Return New ActionTemplateDataSource(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return CType(Me.State, ActionTemplateDataSource)
        End Get
    End Property


    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return columns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "Actions templates grid"
        End Get
    End Property


    Public Overrides Sub RefreshView()
        ' Without a selected procedure the grid shows the alert and loads nothing.
        If Not AMAState.IsProcedureSelect Then
            lblProcedureAlert.Text = "Выберите шаблон процедуры в правом верхнем углу!"
            ShowProcedureAlert(True)
            Exit Sub
        End If

        ' Settings are not saved while the state is applying them, so a refresh during that step
        ' does not write them back.
        If Not Me.ContentViewState.ApplyingSettings Then
            SaveSettings()
        End If
        Me.LoadInterface(True)
    End Sub

End Class

Public NotInheritable Class ActionTemplateCommands
	Inherits Object
    Public Const NewActionCommand As String = "NewTplAction"
    Public Const EditActionCommand As String = "EditTplAction"
    Public Const DeleteActionCommand As String = "DeleteTplAction"
    Public Const PrintActionCommand As String = "TplActionPrint"
    Public Const RefreshActionListCommand As String = "RefreshTplActionList"
    Public Const SelectProcedureCommand As String = "SelectProcedure"

End Class
End Namespace
