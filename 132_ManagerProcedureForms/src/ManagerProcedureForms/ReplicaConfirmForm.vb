Namespace ManagerProcedureForms
''' <summary>
''' The confirmation OfflineModeForm asks before it saves the chosen procedures to this computer:
''' OK starts the copy, Cancel stays on the selection step.
''' </summary>
Public Class ReplicaConfirmForm
    Inherits Form

    Public Sub New()
        Text = "Сохранение"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(420, 110)

        Dim message As New Label() With {.Text = "Процедуры сохраняются на ваш компьютер.", .Location = New Point(12, 12), .Size = New Size(396, 50)}
        Dim btnOk As New Button() With {.Text = "ОК", .DialogResult = DialogResult.OK, .Location = New Point(252, 72), .Size = New Size(75, 25)}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(333, 72), .Size = New Size(75, 25)}
        Controls.AddRange(New Control() {message, btnOk, btnCancel})
        AcceptButton = btnOk
        CancelButton = btnCancel
    End Sub
End Class
End Namespace
