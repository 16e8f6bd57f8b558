' Holds the managers list selection and search state. It stores the current grid row, a manager ID
' that the controller sets after editing and clears after deleting, a found-rows count and a
' search column. Setting CurrentRow raises a state change aimed at the toolbar, so command
' enablement follows the selection.
Imports System.Windows.Forms
Imports OBVEVO.UIBase
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class ManagerListViewState
    Inherits BaseState

#Region " Constructor, Properties "

    Public ReadOnly Property ParentControl() As ManagerListForm
        Get
            Return View
        End Get
    End Property

    Public SelectedManagerId As Guid = Guid.Empty

    Private _currentRow As Xceed.Grid.DataRow

    Public Property CurrentRow() As Xceed.Grid.DataRow
        Get
            Return _currentRow
        End Get
        Set(ByVal Value As Xceed.Grid.DataRow)
            _currentRow = Value
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolbarMain)
        End Set
    End Property


    ''' <summary>
    ''' Throws when no row is selected, which is why the controller enables the commands that use it
    ''' only when IsSelected is true.
    ''' </summary>
    Public ReadOnly Property CurrentManagerID() As Guid
        Get
            Return CurrentManager.manager_id
        End Get
    End Property

    Public ReadOnly Property CurrentManager() As ManagerDS.ManagerRow
        Get
            ' Reads the bound ManagerDataTable at the grid row's Index. For example, grid row 3
            ' returns table row 3, which holds only while the grid's row order matches the
            ' table's.
            Return CType(CType(CurrentRow.GridControl, Xceed.Grid.GridControl).DataSource, ManagerDS.ManagerDataTable)(CurrentRow.Index)
        End Get
    End Property

    Public ReadOnly Property IsSelected() As Boolean
        Get
            Return Not CurrentRow Is Nothing
        End Get
    End Property

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Private _foundRowsCount As Integer

    Public Property FoundRowsCount() As Integer
        Get
            Return _foundRowsCount
        End Get
        Set(ByVal value As Integer)
            _foundRowsCount = value
        End Set
    End Property

    Private _searchColumn As String
    Public Property SearchColumn() As String
        Get
            Return _searchColumn
        End Get
        Set(ByVal value As String)
            _searchColumn = value
        End Set
    End Property

#End Region

End Class
End Namespace
