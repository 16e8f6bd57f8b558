Imports OBVEVO.WebForms

Namespace CreditorClaims
Partial Class WorkerPacketRequestForm
    Inherits WebBrowserFormBase

    Private Sub InitializeComponent()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.MinimumSize = New System.Drawing.Size(860, 900)
        If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = Screen.FromControl(Me).WorkingArea.Width
        End If
        If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height - 20
        End If

        If Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim windowHeight As Integer = Screen.FromControl(Me).WorkingArea.Height * 0.75
            Dim windowWidth As Integer = Screen.FromControl(Me).WorkingArea.Width * 0.75
            Using graphicsObj = Me.CreateGraphics()
                Dim horizontalResolution As Integer = graphicsObj.DpiX
                Dim scale As Double = 1
                If horizontalResolution > 96 Then
                    scale = horizontalResolution / 96.0
                End If

                windowHeight = windowHeight / scale
                windowWidth = windowWidth / scale
            End Using

            Me.ClientSize = New System.Drawing.Size(windowWidth, windowHeight)
        End If

        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "FormWorkersPacketRequest"
        Me.Text = "Уведомления сотрудников об увольнении"
    End Sub

End Class
End Namespace
