Imports XL = Microsoft.Office.Interop.Excel

Public Module ExcelSheet
    ''' <summary>Writes the rows (from row 1, column 1) into a one-sheet workbook through the Excel stand-in.</summary>
    Public Sub Write(file As String, ParamArray rows As Object()())
        Dim app As New XL.ApplicationClass()
        Dim book As XL.Workbook = app.Workbooks.Add()
        Dim sheet As XL.Worksheet = CType(book.Sheets(1), XL.Worksheet)
        For r As Integer = 0 To rows.Length - 1
            For c As Integer = 0 To rows(r).Length - 1
                If rows(r)(c) IsNot Nothing Then sheet.Cells(r + 1, c + 1) = rows(r)(c)
            Next
        Next
        book.SaveAs(file)
        book.Close()
    End Sub
End Module
