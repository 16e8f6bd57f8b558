Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The program started on its own (no envelope-printing integration): its Main opens the envelope
''' preview with the sample data. Needs a display and an installed printer (the CI's PDF queue).
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StandaloneStartPreviewsOneEnvelope()
        Dim exitCode As Object = Nothing
        Dim previewTitle As String = Nothing
        Dim errorBoxes As New List(Of String)
        Dim pages As PreviewPageInfo() = Nothing

        Dim ui As New Thread(
            Sub()
                Dim timer As New Windows.Forms.Timer With {.Interval = 500}
                AddHandler timer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                            If f.GetType().Name = "FormPrintPreview" Then
                                If previewTitle Is Nothing Then
                                    previewTitle = f.Text
                                    ' The document the preview shows, printed again into pages.
                                    Dim preview = f.Controls.OfType(Of PrintPreviewControl)().Single()
                                    Dim controller As New PreviewPrintController()
                                    preview.Document.PrintController = controller
                                    preview.Document.Print()
                                    pages = controller.GetPreviewPageInfo()
                                End If
                                f.Close()
                            ElseIf f.GetType().Name.Contains("MessageBox") Then
                                ' The program's error report (AlertError).
                                errorBoxes.Add(f.Text)
                                f.Close()
                            End If
                        Next
                    End Sub
                timer.Start()
                Dim entry = Assembly.Load("PrintEnvelopeEx").EntryPoint
                exitCode = entry.Invoke(Nothing, New Object() {New String() {}})
                timer.Stop()
            End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(TimeSpan.FromMinutes(2)), "the program did not end")

        Assert.Empty(errorBoxes)
        Assert.Equal(0, exitCode)
        Assert.Contains("Предварительный просмотр", previewTitle)
        Dim page = Assert.Single(pages)
        ' The default envelope, DL (110 x 220 mm), on its own printer paper, in hundredths of an inch.
        ' (Mono's preview draws every page upright, so the orientation is not checked.)
        Assert.Equal({433, 866}, {page.Image.Width, page.Image.Height}.OrderBy(Function(x) x).ToArray())
    End Sub

End Class
