' Holds a list view's selection and data: the current grid row, the displayed list and a current
' item object. Only a change of CurrentRow raises a state-change event aimed at the toolbar, so
' enabled actions can be re-evaluated. ItemSelected, CurrentIndex and ItemCount are derived from
' the row and the list.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class ObjectListViewState
    Inherits BaseState

    Public Sub New(ByVal V As IView)
        MyBase.New(V)
    End Sub

    Private _currentRow As Xceed.Grid.DataRow

    Public ReadOnly Property ParentControl() As ObjectListControl
        Get
            ' The cast requires the view to be an ObjectListControl; CurrentRow's setter depends
            ' on it for the toolbar.
            Return CType(Me.View, ObjectListControl)
        End Get
    End Property

    Public Overridable Property CurrentRow() As Xceed.Grid.DataRow
        Get
            Return _currentRow
        End Get
        Set(ByVal value As Xceed.Grid.DataRow)
            _currentRow = value
            ' Raised on every assignment, including Nothing or the same row, so the toolbar is
            ' refreshed each time.
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.ActionToolbar)
        End Set
    End Property

    Private _currentDatasource As System.Collections.IList
    Public Overridable Property CurrentDataSource() As System.Collections.IList
        Get
            Return _currentDatasource
        End Get
        Set(ByVal value As System.Collections.IList)
            _currentDatasource = value
        End Set
    End Property

    ''' <summary>
    ''' Not updated by row changes in this class; ObjectListControl.UpdateData reads it to reselect
    ''' the matching row.
    ''' </summary>
    Private _CurrentItem As Object = Nothing

    Public Overridable Property CurrentItem() As Object
        Get
            Return _CurrentItem
        End Get
        Set(ByVal value As Object)
            _CurrentItem = value
        End Set
    End Property

    Public ReadOnly Property ItemSelected() As Boolean
        Get
            Return Not Me.CurrentRow Is Nothing
        End Get
    End Property

    Public ReadOnly Property CurrentIndex() As Integer
        Get
            ' -1 when no row is current; otherwise the row Index, which the control treats as the
            ' position in CurrentDataSource.
            If Me.CurrentRow Is Nothing Then
                Return -1
            End If
            Return CurrentRow.Index
        End Get
    End Property

    Public ReadOnly Property ItemCount() As Integer
        Get
            ' A missing list counts as empty, so the result is 0 rather than an error.
            If Me.CurrentDataSource Is Nothing Then Return 0
            Return CurrentDataSource.Count
        End Get
    End Property

End Class
End Namespace
