Imports Excel
Imports GALRIRIX.InventoryImport.Interop
Imports GALRIRIX.KmImport

Namespace KmImport.FromExcel.Inventory
    ''' <summary>
    ''' Парсер документа
    ''' </summary>
    ''' <remarks>Формат хранения в Excel-файле</remarks>
    Public Interface IDocParser

        ''' <summary>
        ''' Класс чтения Excel-файла
        ''' </summary>
        Property DocReader() As GALRIRIX.InventoryImport.Interop.ExcelReader

        ''' <summary>
        ''' Возвращает объект парсинга строки 
        ''' </summary>
        ''' <returns>Парсер строки</returns>
        Function GetLineParser() As ILineParser

        ''' <summary>
        ''' Возвращает деапазон, с которого начинает читаться и парситься документ
        ''' </summary>
        ReadOnly Property StartRange() As Range

        ''' <summary>
        ''' Возвращает деапазон, с которого начинает читаться и парситься документ
        ''' </summary>
        ''' <returns>Ячейка начала чтения документа</returns>
        Function GetStartRange() As Range

        ''' <summary>
        ''' Проверяет правильность загруженного документа
        ''' </summary>
        ''' <returns>True - правильный документ, False - не правильный</returns>
        Function CheckDocument() As Boolean
    End Interface
End Namespace
