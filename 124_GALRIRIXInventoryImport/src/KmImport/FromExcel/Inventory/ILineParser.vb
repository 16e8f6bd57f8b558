Imports Excel
Imports GALRIRIX.KmImport

Namespace KmImport.FromExcel.Inventory
    ''' <summary>
    ''' Парсер строки
    ''' </summary>
    ''' <remarks>Формат хранения в Excel-файле</remarks>
    Public Interface ILineParser

        ''' <summary>
        ''' Возвращает парсер
        ''' </summary>
        ReadOnly Property DocParser() As GALRIRIX.InventoryImport.KmImport.FromExcel.Inventory.IDocParser

        ''' <summary>
        ''' Разбор строки
        ''' </summary>
        Function Parse() As GALRIRIX.KmImport.IKmItem

        ''' <summary>
        ''' Позиция строки парсинга
        ''' </summary>
        ReadOnly Property CurIndex() As Integer

        ''' <summary>
        ''' Количество ошибок парсинга
        ''' </summary>
        ReadOnly Property CountError() As Integer

    End Interface
End Namespace
