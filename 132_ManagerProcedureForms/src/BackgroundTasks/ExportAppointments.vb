Imports System.IO
Imports System.Text

Namespace BackgroundTasks
    ''' <summary>
    ''' Writes the scheduler's appointments export (SchedulerView.ExportTasks): the rows it built,
    ''' header first, into a workbook or a CSV file named after the period, in the folder it gives.
    ''' </summary>
    Public NotInheritable Class ExportAppointments

        Private Sub New()
        End Sub

        ''' <summary>The workbook, through Excel automation, one cell per column of each row.</summary>
        Public Shared Sub GenerationFile(ByVal owner As IWin32Window, ByVal rows As List(Of String()), ByVal folder As String, ByVal startDate As DateTime, ByVal endDate As DateTime)
            Dim filePath As String = Path.Combine(folder, GetFileName(startDate, endDate, ".xlsx"))
            If File.Exists(filePath) Then File.Delete(filePath)
            Dim excelApp As Object = CreateObject("Excel.Application")
            Try
                excelApp.Visible = False
                excelApp.DisplayAlerts = False
                Dim workbook As Object = excelApp.Workbooks.Add()
                Dim sheet As Object = workbook.ActiveSheet
                For rowIndex As Integer = 0 To rows.Count - 1
                    For columnIndex As Integer = 0 To rows(rowIndex).Length - 1
                        sheet.Cells(rowIndex + 1, columnIndex + 1) = rows(rowIndex)(columnIndex)
                    Next
                Next
                workbook.SaveAs(filePath)
                workbook.Close()
            Finally
                excelApp.Quit()
            End Try
            ShowSaved(owner, folder)
        End Sub

        ''' <summary>The CSV file (";" between the columns, UTF-8); fileName, when given, names it.</summary>
        Public Shared Sub GenerateCSV(ByVal owner As IWin32Window, ByVal rows As List(Of String()), ByVal fileName As String, ByVal folder As String, ByVal startDate As DateTime, ByVal endDate As DateTime)
            If String.IsNullOrEmpty(fileName) Then fileName = GetFileName(startDate, endDate, ".csv")
            Dim text As New StringBuilder()
            For Each row As String() In rows
                text.AppendLine(String.Join(";", row.Select(Function(value) """" & If(value, String.Empty).Replace("""", """""") & """")))
            Next
            File.WriteAllText(Path.Combine(folder, fileName), text.ToString(), Encoding.UTF8)
            ShowSaved(owner, folder)
        End Sub

        Private Shared Function GetFileName(ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal extension As String) As String
            Return String.Format("Мероприятия {0:dd.MM.yyyy}-{1:dd.MM.yyyy}{2}", startDate, endDate, extension)
        End Function

        Private Shared Sub ShowSaved(ByVal owner As IWin32Window, ByVal folder As String)
            OBVEVO.Common.Alert.Info(owner, "Файл успешно сохранён в: " & folder)
        End Sub
    End Class
End Namespace
