' Keeps the state of the worker list form: the current worker row, the selected rows, debtor and
' procedure ids, the current worker id and a flag. Changing CurrentWorker or SelectedRows, or
' calling RefreshToolBar, raises "CurrentItemChanged_ToolBar" with the form's worker toolbar so
' listeners can update it. The id and flag properties only store values and raise nothing.
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
''' <summary>
''' Состояние списка сотрудников.
''' </summary>
''' <remarks></remarks>
Public Class WorkerState
    Inherits BaseState

    Private _currentWorker As OBVEVO.Data.WorkerDS.WorkerRow = Nothing
    ''' <summary>
    ''' Guid.Empty is the "not set" value for each id field until a caller assigns one.
    ''' </summary>
    Private _deptorID As Guid = Guid.Empty
    Private _manProcID As Guid = Guid.Empty
    Private _currentWorkerID As Guid = Guid.Empty
    Private _isUserDeptor As Boolean = False
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so readers can enumerate it before anything is
    ''' assigned.
    ''' </summary>
    Private _selectedRows As IList = New ArrayList()

    Public Sub New(ByVal ownerView As IView)
        MyBase.New(ownerView)
    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' The view must be a WorkerListForm. Otherwise this cast, and therefore both setters below,
    ''' throw.
    ''' </summary>
    Public ReadOnly Property ParentControl() As Global.Dismissal.WorkerListForm
        Get
            Return CType(View, Global.Dismissal.WorkerListForm)
        End Get
    End Property

    Public Property CurrentWorker() As OBVEVO.Data.WorkerDS.WorkerRow
        Get
            Return Me._currentWorker
        End Get
        Set(ByVal Value As OBVEVO.Data.WorkerDS.WorkerRow)
            Me._currentWorker = Value
            ' The value is stored first so that listeners see the new worker when the event fires.
            MyBase.RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
        End Set
    End Property

    Public Property SelectedRows() As IList
        Get
            Return Me._selectedRows
        End Get
        Set(ByVal Value As IList)
            Me._selectedRows = Value
            ' Only assigning a new list raises the event, so adding to or removing from the
            ' existing list in place does not.
            MyBase.RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
        End Set
    End Property

    Public Property DeptorID() As Guid
        Get
            Return Me._deptorID
        End Get
        Set(ByVal Value As Guid)
            Me._deptorID = Value
        End Set
    End Property

    Public Property ManProcID() As Guid
        Get
            Return Me._manProcID
        End Get
        Set(ByVal Value As Guid)
            Me._manProcID = Value
        End Set
    End Property

    Public Property IsUserDeptor() As Boolean
        Get
            Return Me._isUserDeptor
        End Get
        Set(ByVal Value As Boolean)
            Me._isUserDeptor = Value
        End Set
    End Property

    Public Property CurrentWorkerID() As Guid
        Get
            Return Me._currentWorkerID
        End Get
        Set(ByVal Value As Guid)
            Me._currentWorkerID = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Обновляет состояние панели инструментов.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshToolBar()
        ' Lets callers notify the toolbar after changes that do not go through the CurrentWorker
        ' or SelectedRows setters, such as editing SelectedRows in place.
        MyBase.RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
    End Sub

#End Region

End Class
End Namespace
