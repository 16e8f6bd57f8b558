' Starts a hidden Excel instance through COM, opens one workbook and reads cell text from it. Open
' checks the sheet index and the file, creates Excel, builds a culture from Excel's UI language
' and opens the workbook with late-bound calls, then selects the active sheet. If any of these
' steps fails, Excel is shut down through Disjoin before the exception is rethrown. All ReadCell
' overloads end in the Range version, and LastRowIndex and LastColumnIndex measure the active
' sheet's used range. Close and Dispose both end in Disjoin, which closes the workbook without
' saving, quits Excel and releases the COM references.
Imports System.IO
Imports System.Reflection

Imports Excel
Imports Office

Imports log4net

Namespace Interop
	Public Class ExcelReader
		Implements IDisposable

#Region "Fields"

        Private _FileName As String = String.Empty
		''' <summary>
		''' Declared as Object so that Visible, LanguageSettings, Workbooks and Quit are called
		''' late-bound.
		''' </summary>
		Private _ExcelObj As Object
		Private _ExcelBook As Workbook
		Private _ExcelSheet As Worksheet
		Private _IsOpen As Boolean
		Private _Log As ILog = LogManager.GetLogger(GetType(ExcelReader))
		''' <summary>
		''' Set during Open from Excel's UI language and passed to every InvokeMember call. It stays
		''' Nothing until Open has reached that step.
		''' </summary>
		Private m_CultureInfo As Globalization.CultureInfo

#End Region

#Region "Constructors"

		''' <summary>
		''' Default constructor.
		''' </summary>
		Public Sub New()
			' With an empty name, Open() and Open(Integer) throw FileNotFoundException until a
			' name is supplied through Open(String).
			Me.New(String.Empty)
		End Sub

		''' <summary>
		''' Default constructor with filename.
		''' </summary>
		''' <param name="fileName">File name.</param>
		''' <exception cref="ArgumentNullException"><paramref name="fileName" /> is null.</exception>
		Public Sub New(ByVal fileName As String)
			If fileName Is Nothing Then
				Throw New ArgumentNullException("fileName")
			End If
			_FileName = fileName
		End Sub

#End Region

#Region "Open/Close"

		Public Sub Open(ByVal fileName As String)
			' The empty-name check runs before the state check, so an empty name is rejected even
			' when a workbook is already open.
			If fileName.Length = 0 Then
				Throw New ArgumentException("fileName is empty")
			End If
			If _IsOpen Then Throw New InvalidOperationException("Can`t opened: state is open")
			Me._FileName = fileName
			' Always opens the first sheet. The Boolean result is discarded because failures
			' arrive as exceptions.
			Open(1)
		End Sub

		Public Function Open() As Boolean
			Return Open(1)
		End Function

        ''' <summary>
        ''' The checks run before Excel is created, so a bad index or a missing file never starts an
        ''' Excel process. Open(2) on a workbook with one sheet passes these checks, but then fails
        ''' in ActivateSheet after Excel has started, and Excel is torn down again.
        ''' </summary>
        Public Function Open(ByVal indexSheet As Integer) As Boolean
            If _IsOpen Then Throw New InvalidOperationException("Can`t opened: state is open")

            '''''''''''''''''''''''''''''''''''''''''''
            ' Check
            '''''''''''''''''''''''''''''''''''''''''''
            If indexSheet <= 0 Then
                Throw New ArgumentOutOfRangeException("indexSheet")
            End If
            If _FileName.Length = 0 Then
                Throw New FileNotFoundException("File name is empty")
            End If
            If Not File.Exists(_FileName) Then
                Throw New FileNotFoundException(String.Format("File {0} not found", _FileName), _FileName)
            End If

            '''''''''''''''''''''''''''''''''''''''''''
            ' Create com object
            '''''''''''''''''''''''''''''''''''''''''''
            Try
                ' The COM class with this fixed CLSID is instantiated and cast to
                ' Excel.Application. Any failure is logged and wrapped in an ApplicationException
                ' with a user-facing message.
                _ExcelObj = CType(Activator.CreateInstance(Runtime.InteropServices.Marshal.GetTypeFromCLSID( _
                 New Guid("00024500-0000-0000-C000-000000000046"))), Excel.Application)
                _ExcelObj.Visible = False
                _Log.Debug("Create COM object")
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
                Throw New ApplicationException("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине.", ex)
            End Try

            '''''''''''''''''''''''''''''''''''''''''''
            ' Open Excel
            '''''''''''''''''''''''''''''''''''''''''''
            Try

                ' The path is made absolute so that Excel does not resolve it against its own
                ' working directory.
                Dim fname As String = Path.GetFullPath(_FileName)
                ' Workbooks.Open takes the file name followed by twelve optional parameters, and
                ' Missing.Value leaves each of them at Excel's default.
                Dim args As Object() = {fname, Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                    Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value}
                Dim LanguageId As Integer = CInt(_ExcelObj.LanguageSettings.LanguageID(MsoAppLanguageID.msoLanguageIDUI))
                m_CultureInfo = New System.Globalization.CultureInfo(LanguageId)

                Dim obj As Object = _ExcelObj.Workbooks
                _ExcelBook = CType(obj.GetType().InvokeMember("Open", Reflection.BindingFlags.InvokeMethod, Nothing, _ExcelObj.Workbooks, args, m_CultureInfo), Workbook)

            Catch excTgt As Reflection.TargetInvocationException
                ' Excel is released before rethrowing, so a failed open does not leave a hidden
                ' instance running.
                Me.Disjoin()
                ' Only a COMException from Excel becomes a FileLoadException naming the file. Any
                ' other inner exception propagates as the original TargetInvocationException.
                If excTgt.InnerException.GetType() Is GetType(System.Runtime.InteropServices.COMException) Then
                    Throw New FileLoadException(String.Format("Не удалось открыть файл {0}", Path.GetFileName(_FileName)), excTgt.InnerException)
                End If
                Throw
            End Try

            Try
                ActivateSheet(indexSheet)
            Catch
                Me.Disjoin()
                Throw
            End Try
            ' IsOpen becomes True only after the workbook and the sheet were both obtained.
            _IsOpen = True
            Return True
        End Function

		Public Sub Close()
			If Not IsOpen Then
				Throw New InvalidOperationException("Can`t closed: state is close")
			End If
			Disjoin()
			_IsOpen = False
		End Sub

		Private Sub Disjoin()
			Try
				If _ExcelObj IsNot Nothing Then
					If _ExcelBook IsNot Nothing Then
						' The first argument of Workbook.Close is SaveChanges, so passing False
						' discards any changes.
						Dim args As Object() = {False, Missing.Value, Missing.Value}
                        _ExcelBook.GetType().InvokeMember("Close", Reflection.BindingFlags.InvokeMethod, Nothing, _ExcelBook, args, m_CultureInfo)
                        Runtime.InteropServices.Marshal.ReleaseComObject(_ExcelBook)
                        _ExcelBook = Nothing
                    End If
                    ' Excel is told to quit before its reference is released. Both references are
                    ' cleared so that a second call does nothing.
                    _ExcelObj.Quit()
                    Runtime.InteropServices.Marshal.ReleaseComObject(_ExcelObj)
					_ExcelObj = Nothing
					_ExcelSheet = Nothing
                    ' The collect, wait for finalizers, collect sequence lets pending COM wrappers
                    ' finalize, so that no references keep the Excel process alive.
                    System.GC.Collect(GC.MaxGeneration)
                    System.GC.WaitForPendingFinalizers()
                    System.GC.Collect()

                    _Log.Debug("Release COM object")
                End If
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
                _Log.Debug("COM object can't disjoin")
            End Try
		End Sub

#End Region

#Region "ReadCell"

		''' <summary>
		''' Read text of Excel cell.
		''' </summary>
		''' <param name="cell">Excel cell.</param>
		''' <returns>Text in format STRING cell.</returns>
		''' <exception cref="ArgumentNullException">Range is empty.</exception>
		''' <exception cref="COMException">COM error.</exception>
        Public Function ReadCell(ByVal cell As Range) As String
            If (cell Is Nothing) Then
                Throw New ArgumentNullException("cell")
            End If
            Try
                ' Value is read through late binding with the workbook culture. An empty cell
                ' returns Nothing, which becomes an empty string. Any other value is converted
                ' with CStr and trimmed.
                Dim value = cell.GetType().InvokeMember("Value", Reflection.BindingFlags.GetProperty, Nothing, cell, Nothing, m_CultureInfo)
                If (value IsNot Nothing) Then
                    Return CStr(value).Trim()
                Else
                    Return String.Empty
                End If
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
                Throw
            End Try
        End Function

		Public Function ReadCell(ByVal Worksheet As Worksheet, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
			If Worksheet Is Nothing Then
				Throw New ArgumentNullException("Worksheet")
			End If
			Return ReadCell(CType(Worksheet.Cells(rowIndex, columnIndex), Range))
		End Function

		Public Function ReadCell(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
			' Reads from the sheet selected by ActivateSheet, which is sheet 1 after Open() or
			' Open(String).
			Return ReadCell(_ExcelSheet, rowIndex, columnIndex)
		End Function

        Public Function ReadCell(ByVal indexSheet As Integer, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
            If indexSheet <= 0 Then
                Throw New ArgumentOutOfRangeException("indexSheet")
            End If
            ' Valid indexes run from 1 to the worksheet count. The read does not change the active
            ' sheet.
            If _ExcelBook.Worksheets.Count < indexSheet Then
                Throw New ArgumentOutOfRangeException("indexSheet")  ' В книге нет листа с указанным индексом
            End If
            Return ReadCell(CType(_ExcelBook.Sheets(indexSheet), Worksheet), rowIndex, columnIndex)
        End Function

		''' <summary>
		''' Reads columns 1 through count of the given row on the active sheet. If count is zero or
		''' negative, the list is empty.
		''' </summary>
		Public Function ReadLine(ByVal rowIndex As Integer, ByVal count As Integer) As ArrayList
			Dim list As New ArrayList
			For index As Integer = 1 To count
				list.Add(ReadCell(rowIndex, index))
			Next
			Return list
		End Function

#End Region

#Region "Properties"

		Public ReadOnly Property IsOpen() As Boolean
			Get
				Return _IsOpen
			End Get
		End Property

		Public ReadOnly Property FileName() As String
			Get
				Return _FileName
			End Get
		End Property

		Public ReadOnly Property Worksheets() As Sheets
			Get
				' Returns the workbook's Sheets collection, which is only available after a
				' successful Open.
				Return _ExcelBook.Sheets
			End Get
		End Property

		Public ReadOnly Property ActiveSheet() As Worksheet
			Get
				Return _ExcelSheet
			End Get
		End Property

		Public Sub ActivateSheet(ByVal indexSheet As Integer)
			' No range check is made here, so an index outside the workbook surfaces as an error
			' from Excel. Open relies on that error to abort.
			_ExcelSheet = CType(_ExcelBook.Sheets(indexSheet), Worksheet)
		End Sub

		Public ReadOnly Property LastRowIndex() As Integer
			Get
				Dim rows As Range = UsedRange.Rows
				' This is the row number of the last row in UsedRange. A used range of
				' A3:C10 gives 10.
				Dim firstRow As Integer = CInt(rows.GetType().InvokeMember("Row", Reflection.BindingFlags.GetProperty, Nothing, rows, Nothing, m_CultureInfo))
				Return firstRow + CInt(rows.GetType().InvokeMember("Count", Reflection.BindingFlags.GetProperty, Nothing, rows, Nothing, m_CultureInfo)) - 1
			End Get
		End Property

		Public ReadOnly Property LastColumnIndex() As Integer
			Get
				Dim columns As Range = UsedRange.Columns
				' As with rows, this is the number of the last column in UsedRange. B1:D5 gives 4.
				Dim firstColumn As Integer = CInt(columns.GetType().InvokeMember("Column", Reflection.BindingFlags.GetProperty, Nothing, columns, Nothing, m_CultureInfo))
				' The first column of the used range plus its column count, minus one, gives the
				' last used column rather than the width.
				Return firstColumn + CInt(columns.GetType().InvokeMember("Count", Reflection.BindingFlags.GetProperty, Nothing, columns, Nothing, m_CultureInfo)) - 1
			End Get
		End Property

		Public ReadOnly Property UsedRange() As Range
			Get
                ' Queried late-bound on each access, so the range reflects the sheet's current
                ' contents.
                Return CType(_ExcelSheet.GetType().InvokeMember("UsedRange", Reflection.BindingFlags.GetProperty, Nothing, _ExcelSheet, Nothing, m_CultureInfo), Range)
            End Get
		End Property

#End Region

#Region "IDisposable"

		''' <summary>
		''' Disjoin Excel book.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			' Releases Excel without checking IsOpen, so it is harmless to call on an instance
			' that never opened or was already closed.
			Disjoin()
		End Sub

#End Region

	End Class

End Namespace
