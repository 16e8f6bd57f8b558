''' <summary>
''' Picks the queue and part a claim is moved to (RegistryClaimController's moves), with the rows of
''' the queue selection control (FormSelectQueueUI): queues 1 and 2, queue 3 by part, and queue 4 by
''' part when fourthQueue is set. SelectedQueue and SelectedPart are in the form's numbering (a
''' builder's 3 and 4; the caller maps them), plus 40 when outOfRegister is set. The current queue and
''' part start selected.
''' </summary>
Public Class MoveClaimForm
    Inherits Form

    Private ReadOnly _list As New ListBox()
    Private ReadOnly _outOfRegister As Boolean

    Public Property SelectedQueue As Byte
    Public Property SelectedPart As Byte

    Private Class QueueRow
        Public Queue As Byte
        Public Part As Byte
        Public Caption As String
        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    Public Sub New(currentQueue As Byte, currentPart As Byte, fourthQueue As Boolean, outOfRegister As Boolean)
        _outOfRegister = outOfRegister
        Text = "Выбор очереди"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ClientSize = New Drawing.Size(380, 250)

        _list.Location = New Drawing.Point(12, 12)
        _list.Size = New Drawing.Size(356, 190)
        _list.Items.Add(New QueueRow With {.Queue = 1, .Part = 1, .Caption = "1 очередь: Вред жизни и здоровью"})
        _list.Items.Add(New QueueRow With {.Queue = 2, .Part = 1, .Caption = "2 очередь: Оплата труда и выходные пособия"})
        Dim partCaptions = {"Обеспеченные залогом", "Основной долг", "Проценты", "Штрафы и пени"}
        For Each queue As Byte In If(fourthQueue, New Byte() {3, 4}, New Byte() {3})
            For part As Byte = 1 To 4
                _list.Items.Add(New QueueRow With {.Queue = queue, .Part = part, .Caption = $"{queue} очередь: {partCaptions(part - 1)}"})
            Next
        Next
        Dim current As Byte = If(currentQueue > 40 AndAlso currentQueue < 50, CByte(currentQueue - 40), currentQueue)
        ' A builder's claims are stored as 10 (shown as 3) and 3 (shown as 4).
        If fourthQueue Then current = If(current = 10, CByte(3), If(current = 3, CByte(4), current))
        For Each row As QueueRow In _list.Items
            If row.Queue = current AndAlso (current <= 2 OrElse row.Part = currentPart) Then
                _list.SelectedItem = row
                Exit For
            End If
        Next

        Dim ok As New Button With {.Text = "OK", .Location = New Drawing.Point(188, 214), .Size = New Drawing.Size(86, 26)}
        Dim cancel As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Drawing.Point(282, 214), .Size = New Drawing.Size(86, 26)}
        AddHandler ok.Click, AddressOf OnOk
        AddHandler _list.DoubleClick, AddressOf OnOk
        CancelButton = cancel
        Controls.Add(_list)
        Controls.Add(ok)
        Controls.Add(cancel)
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs)
        Dim row = TryCast(_list.SelectedItem, QueueRow)
        If row Is Nothing Then Return
        SelectedQueue = If(_outOfRegister, CByte(40 + row.Queue), row.Queue)
        SelectedPart = row.Part
        DialogResult = DialogResult.OK
    End Sub
End Class
