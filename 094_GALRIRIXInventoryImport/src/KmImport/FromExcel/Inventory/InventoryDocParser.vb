Imports System.Globalization
Imports GALRIRIX.KmImport

Namespace KmImport.FromExcel.Inventory

   ''' <summary>
   ''' Как парсер использует колонку формы.
   ''' </summary>
   Public Enum InventoryFieldUse
      ''' <summary>Колонки может не быть; пустая ячейка ничего не задает.</summary>
      [Optional]
      ''' <summary>Таблица узнается только с этой колонкой; пустая ячейка ничего не задает.</summary>
      Column
      ''' <summary>Таблица узнается только с этой колонкой, и каждая строка должна ее заполнить.</summary>
      Required
   End Enum

   ''' <summary>
   ''' Колонка формы инвентаризации, которую находят по словам ее заголовка.
   ''' </summary>
   Public Class InventoryField

      Private ReadOnly m_Name As String
      Private ReadOnly m_Use As InventoryFieldUse
      Private ReadOnly m_Words As String()
      Private ReadOnly m_ExcludedWord As String

      ''' <param name="name">Название поля в протоколе импорта</param>
      ''' <param name="use">Использование колонки</param>
      ''' <param name="words">Слова, которые все есть в заголовке колонки (строчными буквами)</param>
      ''' <param name="excludedWord">Слово, которого нет в заголовке колонки</param>
      Public Sub New(name As String, use As InventoryFieldUse, words As String(), Optional excludedWord As String = Nothing)
         m_Name = name
         m_Use = use
         m_Words = words
         m_ExcludedWord = excludedWord
      End Sub

      Public ReadOnly Property Name() As String
         Get
            Return m_Name
         End Get
      End Property

      Public ReadOnly Property Use() As InventoryFieldUse
         Get
            Return m_Use
         End Get
      End Property

      ''' <summary>
      ''' Заголовок (строчными буквами) подходит колонке.
      ''' </summary>
      Friend Function Fits(caption As String) As Boolean
         If caption.Length = 0 Then Return False
         If m_ExcludedWord IsNot Nothing AndAlso caption.Contains(m_ExcludedWord) Then Return False
         For Each word As String In m_Words
            If Not caption.Contains(word) Then Return False
         Next
         Return True
      End Function

   End Class

   ''' <summary>
   ''' Парсер формы инвентаризации: находит в первых строках листа шапку таблицы по заголовкам колонок
   ''' (шапка в одну строку или в две, когда над подзаголовками стоит общий заголовок объединенных ячеек)
   ''' и отдает парсер строк таблицы под шапкой.
   ''' </summary>
   Public MustInherit Class InventoryDocParser
      Implements IDocParser

      ''' <summary>Сколько строк сверху листа просматривается в поисках шапки.</summary>
      Private Const HeaderRowsSearched As Integer = 30

      Private m_DocReader As Interop.ExcelReader
      Private m_Checked As Boolean
      Private m_StartRange As Excel.Range
      Private m_Columns As Dictionary(Of InventoryField, Integer)
      Private m_FirstDataRow As Integer
      Private m_LastRow As Integer

      Protected Sub New(docReader As Interop.ExcelReader)
         m_DocReader = docReader
      End Sub

      ''' <summary>
      ''' Колонки формы.
      ''' </summary>
      Protected MustOverride ReadOnly Property Fields() As InventoryField()

      Protected MustOverride Function CreateLineParser() As ILineParser

      Public Property DocReader() As Interop.ExcelReader Implements IDocParser.DocReader
         Get
            Return m_DocReader
         End Get
         Set(value As Interop.ExcelReader)
            m_DocReader = value
            m_Checked = False
         End Set
      End Property

      Public Function CheckDocument() As Boolean Implements IDocParser.CheckDocument
         Return GetStartRange() IsNot Nothing
      End Function

      ''' <returns>Nothing, когда на листе нет таблицы этой формы</returns>
      Public Function GetLineParser() As ILineParser Implements IDocParser.GetLineParser
         If Not CheckDocument() Then Return Nothing
         Return CreateLineParser()
      End Function

      Public ReadOnly Property StartRange() As Excel.Range Implements IDocParser.StartRange
         Get
            Return GetStartRange()
         End Get
      End Property

      ''' <returns>Первая ячейка шапки таблицы, Nothing - таблица не найдена</returns>
      Public Function GetStartRange() As Excel.Range Implements IDocParser.GetStartRange
         If Not m_Checked Then
            FindTable()
            m_Checked = True
         End If
         Return m_StartRange
      End Function

      ''' <summary>Первая строка данных под шапкой.</summary>
      Friend ReadOnly Property FirstDataRow() As Integer
         Get
            Return m_FirstDataRow
         End Get
      End Property

      ''' <summary>Последняя заполненная строка листа.</summary>
      Friend ReadOnly Property LastRow() As Integer
         Get
            Return m_LastRow
         End Get
      End Property

      ''' <summary>Колонка поля, 0 - в таблице ее нет.</summary>
      Friend Function ColumnOf(field As InventoryField) As Integer
         Dim column As Integer
         If m_Columns.TryGetValue(field, column) Then Return column
         Return 0
      End Function

      Private Sub FindTable()
         m_StartRange = Nothing
         Dim used As Excel.Range = m_DocReader.UsedRange
         Dim firstColumn As Integer = used.Column
         Dim lastColumn As Integer = m_DocReader.LastColumnIndex
         m_LastRow = m_DocReader.LastRowIndex

         For row As Integer = used.Row To Math.Min(m_LastRow, used.Row + HeaderRowsSearched - 1)
            Dim upper As String() = ReadCaptions(row, firstColumn, lastColumn)
            Dim lower As String() = ReadCaptions(row + 1, firstColumn, lastColumn)
            ' Шапка в две строки: подзаголовки нижней строки под объединенным общим заголовком, который стоит
            ' в первой ячейке объединения; она берется, когда с подзаголовками находится больше колонок.
            Dim captions(upper.Length - 1) As String
            Dim common As String = String.Empty
            For i As Integer = 0 To upper.Length - 1
               If upper(i).Length > 0 Then common = upper(i)
               If upper(i).Length = 0 AndAlso lower(i).Length > 0 Then
                  captions(i) = common & " " & lower(i)
               Else
                  captions(i) = (upper(i) & " " & lower(i)).Trim()
               End If
            Next

            Dim oneLevel As Dictionary(Of InventoryField, Integer) = MatchFields(upper, firstColumn)
            Dim twoLevel As Dictionary(Of InventoryField, Integer) = MatchFields(captions, firstColumn)
            Dim isTwoLevel As Boolean = twoLevel IsNot Nothing AndAlso (oneLevel Is Nothing OrElse twoLevel.Count > oneLevel.Count)
            If isTwoLevel OrElse oneLevel IsNot Nothing Then
               m_Columns = If(isTwoLevel, twoLevel, oneLevel)
               m_FirstDataRow = row + If(isTwoLevel, 2, 1)
               ' Строка с номерами колонок (1, 2, 3 ...) под шапкой унифицированных форм.
               If IsNumberingRow(m_FirstDataRow) Then m_FirstDataRow += 1
               m_StartRange = DirectCast(m_DocReader.ActiveSheet.Cells(row, firstColumn), Excel.Range)
               Return
            End If
         Next
      End Sub

      Private Function ReadCaptions(row As Integer, firstColumn As Integer, lastColumn As Integer) As String()
         Dim captions(lastColumn - firstColumn) As String
         For column As Integer = firstColumn To lastColumn
            captions(column - firstColumn) = m_DocReader.ReadCell(row, column).ToLower(CultureInfo.InvariantCulture)
         Next
         Return captions
      End Function

      ''' <returns>Колонки полей, Nothing - в строке нет колонки обязательного поля</returns>
      Private Function MatchFields(captions As String(), firstColumn As Integer) As Dictionary(Of InventoryField, Integer)
         Dim columns As New Dictionary(Of InventoryField, Integer)
         For Each field As InventoryField In Fields
            Dim index As Integer = Array.FindIndex(captions, Function(caption) field.Fits(caption))
            If index >= 0 Then
               columns.Add(field, firstColumn + index)
            ElseIf field.Use <> InventoryFieldUse.Optional Then
               Return Nothing
            End If
         Next
         Return columns
      End Function

      Private Function IsNumberingRow(row As Integer) As Boolean
         Dim numbers As Integer = 0
         For Each column As Integer In m_Columns.Values
            Dim text As String = m_DocReader.ReadCell(row, column)
            Dim number As Integer
            If text.Length = 0 Then Continue For
            If Not Integer.TryParse(text, number) Then Return False
            numbers += 1
         Next
         Return numbers > 1
      End Function

   End Class

   ''' <summary>
   ''' Парсер строк таблицы формы: читает строку за строкой до пустой строки, строки итогов или конца листа.
   ''' </summary>
   Public MustInherit Class InventoryLineParser
      Implements ILineParser

      Private ReadOnly m_DocParser As InventoryDocParser
      Private m_CurIndex As Integer
      Private m_CountError As Integer
      Private m_Ended As Boolean

      Protected Sub New(docParser As InventoryDocParser)
         m_DocParser = docParser
         m_CurIndex = docParser.FirstDataRow - 1
      End Sub

      ''' <summary>
      ''' Запись конкурсной массы из текущей строки.
      ''' </summary>
      Protected MustOverride Function ParseLine() As IKmItem

      ''' <returns>Запись текущей строки, Nothing - таблица кончилась</returns>
      ''' <exception cref="EmptyRequiredFieldException">В строке не заполнено обязательное поле</exception>
      ''' <exception cref="FormatException">Число или дата в строке записаны неверно</exception>
      Public Function Parse() As IKmItem Implements ILineParser.Parse
         If m_Ended Then Return Nothing
         m_CurIndex += 1
         If m_CurIndex > m_DocParser.LastRow OrElse IsEndOfTable() Then
            m_Ended = True
            Return Nothing
         End If
         Try
            Return ParseLine()
         Catch ex As EmptyRequiredFieldException
            m_CountError += 1
            Throw
         Catch ex As FormatException
            m_CountError += 1
            Throw
         End Try
      End Function

      Public ReadOnly Property DocParser() As IDocParser Implements ILineParser.DocParser
         Get
            Return m_DocParser
         End Get
      End Property

      ''' <summary>Номер строки листа, прочитанной последней.</summary>
      Public ReadOnly Property CurIndex() As Integer Implements ILineParser.CurIndex
         Get
            Return m_CurIndex
         End Get
      End Property

      ''' <summary>Сколько строк не разобрано из-за ошибок.</summary>
      Public ReadOnly Property CountError() As Integer Implements ILineParser.CountError
         Get
            Return m_CountError
         End Get
      End Property

      ''' <summary>Строка пустая или начинается с итогов ("Итого", "Всего").</summary>
      Private Function IsEndOfTable() As Boolean
         Dim first As String = Nothing
         For column As Integer = m_DocParser.StartRange.Column To m_DocParser.DocReader.LastColumnIndex
            Dim text As String = m_DocParser.DocReader.ReadCell(m_CurIndex, column)
            If text.Length > 0 Then
               first = text.ToLower(CultureInfo.InvariantCulture)
               Exit For
            End If
         Next
         Return first Is Nothing OrElse first.StartsWith("итого") OrElse first.StartsWith("всего")
      End Function

      ''' <summary>Текст ячейки поля, пустая строка - в таблице нет колонки поля.</summary>
      Protected Function Text(field As InventoryField) As String
         Dim column As Integer = m_DocParser.ColumnOf(field)
         If column = 0 Then Return String.Empty
         Return m_DocParser.DocReader.ReadCell(m_CurIndex, column)
      End Function

      ''' <exception cref="EmptyRequiredFieldException">Ячейка пустая</exception>
      Protected Function RequiredText(field As InventoryField) As String
         Dim value As String = Text(field)
         If value.Length = 0 Then Throw New EmptyRequiredFieldException(field.Name)
         Return value
      End Function

      ''' <summary>Число ячейки (пробелы между разрядами и десятичная запятая допускаются), 0 - ячейка пустая.</summary>
      Protected Function Number(field As InventoryField) As Double
         Dim value As String = Text(field).Replace(" ", "").Replace(ChrW(&HA0), "").Replace(",", ".")
         If value.Length = 0 Then Return 0
         Return Double.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture)
      End Function

      ''' <summary>Дата ячейки (дд.мм.гггг, как пишут формы); год (четыре цифры) дает 1 января этого года, пустая ячейка - пустую дату.</summary>
      Protected Function DateOf(field As InventoryField) As Date
         Dim value As String = Text(field)
         If value.Length = 0 Then Return Nothing
         Dim year As Integer
         If value.Length = 4 AndAlso Integer.TryParse(value, year) Then Return New Date(year, 1, 1)
         Return Date.Parse(value, CultureInfo.GetCultureInfo("ru-RU"))
      End Function

   End Class

End Namespace
