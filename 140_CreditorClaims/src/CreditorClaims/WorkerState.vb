' State for the worker list form: the current worker row, the selected rows, the debtor and
' procedure ids and the user-is-debtor flag. Assigning CurrentWorker or SelectedRows raises the
' "CurrentItemChanged_ToolBar" state event with the form's worker toolbar so the toolbar can
' react. The id and flag setters raise nothing, and NotifyToolBarChanged raises the same event
' when a caller asks for it.
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace CreditorClaims
    Public Class WorkerState
        Inherits BaseState

        ''' <summary>
        ''' Nothing and Guid.Empty are the starting values before anything is assigned.
        ''' </summary>
        Private _currentWorker As WorkerDS.WorkerRow = Nothing
        Private _deptorID As Guid = Guid.Empty
        Private _currentWorkerID As Guid = Guid.Empty

        Private _manProcID As Guid = Guid.Empty
        Private _isUserDeptor As Boolean = False

        Public ReadOnly Property ParentControl() As Dismissal.WorkerListForm
            Get
                ' The cast fails if the view is not a WorkerListForm, and every setter that
                ' notifies the toolbar goes through it.
                Return CType(View, Dismissal.WorkerListForm)
            End Get
        End Property

        Public Sub New(ByVal parentView As IView)
            MyBase.New(parentView)
        End Sub

        Public Property CurrentWorker() As WorkerDS.WorkerRow
            Get
                Return _currentWorker
            End Get
            Set(ByVal Value As WorkerDS.WorkerRow)
                ' The value is stored before the event, so handlers already see the new worker.
                _currentWorker = Value

                RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty list rather than Nothing, so it can be enumerated before any
        ''' assignment.
        ''' </summary>
        Private _selectedRows As IList = New ArrayList

        Public Property SelectedRows() As IList
            Get
                Return _selectedRows
            End Get
            Set(ByVal Value As IList)
                _selectedRows = Value

                RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
            End Set
        End Property

        Public Property DeptorID() As Guid
            Get
                Return _deptorID
            End Get
            Set(ByVal Value As Guid)
                _deptorID = Value
            End Set
        End Property

        Public Property ManProcID() As Guid
            Get
                Return _manProcID
            End Get
            Set(ByVal Value As Guid)
                _manProcID = Value
            End Set
        End Property


        Public Property IsUserDeptor() As Boolean
            Get
                Return _isUserDeptor
            End Get
            Set(ByVal Value As Boolean)
                _isUserDeptor = Value
            End Set
        End Property

        Public Property CurrentWorkerID() As Guid
            Get
                Return _currentWorkerID
            End Get
            Set(ByVal Value As Guid)
                _currentWorkerID = Value
            End Set
        End Property

        ''' <summary>
        ''' Lets callers refresh the toolbar after changes that do not raise the event themselves,
        ''' such as the id setters.
        ''' </summary>
        Public Sub NotifyToolBarChanged()

            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)

        End Sub

    End Class
End Namespace
