#Region " Option"

Option Strict On
Option Explicit On
Option Infer On

#End Region

#Region " Imports"

Imports GALRIRIX.KmImport

#End Region

Namespace KmImport.FromExcel.Inventory
   ''' <summary>
   ''' Describes a parser that checks a whole document read through DocReader and hands out a line
   ''' parser for its rows.
   ''' </summary>
   Public Interface IDocParser
      Property DocReader() As Interop.ExcelReader

      ''' <summary>
      ''' Получить парсер строки
      ''' </summary>
      ''' <returns>Парсер строки</returns>
      Function GetLineParser() As ILineParser

      ''' <summary>
      ''' Проверить документ
      ''' </summary>
      ''' <returns>true - документ правильный, false - документ не может быть разобран парсером</returns>
      Function CheckDocument() As Boolean

      ''' <summary>
      ''' Declared alongside GetStartRange.
      ''' </summary>
      ReadOnly Property StartRange() As Excel.Range

      Function GetStartRange() As Excel.Range
   End Interface


   ''' <summary>
   ''' Turns one row of the document into an import record.
   ''' </summary>
   Public Interface ILineParser

      ''' <summary>
      ''' Импортировать строку
      ''' </summary>
      ''' <returns>Запись импортной БД</returns>
      Function Parse() As IKmItem

      ''' <summary>
      ''' Gives the line parser access to its document parser, and through it to the reader.
      ''' </summary>
      ReadOnly Property DocParser() As IDocParser
      ReadOnly Property CurIndex() As Integer
      ReadOnly Property CountError() As Integer
   End Interface
End Namespace
