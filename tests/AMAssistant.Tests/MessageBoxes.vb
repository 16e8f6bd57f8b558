Imports System.Windows.Forms

''' <summary>Runs a job of the program; each message box it shows (an error the program reports) is closed and its caption returned.</summary>
Public Module MessageBoxes
    Public Function Closed(job As Action) As List(Of String)
        Dim boxes As New List(Of String)
        Using closer As New Timer() With {.Interval = 500}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                            boxes.Add(box.Text)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            job()
        End Using
        Return boxes
    End Function
End Module
