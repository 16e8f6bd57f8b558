Imports System.Reflection
Imports System.Runtime.Serialization
Imports CreditorClaims
Imports ManagerProcedureForms
Imports OBVEVO.UIBase

''' <summary>
''' The window of a debtor's debt (140 DebtForm, which the debts' list opens), over a database made from the schema,
''' with the main controller of the current debtor.
''' </summary>
<Collection("database")>
Public Class DebtFormTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _instance As FieldInfo = GetType(AMABaseController).GetField("m_Inst", BindingFlags.NonPublic Or BindingFlags.Static)
    Private ReadOnly _previous As Object = _instance.GetValue(Nothing)

    ''' <summary>A debt with no analysis stored yet (analyse_data null) opens.</summary>
    <Fact>
    Public Sub ADebtWithoutAnAnalysisOpens()
        Dim debtorId = Guid.NewGuid()
        Dim manProcId = Guid.NewGuid()
        Dim debtId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО ""Ромашка""')", debtorId)
        SchemaDatabase.Execute("INSERT INTO DeptorsDebt (ID, manproc_id, DebtNumber, DebitorName, DebitorAddress, Summ, DebtStatus, IsExact, IsWriteOff) VALUES (@p0, @p1, 1, 'ООО ""Лютик""', 'г. Москва', 1000, 0, false, false)",
                               debtId, manProcId)

        Dim view As New BaseView()
        Dim state As New WorkspaceState(view)
        state.DebtorID = debtorId
        Dim controller = CType(FormatterServices.GetUninitializedObject(GetType(MainController)), MainController)
        GetType(AMABaseController).GetField("pView", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(controller, view)
        view.Controller = controller
        _instance.SetValue(Nothing, controller)
        LookupFilterRegistry.RegisterFilters()

        Using form As New DebtForm(manProcId, debtId)
            Assert.False(form.IsDisposed)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _instance.SetValue(Nothing, _previous)
        _database.Dispose()
    End Sub
End Class
