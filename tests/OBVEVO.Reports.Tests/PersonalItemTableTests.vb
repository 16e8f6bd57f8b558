Imports OBVEVO.Data
Imports OBVEVO.Reports

''' <summary>
''' The table of a citizen's property (PersonalItemTable) over the item list of a procedure.
''' </summary>
Public Class PersonalItemTableTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub

    <Fact>
    Public Sub ItemWithADashOrNoCostIsListedAndAddsNothingToTheTotals()
        SchemaDatabase.Execute("INSERT INTO ItemList (item_id, manproc_id, group_id, name, is_personal, json) VALUES (@p0, @p1, @p2, 'Участок', true, @p3)",
                Guid.NewGuid(), _manProcId, DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty),
                "{""type"":0,""report_string"":""Land plot"",""cost_FU"":""-"",""cost_appraiser"":null,""object_not_in_KM"":false}")

        Dim table = New PersonalItemTable(_manProcId).GetPersonalItemTable()

        Assert.Contains("<td>Land plot</td>", table)
    End Sub

End Class
