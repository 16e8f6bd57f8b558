Imports System.IO
Imports System.Text

#Region "ElementsReportColumn"

Namespace OBVEVO.Interop
Namespace FA
''' <summary>
''' Each member's value is its statement line code, so CType(1120, FCode) gives BalanceLine1120.
''' Range members are the code plus 9, e.g. BalanceLine1150Range = 1150 + 9 = 1159. bNone (1000) and
''' rNone (2000) lie below the balance and report codes.
''' </summary>
Public Enum FCode As Integer
    bNone = 1000

    ' статьи актива
    BalanceLine1110 = 1110
    BalanceLine1120 = 1120
    BalanceLine1130 = 1130
    BalanceLine1140 = 1140
    BalanceLine1150 = 1150
    BalanceLine1160 = 1160
    BalanceLine1170 = 1170
    BalanceLine1180 = 1180
    BalanceLine1190 = 1190
    BalanceLine1100 = 1100
    BalanceLine1210 = 1210
    BalanceLine1220 = 1220
    BalanceLine1230 = 1230
    BalanceLine1240 = 1240
    BalanceLine1250 = 1250
    BalanceLine1260 = 1260
    BalanceLine1200 = 1200
    BalanceLine1600 = 1600
    BalanceLine1150Range = 1159
    BalanceLine1110Range = 1119
    BalanceLine1210Range = 1219
    BalanceLine1250Range = 1259
    BalanceLine1230Range = 1239


    ' статьи пассива
    BalanceLine1310 = 1310
    BalanceLine1320 = 1320
    BalanceLine1340 = 1340
    BalanceLine1350 = 1350
    BalanceLine1360 = 1360
    BalanceLine1370 = 1370
    BalanceLine1300 = 1300
    BalanceLine1410 = 1410
    BalanceLine1420 = 1420
    BalanceLine1430 = 1430
    BalanceLine1450 = 1450
    BalanceLine1400 = 1400
    BalanceLine1510 = 1510
    BalanceLine1520 = 1520
    BalanceLine1530 = 1530
    BalanceLine1540 = 1540
    BalanceLine1550 = 1550
    BalanceLine1500 = 1500
    BalanceLine1700 = 1700
    BalanceLine1300Range = 1309
    BalanceLine1410Range = 1419
    BalanceLine1450Range = 1459
    BalanceLine1510Range = 1519
    BalanceLine1520Range = 1529
    BalanceLine1550Range = 1559

    ' Отчет о финансовых результатах
    rNone = 2000

    ' Раздел I. Финансовые результаты
    ReportLine2110 = 2110
    ReportLine2120 = 2120
    ReportLine2100 = 2100
    ReportLine2210 = 2210
    ReportLine2220 = 2220
    ReportLine2200 = 2200
    ReportLine2310 = 2310
    ReportLine2320 = 2320
    ReportLine2330 = 2330
    ReportLine2340 = 2340
    ReportLine2350 = 2350
    ReportLine2300 = 2300
    ReportLine2410 = 2410
    ReportLine2421 = 2421
    ReportLine2430 = 2430
    ReportLine2450 = 2450
    ReportLine2460 = 2460
    ReportLine2400 = 2400
    ReportLine2510 = 2510
    ReportLine2520 = 2520
    ReportLine2500 = 2500
    ReportLine2900 = 2900
    ReportLine2910 = 2910

    ReportLine2110Range = 2119
    ReportLine2120Range = 2129
    ReportLine2330Range = 2339
    ReportLine2340Range = 2349
    ReportLine2350Range = 2359
    ReportLine2410Range = 2419
    ReportLine2400Range = 2409
End Enum

Public Enum FHierarchy As Integer

    <System.ComponentModel.Description("Актив")> Asset = 0
    <System.ComponentModel.Description("Пасив")> Pass = 1

    ' Раздел баланса актива
    <System.ComponentModel.Description("Баланс")> Balance = 2
    ''' <summary>
    ''' Sections are offsets from Balance. They run from aSectionI = 2 + 1 = 3 up to balanceAII = 2
    ''' + 7 = 9, one below FinResults (10). Raising Balance would make values collide.
    ''' </summary>
    <System.ComponentModel.Description("I. Внеоборотные активы")> aSectionI = Balance + 1
    <System.ComponentModel.Description("II. Оборотные активы")> aSectionII = Balance + 2
    <System.ComponentModel.Description("Баланс")> balanceAI = Balance + 3

    ' Раздел баланса пассива
    <System.ComponentModel.Description("III. Капитал и резервы")> pSectionI = Balance + 4
    <System.ComponentModel.Description("IV. Долгосрочные обязательства")> pSectionII = Balance + 5
    <System.ComponentModel.Description("V. Краткосрочные обязательства")> pSectionIII = Balance + 6
    <System.ComponentModel.Description("Баланс")> balanceAII = Balance + 7

    ' Раздел финансовых результатов
    <System.ComponentModel.Description("Отчет о прибылях и убытках")> FinResults = 10
    ''' <summary>
    ''' FinResults plus 1 to 3 gives 11 to 13.
    ''' </summary>
    <System.ComponentModel.Description("I. Финансовые результаты")> fSectionI = FinResults + 1
    <System.ComponentModel.Description("Справочно")> fSectionII = FinResults + 2
    <System.ComponentModel.Description("Упрощенная форма")> fSectionU = FinResults + 3
End Enum

End Namespace
End Namespace

#End Region

Namespace OBVEVO.Interop

#Region "ScriptCsvParser"
''' <summary>
''' Implements a CSV file parser
''' </summary>
''' <remarks></remarks>
''' 
Public Class ScriptCsvParser

#Region " Constructor "

    ''' <summary>
    ''' Creates a parser instance
    ''' </summary>
    ''' <param name="scriptPath">The script CSV file path</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal scriptPath As String)
        ' The file is not opened here. Open must succeed before NextStatement is called, because
        ' NextStatement reads fields before its Try block.
        Me.scriptPath = scriptPath
        Me._lastError = Nothing
    End Sub

#End Region

#Region " Public field constant "

    ' CSV field separator
    Public Const FIELD_SEPARATOR As Char = ";"c

    ' CSV text delimiter
    Public Const TEXT_DELIMITER As Char = """"c

#End Region

#Region " Public current line number "

    ' CSV line number
    Public CurrentLine As Integer

#End Region

#Region " Public StatementNumber property "

    ' The statement number.
    Dim statementCount As Int64

    ''' <summary>
    ''' Gets the current statement number
    ''' </summary>
    ''' <value></value>
    ''' <returns>The current statement number</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StatementNumber() As Int64
        Get
            Return statementCount
        End Get
    End Property

#End Region

#Region " Private text remover "

    ''' <summary>
    ''' Remove text delimiters from value
    ''' </summary>
    ''' <param name="value">The string to clear up</param>
    ''' <returns>The string without text delimieters</returns>
    ''' <remarks></remarks>
    Private Function RemoveDelimiters(ByVal value As String) As String
        ' Strips one enclosing pair only, so the quoted "LINE" becomes LINE. A lone quote
        ' character passes both tests and makes Substring throw, which Open reports as a format
        ' error.
        If (value.StartsWith(TEXT_DELIMITER) AndAlso _
            value.EndsWith(TEXT_DELIMITER)) Then
            Return value.Substring(1, value.Length - 2)
        Else
            Return value
        End If
    End Function

#End Region

#Region " Private fields "

    ' Last error message (uninitialized = Nothing).
    Private _lastError As String

    ' The CSV file path.
    Private scriptPath As String

    ' The CSV file reader.
    Private csvFileReader As StreamReader

    ' The script fields.
    Private fields As ArrayList

#End Region

#Region " Public GetLastError method "

    ''' <summary>
    ''' Gets the last error message
    ''' </summary>
    ''' <returns>The last error message</returns>
    ''' <remarks></remarks>
    Public Function GetLastError() As String
        GetLastError = _lastError
    End Function

#End Region

#Region " Public Open method "

    ''' <summary>
    ''' Opens the CSV file
    ''' </summary>
    ''' <returns>TRUE if the file is succesfully opened, FALSE if an error occurred (see GetLastError())</returns>
    ''' <remarks></remarks>
    Public Function Open() As Boolean
        ' Reads with the system ANSI code page and no byte-order-mark detection. A UTF-8
        ' byte-order mark therefore stays in front of the first header name, and Open fails.
        Try
            ' Open CSV file
            csvFileReader = New StreamReader(scriptPath, _
                                             System.Text.Encoding.Default, _
                                             False, _
                                             32768)
            ' Start at the beginning of the file
            CurrentLine = 1
            ' Reset the statement number
            statementCount = 0
            ' Create a field collection
            fields = New ArrayList
            ' Read first line (fields header)
            Dim line As String

            line = csvFileReader.ReadLine
            ' An empty file has no header line and fails here.
            If (IsNothing(line)) Then
                Me._lastError = "Неверный формат файла (ошибка в строке 1)."
                Close()
                Open = False
                Exit Function
            End If
            statementCount = 0

            Dim fieldNames() As String
            Dim fieldName As String

            ' The header is split on every ';' with no quote handling. A trailing ';' yields an
            ' empty name, which fails the check below.
            fieldNames = line.Split(FIELD_SEPARATOR)
            ' Extract fields names
            For Each fieldName In fieldNames
                ' Remove field name delimiters
                fieldName = RemoveDelimiters(fieldName)

                ' Check the field name
                Select Case fieldName
                    ' Names are checked one at a time, so duplicates and any mix of these names
                    ' pass. Only the count is checked afterwards.
                    Case "LINE", "DATESTART", "DATEEND", "SUMSTART", "SUMEND", "DATECUR", "DATEPAST", "SUMCUR", "SUMPAST"

                    Case Else
                        _lastError = "Неверный формат файла (ошибка в строке 1)."
                        Close()
                        Open = False
                        Exit Function
                End Select
                ' Add the field name to the fields collection
                fields.Add(fieldName)
            Next
            ' Only the number of columns is checked: it must be 3 or 5.
            If fields.Count <> 5 AndAlso fields.Count <> 3 Then
                _lastError = "Неверный формат файла (ошибка в строке 1)."
                Close()
                Open = False
                Exit Function
            End If
            Open = True
        Catch ex As Exception
            _lastError = "Неверный формат файла (ошибка в строке 1)."
            Close()
            Open = False
        End Try
    End Function

#End Region

#Region " Public Close method "

    ''' <summary>
    ''' Close the CSV file
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        ' Can be called repeatedly. Open also calls it when the file is empty.
        If (Not IsNothing(csvFileReader)) Then
            csvFileReader.Close()
            fields = Nothing
        End If
        csvFileReader = Nothing
    End Sub

#End Region

#Region " Public NextStatement method "

    ''' <summary>
    ''' Reads the next CSV line
    ''' </summary>
    ''' <returns>ArrayList of the field values of the next line or Nothing if 
    ''' the end of file has been reached or if an error occurred 
    ''' (callers check GetLastError())</returns>
    ''' <remarks></remarks>
    Public Function NextStatement() As ArrayList
        Dim values As New ArrayList(fields.Count)
        Try
            ' Check if there is no more lines
            If (csvFileReader.Peek = -1) Then
                NextStatement = Nothing
                Exit Function
            End If

            ' Read next CSV lines
            Dim byteRead As Integer
            Dim charRead As Char
            ' fieldIndex counts the characters read in the current field, not fields. A value of 0
            ' means the field has no characters yet.
            Dim fieldIndex As Integer = 0
            Dim fieldBuilder As New StringBuilder
            Dim fieldInDelimiter As Boolean = False
            Dim fieldLastCharInDelimiter As Boolean = False

            ' CurrentLine counts records, not physical lines. A quoted value that contains a line
            ' break still adds only 1.
            statementCount += 1
            CurrentLine += 1
            ' Divide the line by field
            While (True)
                byteRead = csvFileReader.Read

                ' Check for end of file
                If (byteRead = -1) Then
                    Exit While
                End If
                charRead = ChrW(byteRead)
                'Divide the line by field
                If (charRead = TEXT_DELIMITER) Then
                    ' A quote as the first character of a field opens quoted mode, in which ';'
                    ' and line breaks are kept as data. A later quote marks the close, after which
                    ' the next ';' or line break ends the field. Quote characters are not copied
                    ' into the value.
                    If (fieldIndex = 0) Then
                        fieldInDelimiter = True
                        fieldLastCharInDelimiter = False
                    Else
                        If (fieldInDelimiter) Then
                            fieldLastCharInDelimiter = True
                        Else
                            If (fieldLastCharInDelimiter) Then
                                fieldBuilder.Append(TEXT_DELIMITER)
                                fieldLastCharInDelimiter = False
                            End If
                        End If
                    End If
                ElseIf (charRead = FIELD_SEPARATOR) Then
                    If (fieldInDelimiter AndAlso Not fieldLastCharInDelimiter) Then
                        fieldBuilder.Append(charRead)
                    Else
                        ' End of field
                        If (fieldIndex = 0) Then
                            ' An empty field is stored as Nothing, not as an empty string. A
                            ' quoted empty field ("") gives an empty string.
                            values.Add(Nothing)
                        Else
                            values.Add(fieldBuilder.ToString)
                        End If

                        fieldBuilder.Length = 0
                        ' Set to -1 because the increment at the end of the loop brings it back to
                        ' 0 for the next field.
                        fieldIndex = -1
                        fieldInDelimiter = False
                        fieldLastCharInDelimiter = False
                    End If
                ElseIf (charRead = vbCr) Then
                    If (fieldInDelimiter AndAlso Not fieldLastCharInDelimiter) Then
                        fieldBuilder.Append(charRead)
                        If (csvFileReader.Peek = AscW(vbLf)) Then
                            csvFileReader.Read()
                            fieldBuilder.Append(vbLf)
                        End If
                    Else
                        ' Outside quoted mode, CR or CR LF ends the record. A bare LF is kept in
                        ' the field, so an LF-only file reads as one record and fails the count
                        ' check.
                        If (csvFileReader.Peek = AscW(vbLf)) Then
                            csvFileReader.Read()
                            Exit While
                        Else
                            Exit While
                        End If
                    End If
                Else
                    fieldBuilder.Append(charRead)
                End If
                ' Next field
                fieldIndex += 1
            End While

            ' Store the last field
            If (fieldIndex = 0) Then
                values.Add(Nothing)
            Else
                values.Add(fieldBuilder.ToString)
            End If
            fieldBuilder = Nothing
            ' Every record must have exactly as many values as header fields. A blank line gives
            ' one Nothing value and a trailing ';' adds an extra one, so both fail here.
            If (values.Count <> fields.Count) Then
                _lastError = "Количество значений (" & values.Count & ") " & _
                "не соответствует количеству полей (" & fields.Count & "), импорт файла не завершён (ошибка в строке " & CurrentLine & ")."
                NextStatement = Nothing
                Exit Function
            End If


        Catch ex As Exception
            _lastError = "Неверный формат файла (ошибка в строке " & CurrentLine & ")."
            NextStatement = Nothing
            Exit Function
        End Try

        NextStatement = values
    End Function

#End Region

End Class
#End Region
End Namespace
