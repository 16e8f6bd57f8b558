Namespace ManagerProcedureForms
Partial Class WorkersPacketRequestForm
    Inherits OBVEVO.WebForms.WebBrowserFormBase


    Private Sub InitializeComponent()
        '
        'FormWorkersPacketRequest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.MinimumSize = New System.Drawing.Size(860, 900)
        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width
        End If

        If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.MinimumSize = New System.Drawing.Size(Me.MinimumSize.Width, Screen.FromControl(Me).WorkingArea.Height - 20)
            Me.Height = Screen.FromControl(Me).WorkingArea.Height - 20
        End If

        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim formHeight As Integer = CInt(Screen.FromControl(Me).WorkingArea.Height * 0.75)
            Dim formWidth As Integer = CInt(Screen.FromControl(Me).WorkingArea.Width * 0.75)
            Using graph = Me.CreateGraphics()
                Dim dpi = CInt(graph.DpiX)
                Dim p = 1.0
                If dpi > 96 Then
                    p = dpi / 96
                End If

                formHeight = CInt(formHeight / p)
                formWidth = CInt(formWidth / p)
            End Using

            Me.ClientSize = New System.Drawing.Size(formWidth, formHeight)
        End If

        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FormWorkersPacketRequest"
        Me.Text = "Уведомления сотрудников об увольнении"

    End Sub

End Class
End Namespace
