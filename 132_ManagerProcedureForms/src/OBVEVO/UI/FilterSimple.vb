' Menu item model for a filter. It wraps a data-table name and shows whether that filter is the
' one applied in the workspace. IsCurrent compares Title with the name of the first current
' filter, which it reads through the main controller's state. Refresh raises a change notice for
' IsCurrent so bound views read it again after the filter changes.
Imports OBVEVO.UIBase
Imports GARTARO.Filters.Core
Imports ManagerProcedureForms

Namespace OBVEVO.UI
''' <summary>
''' Оболочка меню фильтра
''' </summary>
Public Class FilterSimple
    Inherits UIActionBase

    Public Sub New(ManagerProcedureListDataTable As String)
        ' The one-argument form builds the second base argument by adding a prefix, so "Debtors"
        ' becomes "Filter.Debtors".
        Me.New(ManagerProcedureListDataTable, "Filter." & ManagerProcedureListDataTable)
    End Sub

    Public Sub New(MPLDataTable As String, sonDoc As String)
        MyBase.New(MPLDataTable, sonDoc, False)
    End Sub

    Public ReadOnly Property IsCurrent As Boolean
        Get
            If CurrentFilter Is Nothing Then
                Return False
            Else
                Return Title = CurrentFilter.Name
            End If
        End Get
    End Property

    Protected Overridable ReadOnly Property CurrentFilter As NamedCustomDBFilter
        Get
            Return AMAState?.ContentView?.ContentViewState?.CurrentFilter.First
        End Get
    End Property

    Protected ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Overrides Sub Refresh()
        Me.OnPropertyChanged("IsCurrent")
    End Sub

End Class
End Namespace
