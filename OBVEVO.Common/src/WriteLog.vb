Imports System.Text

''' <summary>The report of an import or export: lines written to a file of its own in the temporary folder, shown afterwards with FormViewLog.</summary>
Public Class WriteLog
    Public Sub New()
        LogFileName = Path.Combine(Settings.Instance.TempFolder, "log_" & Date.Now.Ticks & ".txt")
    End Sub

    Public ReadOnly Property LogFileName As String

    ''' <summary>Appends the line, in the system's code page as FormViewLog reads it.</summary>
    Public Sub WriteLogText(text As String)
        File.AppendAllText(LogFileName, text & Environment.NewLine, Encoding.Default)
    End Sub
End Class
