Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The estate import from an Excel inventory form (ImportController with the fixed-assets parser)
''' into a database made from the schema.
''' </summary>
<Collection("database")>
Public Class EstateExcelImportTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "estate-" & Guid.NewGuid().ToString("N") & ".xlsx")

    <Fact>
    Public Sub FixedAssetsFormIsImportedIntoTheChosenGroupAndNotTwiceByInventoryNumber()
        ExcelSheet.Write(_file,
            New Object() {"Инвентаризационная опись основных средств"},
            New Object() {"№ п/п", "Наименование, назначение и краткая характеристика объекта", "Год выпуска", "Номер", Nothing, "Фактическое наличие", Nothing, "По данным бухгалтерского учета", Nothing},
            New Object() {Nothing, Nothing, Nothing, "инвентарный", "заводской", "количество", "стоимость, руб.", "количество", "стоимость, руб."},
            New Object() {1, "Станок токарный", 2015, "ОС-001", "Z-77", 1, 150000, 1, 180000},
            New Object() {2, "Автомобиль", 2018, Nothing, Nothing, 1, 900000, 1, 950000},
            New Object() {3, "Компьютер", 2020, "ОС-003", Nothing, 0, 0, 2, 45000})
        Dim manProcId = Guid.NewGuid()
        Dim groups As New ItemGroupDS()
        Dim group = groups.ItemGroup.NewItemGroupRow()
        group.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Equipment)
        group.name = "Оборудование"

        ' The second run of the same file finds both assets already in the estate.
        For run As Integer = 1 To 2
            Using controller As New ImportController(manProcId)
                controller.StartImportAndJoin(_file, GALRIRIX.KmImport.typeKM.OS, group)
            End Using
        Next

        ' The car has no inventory number and stays out.
        Dim items = BO.ItemListBO.GetList(manProcId).ItemList.OrderBy(Function(i) i.item_number).ToList()
        Assert.Equal({"ОС-001", "ОС-003"}, items.Select(Function(i) i.inventory_number).ToArray())
        Assert.Equal({"Станок токарный", "Компьютер"}, items.Select(Function(i) i.name).ToArray())
        Assert.True(items.All(Function(i) i.group_id = group.group_id AndAlso i.at_balance))
        Assert.Equal(180000D, CDec(items(0).price_balance))
        Assert.True(items(0).is_available)
        Assert.False(items(1).is_available)
        Assert.Equal(items(0).item_number + 1, items(1).item_number)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_file) Then File.Delete(_file)
        _database.Dispose()
    End Sub
End Class
