Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Threading
Imports System.Windows.Forms
Imports CreditorClaims
Imports ManagerProcedureForms
Imports OBVEVO.Data
Imports OBVEVO.UIBase

''' <summary>
''' The main window's commands and timers as MainForm2 starts them, in what runs without WPF: MainController with the
''' WorkspaceState the window gives it, and the scheduler that the window's timer ticks. MainController's constructor
''' registers with WindowManager, whose test of the view's type loads MainForm2 and with it WPF's ElementHost, which
''' Mono lacks; the controller is therefore made without its constructor and given the view the constructor would
''' have kept.
''' </summary>
<Collection("database")>
Public Class MainWindowTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()

    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        WorkspaceState.CurrentUser = New GARTARO.Domain.User() With {.Id = _userId, .ManagerId = _managerId}
        WorkspaceState.CurrentManagerId = _managerId
    End Sub

    ''' <summary>MainController as MainForm2 makes it: over the window's view, whose state is a new WorkspaceState.</summary>
    Private Shared Function NewController() As MainController
        Dim view As New BaseView()
        Dim state As New WorkspaceState(view)
        OBVEVO.Common.GAppContext.Instance.MainForm = New Form()
        Dim controller = CType(FormatterServices.GetUninitializedObject(GetType(MainController)), MainController)
        GetType(AMABaseController).GetField("pView", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(controller, view)
        view.Controller = controller
        Return controller
    End Function

    <Fact>
    Public Sub AtTheStartOfTheWindowTheDefaultSectionIsLetThrough()
        Dim controller = NewController()
        Assert.True(controller.EnabledCommand(WorkspaceState.DefaultSectionName))
        controller.AMAState.CurrentSection = WorkspaceState.DefaultSectionName
        controller.AMAState.IsFirstLoading = False
        Assert.False(controller.EnabledCommand(WorkspaceState.DefaultSectionName))
    End Sub

    ''' <summary>
    ''' Before a section's controller takes over, the procedure list's refresh sends "Refresh" to the main controller;
    ''' the base controller would answer with its modal "not implemented" warning, so the command is run on a thread
    ''' of its own that must come back.
    ''' </summary>
    <Fact>
    Public Sub TheMainControllerAcceptsARefreshBeforeASectionIsLoaded()
        Dim controller = NewController()
        Dim run As New Thread(Sub() controller.DoCommand("Refresh")) With {.IsBackground = True}
        run.Start()
        Assert.True(run.Join(20000), "DoCommand(""Refresh"") did not come back")
    End Sub

    ''' <summary>
    ''' One tick of the scheduler, on a window's thread as MainForm2's timer gives it, runs the notification check
    ''' for the signed-in user: a procedure that ends within the days of AMessageDays gets its message.
    ''' </summary>
    <Fact>
    Public Sub ATickOfTheSchedulerRunsTheNotificationCheck()
        Dim deptorId = Guid.NewGuid(), manProcId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", deptorId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start, procedure_finish, closed) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, false)",
                manProcId, _managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), deptorId, Date.Today.AddMonths(-5), Date.Today.AddDays(2))

        Dim window As New Thread(Sub()
                                     TaskScheduler.Instance.OnTasksTick(Nothing, EventArgs.Empty)
                                     ' A worker may add a task while the list is read (NewsPoller's ScheduleCheckTasks): then read it again.
                                     ' The read throws, or, when the add grows the list, may meet the new place still empty.
                                     Do
                                         Try
                                             TaskScheduler.Instance.WaitUntilIdle()
                                             Exit Do
                                         Catch ex As InvalidOperationException
                                         Catch ex As NullReferenceException
                                         End Try
                                     Loop
                                 End Sub) With {.IsBackground = True}
        window.SetApartmentState(ApartmentState.STA)
        window.Start()
        Assert.True(window.Join(120000), "the scheduled tasks did not end")

        Dim message = Assert.Single(BO.MessageBO.GetAll(_userId).Messages.Where(Function(m) m.object_id = manProcId))
        Assert.Equal(String.Format("Окончание процедуры {0:dd.MM.yyyy} — ООО Ромашка", Date.Today.AddDays(2)), message.title)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WorkspaceState.CurrentUser = Nothing
        WorkspaceState.CurrentManagerId = Guid.Empty
        _database.Dispose()
    End Sub
End Class
