''' <summary>
''' Told when a sale object's price changed and several incomes are linked to it, so none was
''' changed: OK closes, the link closes with Ignore and the caller opens the incomes and expenses.
''' </summary>
Public Class FormMessageboxWithLink
    Inherits Form

    Public Sub New()
        Text = Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Width = 420
        Dim icon As Icon = SystemIcons.Information
        Dim picture As New PictureBox With {.Image = icon.ToBitmap(), .Size = icon.Size, .Location = New Point(12, 12)}
        Dim label As New Label With {.AutoSize = True, .Location = New Point(24 + icon.Width, 12), .MaximumSize = New Size(Width - icon.Width - 60, 0),
            .Text = "Вы изменили цену продажи объекта. С объектом связано несколько доходов, поэтому изменения в них нужно внести вручную."}
        Dim link As New LinkLabel With {.AutoSize = True, .Text = "Перейти к доходам и расходам"}
        Dim ok As New Button With {.AutoSize = True, .MinimumSize = New Size(90, 27), .Text = "OK", .DialogResult = DialogResult.OK}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(6)}
        buttons.Controls.AddRange({ok, link})
        Controls.AddRange({picture, label, buttons})
        AddHandler link.LinkClicked, Sub() DialogResult = DialogResult.Ignore
        AcceptButton = ok
        CancelButton = ok
        Height = Math.Max(label.PreferredSize.Height, icon.Height) + 110
    End Sub

End Class
