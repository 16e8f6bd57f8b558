Namespace ManagerProcedureForms
    Partial Class DataExchangeForm

        Private Sub InitializeComponent()
            SuspendLayout()

            Dim WidthForm As Integer = 1264
            Dim HeightForm As Integer = 920

            Using g As Graphics = CreateGraphics()
                Dim DpiX As Integer = CInt(g.DpiX)
                Dim scaleFactor As Double = 1
                If DpiX > 96 Then
                    scaleFactor = DpiX / 96
                End If
                WidthForm = CInt(WidthForm / scaleFactor)
                HeightForm = CInt(HeightForm / scaleFactor)
            End Using

            ClientSize = New Size(WidthForm, HeightForm)
            MinimumSize = New Size(Size)
            MinimizeBox = False
            Name = "FormDataExchange"
            StartPosition = FormStartPosition.CenterParent
            Text = "Настройки обмена данными"
            ResumeLayout(False)
        End Sub

    End Class
End Namespace
