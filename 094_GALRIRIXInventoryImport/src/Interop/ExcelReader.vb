#Region " Option"

Option Explicit On
Option Infer On

#End Region

#Region " Import"

Imports System.Globalization
Imports System.Reflection
Imports log4net
Imports Excel
Imports System.Runtime.InteropServices
Imports System.IO

#End Region

Namespace Interop

   ''' <summary>
   ''' Класс для чтения документов excel
   ''' </summary>
   Public Class ExcelReader : Implements IDisposable

      Private _FileName As String = String.Empty
      ''' <summary>Объект EXCEL</summary>
      Private _ExcelObj As Object
      ''' <summary>Книга EXCEL</summary>
      Private _ExcelBook As Excel.Workbook
      ''' <summary>Лист EXCEL</summary>
      Private _ExcelSheet As Excel.Worksheet
      Private _IsOpen As Boolean
      Private _Log As ILog = LogManager.GetLogger(GetType(ExcelReader))

      ''' <summary>
      ''' With an empty name, Open() fails until a name is supplied through Open(fileName).
      ''' </summary>
      Public Sub New()
         Me.New(String.Empty)
      End Sub

      ''' <summary>
      ''' Конструктор
      ''' </summary>
      ''' <param name="fileName">Имя файла</param>
      Public Sub New(fileName As String)
         If fileName Is Nothing Then
            Throw New ArgumentNullException("fileName")
         End If

         _FileName = fileName
      End Sub

      ''' <summary>
      ''' Открыть документ
      ''' </summary>
      ''' <exception cref="ArgumentException">Имя файла пустое</exception>
      ''' <exception cref="FileNotFoundException">Файл не существует</exception>
      ''' <exception cref="FileLoadException">Файл не может быть открыт</exception>
      ''' <exception cref="InvalidOperationException">Документ уже открыт</exception>
      Public Sub Open(fileName As String)
         ' An empty name is rejected here with ArgumentException, while Open() reports an empty
         ' stored name as FileNotFoundException.
         If fileName.Length = 0 Then
            Throw New ArgumentException("fileName is empty")
         End If
         If _IsOpen Then
            Throw New InvalidOperationException("Can`t opened: state is open")
         End If
         _FileName = fileName
         Open(1)
      End Sub

      ''' <summary>
      ''' Открыть документ
      ''' </summary>
      ''' <returns><c>True</c>false</returns>
      ''' <exception cref="FileNotFoundException">Файл не существует</exception>
      ''' <exception cref="FileLoadException">Файл не может быть открыт</exception>
      ''' <exception cref="InvalidOperationException">Документ уже открыт</exception>
      Public Function Open() As Boolean
         Return Open(1)
      End Function

      ''' <summary>
      ''' Открыть документ
      ''' </summary>
      ''' <returns><c>True</c>false</returns>
      ''' <exception cref="FileNotFoundException">Файл не существует</exception>
      ''' <exception cref="FileLoadException">Файл не может быть открыт</exception>
      ''' <exception cref="InvalidOperationException">Документ уже открыт</exception>
      Public Function Open(indexSheet As Integer) As Boolean
         ' A reader opens one document at a time; Close must run before the next Open.
         If _IsOpen Then
            Throw New InvalidOperationException("Can`t opened: state is open")
         End If

         If indexSheet <= 0 Then
            Throw New ArgumentOutOfRangeException("indexSheet")
         End If

         If (_FileName.Length = 0) Then
            Throw New FileNotFoundException("File name is empty")
         End If

         If Not File.Exists(_FileName) Then
            Throw New FileNotFoundException(String.Format("File {0} not found", _FileName), _FileName)
         End If

         Try
            ' The application object is kept in an Object field, so the calls made on it below are
            ' late-bound. Any failure to create it is logged and rethrown as ApplicationException.
            _ExcelObj = DirectCast(Interaction.CreateObject("Excel.Application"), Excel.Application)
            'COM-объект EXCEL
            _ExcelObj.Visible = False 'make the excel invisible from the user
            _Log.Debug("Create COM object")
         Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Throw New ApplicationException("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине.", ex)
         End Try


         Try
            ' Only the path is given, and it is made absolute first. The twelve Missing.Value
            ' entries leave the remaining optional parameters of Workbooks.Open at Excel's
            ' defaults.
            Dim arrParams() As Object = New Object() { _
               Path.GetFullPath(_FileName), _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value, _
               Missing.Value}


            ' This culture is taken from Excel's interface language and is passed to every later
            ' InvokeMember call, so it must be set before the workbook is opened.
            Dim langID As Integer = _ExcelObj.LanguageSettings.LanguageID(Office.MsoAppLanguageID.msoLanguageIDUI)
            m_CultureInfo = New CultureInfo(langID)

            Dim objWorkBooks As Object = _ExcelObj.Workbooks
            _ExcelBook = DirectCast(objWorkBooks.GetType().InvokeMember("Open", _
                                    BindingFlags.InvokeMethod Or BindingFlags.OptionalParamBinding, _
                                    Nothing, _
                                    _ExcelObj.Workbooks, _
                                    arrParams, _
                                    m_CultureInfo), Excel.Workbook)
            'Книга не может быть открыта при ошибке создания COM-объекта
         Catch ex As TargetInvocationException
            ' Excel is released before rethrowing, so a failed open does not leave the application
            ' running. Only a COM error becomes FileLoadException; any other inner error is
            ' rethrown unchanged.
            Me.Disjoin()
            If ex.InnerException.[GetType]() Is GetType(COMException) Then
               Throw New FileLoadException(String.Format("Не удалось открыть файл {0}", Path.GetFileName(_FileName)), ex.InnerException)
            Else
               Throw
            End If
            'Ошибка открытия файла
         End Try


         ' An index beyond the sheet count throws here, before the document is marked open;
         ' Excel is released before rethrowing.
         Try
            ActivateSheet(indexSheet)
         Catch
            Me.Disjoin()
            Throw
         End Try

         _IsOpen = True
         Return True
      End Function

      ''' <summary>
      ''' Закрыть документ
      ''' </summary>
      ''' <exception cref="InvalidOperationException">Документ закрыт</exception>
      Public Sub Close()
         If (Not Me.IsOpen) Then
            Throw New InvalidOperationException("Can`t closed: state is close")
         End If

         Me.Disjoin()
         _IsOpen = False
      End Sub

      ''' <summary>
      ''' Освободить ресурс Excel
      ''' </summary>
      Private Sub Disjoin()
         ' Errors are logged and never propagated, because this runs from Close, Dispose and a
         ' failed Open. Once _ExcelObj is Nothing, a repeated call does nothing.
         Try
            If _ExcelObj IsNot Nothing Then
               If Not _ExcelBook Is Nothing Then
                  ' False is SaveChanges, so the workbook closes without saving. This must happen
                  ' before Quit.
                  _ExcelBook.GetType().InvokeMember("Close",
                                                    BindingFlags.InvokeMethod,
                                                    Nothing,
                                                    _ExcelBook,
                                                    New Object() {False, Missing.Value, Missing.Value},
                                                    m_CultureInfo)
                  If Marshal.IsComObject(_ExcelBook) Then Marshal.ReleaseComObject(_ExcelBook)
                  _ExcelBook = Nothing
               End If


               _ExcelObj.Quit()
               If Marshal.IsComObject(_ExcelObj) Then Marshal.ReleaseComObject(_ExcelObj)
               _ExcelObj = Nothing
               ' The sheet reference is only dropped, not released separately.
               _ExcelSheet = Nothing

               ' The repeated collection, with finalizers awaited between passes, lets any
               ' remaining runtime wrappers release their COM references so the Excel process can
               ' exit.
               GC.Collect(GC.MaxGeneration)
               GC.WaitForPendingFinalizers()
               GC.Collect()
               _Log.Debug("Release COM object")
            End If

         Catch ex As Exception
            _Log.Error(ex.Message, ex)
            _Log.Debug("COM object can't disjoin")
         End Try
      End Sub

      ''' <exception cref="ArgumentNullException"> cell ( nothing )</exception>
      Public Function ReadCell(cell As Excel.Range) As String
         If cell Is Nothing Then
            Throw New ArgumentNullException("cell")
         End If

         Try
            ' Value is read through late binding with Excel's culture. An empty cell yields
            ' Nothing and becomes an empty string. Other values are converted with CStr and
            ' trimmed.
            Dim value As Object = cell.GetType().InvokeMember("Value", _
                                                              BindingFlags.[GetProperty], Nothing, _
                                                              cell, Nothing, m_CultureInfo)


            If value IsNot Nothing Then
               Return CStr(value).Trim()
            Else

               Return String.Empty
            End If

         Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Throw
         End Try
      End Function

      ''' <summary>
      ''' Прочитать ячейку
      ''' </summary>
      ''' <param name="Worksheet">Лист Excel</param>
      ''' <param name="rowIndex">Индекс строки</param>
      ''' <param name="columnIndex">Индекс колонки</param>
      ''' <returns>Значение ячейки</returns>
      Public Function ReadCell(Worksheet As Excel.Worksheet, rowIndex As Integer, columnIndex As Integer) As String

         If Worksheet Is Nothing Then
            Throw New ArgumentNullException("Worksheet")
         End If

         ' Row and column indices are 1-based, as in Excel.
         Return ReadCell(DirectCast(Worksheet.Cells(rowIndex, columnIndex), Excel.Range))
      End Function

      ''' <summary>
      ''' Прочитать ячейку
      ''' </summary>
      ''' <param name="rowIndex">Индекс строки</param>
      ''' <param name="columnIndex">Индекс колонки</param>
      ''' <returns>Значение ячейки</returns>
      Public Function ReadCell(rowIndex As Integer, columnIndex As Integer) As String

         ' Reads from the sheet chosen by Open or ActivateSheet. Before Open the sheet is Nothing,
         ' so this throws ArgumentNullException.
         Return ReadCell(_ExcelSheet, rowIndex, columnIndex)
      End Function

      ''' <summary>
      ''' Прочитать ячейку
      ''' </summary>
      ''' <param name="indexSheet">Индекс листа</param>
      ''' <param name="rowIndex">Индекс строки</param>
      ''' <param name="columnIndex">Индекс колонки</param>
      ''' <returns>Значение ячейки</returns>
      ''' <exception cref="ArgumentOutOfRangeException">Индекс листа отрицательный или ноль или больше чем количество листов в документе</exception>
      Public Function ReadCell(indexSheet As Integer, rowIndex As Integer, columnIndex As Integer) As String
         If indexSheet <= 0 Then
            Throw New ArgumentOutOfRangeException("indexSheet")
         End If

         If _ExcelBook.Worksheets.Count < indexSheet Then
            Throw New ArgumentOutOfRangeException("indexSheet")
         End If

         Return ReadCell(DirectCast(_ExcelBook.Sheets(indexSheet), Excel.Worksheet), rowIndex, columnIndex)
      End Function

      ''' <summary>
      ''' Прочитать строку
      ''' </summary>
      ''' <param name="rowIndex">Индекс строки</param>
      ''' <param name="count">Количество колонок</param>
      ''' <returns>Строка таблицы</returns>
      Public Function ReadLine(rowIndex As Integer, count As Integer) As ArrayList
         Dim line As New ArrayList()
         ' Columns 1 to count, so ReadLine(3, 4) returns the four cells of row 3 starting at
         ' column 1. A count of zero or less gives an empty list.
         For index As Integer = 1 To count
            line.Add(ReadCell(rowIndex, index))
         Next
         Return line
      End Function

#Region " Properties"

      ''' <summary>
      ''' Состояние документа
      ''' </summary>
      Public ReadOnly Property IsOpen() As Boolean
         Get
            Return _IsOpen
         End Get
      End Property

      ''' <summary>
      ''' Имя файла
      ''' </summary>
      Public ReadOnly Property FileName() As String
         Get
            Return _FileName
         End Get
      End Property

      ''' <summary>
      ''' Рабочие листы
      ''' </summary>
      Public ReadOnly Property Worksheets() As Excel.Sheets
         Get
            Return Me._ExcelBook.Sheets
         End Get
      End Property

      ''' <summary>
      ''' Текущий лист
      ''' </summary>
      Public ReadOnly Property ActiveSheet() As Excel.Worksheet
         Get
            Return _ExcelSheet
         End Get
      End Property

      ''' <summary>
      ''' Активировать лист
      ''' </summary>
      ''' <param name="indexSheet">Индекс листа</param>
      Public Sub ActivateSheet(indexSheet As Integer)
         _ExcelSheet = DirectCast(_ExcelBook.Sheets(indexSheet), Excel.Worksheet)
      End Sub

      ''' <summary>
      ''' Индекс последней строки
      ''' </summary>
      Public ReadOnly Property LastRowIndex() As Integer
         Get
            ' The first row of the used range plus its row count, less one; for B3:D10 it
            ' returns 10.
            Dim used As Excel.Range = Me.UsedRange
            Dim rows As Excel.Range = used.Rows
            Dim firstRow As Integer = CInt(used.GetType().InvokeMember("Row", BindingFlags.[GetProperty], Nothing, used, Nothing, m_CultureInfo))
            Return firstRow + CInt(rows.GetType().InvokeMember("Count", BindingFlags.[GetProperty], Nothing, rows, Nothing, m_CultureInfo)) - 1
         End Get
      End Property

      ''' <summary>
      ''' Индекс последней колонки
      ''' </summary>
      Public ReadOnly Property LastColumnIndex() As Integer
         Get
            ' As with rows, the first column of the used range plus its column count, less one;
            ' for B3:D10 it returns 4.
            Dim used As Excel.Range = Me.UsedRange
            Dim columns As Excel.Range = used.Columns
            Dim firstColumn As Integer = CInt(used.GetType().InvokeMember("Column", BindingFlags.[GetProperty], Nothing, used, Nothing, m_CultureInfo))
            Return firstColumn + CInt(columns.GetType().InvokeMember("Count", BindingFlags.[GetProperty], Nothing, columns, Nothing, m_CultureInfo)) - 1
         End Get
      End Property

      ''' <summary>
      ''' Исползуемые ячейки листа
      ''' </summary>
      Public ReadOnly Property UsedRange() As Excel.Range
         Get
            ' Requires an open document, since the active sheet is set only by Open or
            ' ActivateSheet.
            Return CType(Me._ExcelSheet.GetType().InvokeMember("UsedRange", BindingFlags.[GetProperty], Nothing, Me._ExcelSheet, Nothing, m_CultureInfo), Excel.Range)
         End Get
      End Property

#End Region

#Region " Implements IDisposable"

      ''' <summary>
      ''' Освободить ресурс Excel
      ''' </summary>
      Public Sub Dispose() Implements IDisposable.Dispose
         Me.Disjoin()
      End Sub

#End Region

#Region " Local variable"

      ''' <summary>
      ''' Stays Nothing until Open reads Excel's interface language.
      ''' </summary>
      Private [m_CultureInfo] As CultureInfo

#End Region

   End Class
End Namespace
