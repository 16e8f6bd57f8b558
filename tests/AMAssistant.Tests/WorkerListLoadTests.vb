Imports System.Reflection
Imports System.Runtime.Serialization

''' <summary>
''' The workers list of a dismissal (140 Dismissal.WorkerListForm) on its load, over a database made from the schema.
''' </summary>
<Collection("database")>
Public Class WorkerListLoadTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    ''' <summary>A procedure id with no procedure row leaves the request menu as designed instead of failing the load.</summary>
    <Fact>
    Public Sub AnUnknownProcedureDoesNotFailTheRequestMenu()
        ' The form's constructor builds the clipboard import list, whose type needs WPF (which Mono lacks); the menu step uses only the state.
        Dim form = DirectCast(FormatterServices.GetUninitializedObject(GetType(Dismissal.WorkerListForm)), Dismissal.WorkerListForm)
        Dim state As New CreditorClaims.WorkerState(form)
        state.ManProcID = Guid.NewGuid()
        GetType(Dismissal.WorkerListForm).GetField("m_State", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, state)
        GetType(Dismissal.WorkerListForm).GetMethod("CreateGenerageRequestMenu", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
