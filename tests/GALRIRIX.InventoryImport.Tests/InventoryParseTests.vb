Imports GALRIRIX.InventoryImport.Interop
Imports GALRIRIX.InventoryImport.KmImport.FromExcel.Inventory
Imports GALRIRIX.KmImport

''' <summary>
''' Inventory forms read from Excel files (written and opened through the Excel stand-in) into estate
''' items, the way the estate import reads them.
''' </summary>
Public Class InventoryParseTests
    Implements IDisposable

    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "inventory-" & Guid.NewGuid().ToString("N") & ".xlsx")

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_file)
    End Sub

    Private Shared Function ReadAll(parser As ILineParser) As List(Of IKmItem)
        Dim items As New List(Of IKmItem)
        Do
            Dim item As IKmItem = parser.Parse()
            If item Is Nothing Then Return items
            items.Add(item)
        Loop
    End Function

    <Fact>
    Public Sub FixedAssetsFormReadsUnderItsTwoRowHeaderAndSkipsARowWithoutInventoryNumber()
        ExcelSheet.Write(_file,
            New Object() {"Инвентаризационная опись основных средств"},
            New Object() {},
            New Object() {"№ п/п", "Наименование, назначение и краткая характеристика объекта", "Год выпуска", "Номер", Nothing, "Фактическое наличие", Nothing, "По данным бухгалтерского учета", Nothing},
            New Object() {Nothing, Nothing, Nothing, "инвентарный", "заводской", "количество", "стоимость, руб.", "количество", "стоимость, руб."},
            New Object() {1, 2, 3, 4, 5, 6, 7, 8, 9},
            New Object() {1, "Станок токарный", 2015, "ОС-001", "Z-77", 1, 150000.5, 1, 180000},
            New Object() {2, "Автомобиль", "12.03.2018", Nothing, Nothing, 1, 900000, 1, 950000},
            New Object() {3, "Компьютер", 2020, "ОС-003", Nothing, 0, 0, 2, "45 000,75"},
            New Object() {"Итого", Nothing, Nothing, Nothing, Nothing, 2, 1050000.5, 4, 1175000.75})

        Using reader As New ExcelReader(_file)
            Dim parser As IDocParser = New OSDocParser(reader)
            reader.Open()
            Dim lines As ILineParser = parser.GetLineParser()
            Assert.NotNull(lines)

            Dim lathe = DirectCast(lines.Parse(), IKmItemOS)
            Assert.Equal(6, lines.CurIndex)
            Assert.Equal(("ОС-001", "Станок токарный", 180000.0, 1.0), (lathe.InventoryNumber, lathe.Name, lathe.PriceBalance, lathe.Count))
            Assert.Equal((1, 150000.5, 2015), (lathe.ActualCount, lathe.ActualPrice, lathe.DateCreate.Year))

            ' The car has no inventory number: the row is rejected with the field's name and the next one is read.
            Dim missing = Assert.Throws(Of EmptyRequiredFieldException)(Function() lines.Parse())
            Assert.Equal("Инвентарный номер", missing.NameRequiredField)
            Assert.Equal(1, lines.CountError)

            Dim computer = DirectCast(lines.Parse(), IKmItemOS)
            Assert.Equal(("ОС-003", 45000.75, 2.0), (computer.InventoryNumber, computer.PriceBalance, computer.Count))
            ' The totals row ends the table.
            Assert.Null(lines.Parse())
            Assert.Equal("Лист1", parser.StartRange.Worksheet.Name)
            reader.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MaterialsFormIsNotTakenForFixedAssetsAndKeepsItsCodeInTheComment()
        ExcelSheet.Write(_file,
            New Object() {"Наименование", "Номенклатурный номер", "Единица измерения", "Количество по данным бухгалтерского учета", "Сумма по данным бухгалтерского учета"},
            New Object() {"Цемент М500", "10.01.0007", "т", 12, 84000},
            New Object() {"Кирпич", "10.01.0011", "шт", "1 200", "18 600,5"})

        Using reader As New ExcelReader(_file)
            reader.Open()
            Assert.Null(New OSDocParser(reader).GetLineParser())

            Dim items = ReadAll(New MaterialDocParser(reader).GetLineParser())
            Assert.Equal({"Цемент М500", "Кирпич"}, items.Select(Function(i) i.Name))
            Dim brick = DirectCast(items(1), KmItemMaterial)
            Assert.Equal(("шт", 1200.0, 18600.5), (brick.CountUnit, brick.Count, brick.PriceBalance))
            Assert.StartsWith("Код 10.01.0011.", brick.Comment)
            reader.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ASheetStartingAtB3IsReadToItsLastRowAndColumn()
        ExcelSheet.Write(_file,
            New Object() {},
            New Object() {},
            New Object() {Nothing, "Кредитор", "Сумма"},
            New Object() {Nothing, "ООО Ромашка", 1000},
            New Object() {Nothing, "ИП Петров", 2500})

        Using reader As New ExcelReader(_file)
            reader.Open()
            ' As the creditors' import reads a sheet: rows 1 to LastRowIndex, columns 1 to LastColumnIndex.
            Assert.Equal({"", "ИП Петров", "2500"}, reader.ReadLine(reader.LastRowIndex, reader.LastColumnIndex).Cast(Of String)())
            reader.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DebtWithAWrongSumIsAFormatError()
        ExcelSheet.Write(_file,
            New Object() {"Наименование дебитора", "ИНН", "Адрес", "Счет", "Сумма задолженности", "Дата"},
            New Object() {"ООО Ромашка", "7701234567", "Москва", "62.01", 125000, "01.02.2023"},
            New Object() {"ИП Петров", Nothing, Nothing, "76", "сто тысяч", Nothing})

        Using reader As New ExcelReader(_file)
            reader.Open()
            Dim lines = New DeptorsDebtsDocParser(reader).GetLineParser()
            Dim debt = DirectCast(lines.Parse(), KmItemDebtorDebt)
            Assert.Equal(("ООО Ромашка", "7701234567", "62.01", 125000.0, New Date(2023, 2, 1)), (debt.Name, debt.INN, debt.BuhAccount, debt.PriceBalance, debt.DebtDate))
            Assert.Throws(Of FormatException)(Function() lines.Parse())
            Assert.Equal(1, lines.CountError)
            Assert.Null(lines.Parse())
            reader.Close()
        End Using
    End Sub

End Class
