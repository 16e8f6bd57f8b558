Imports System.Text

''' <summary>A message with two answers of the caller's wording and, when asked for, a cancel button.</summary>
Public Class FormCustomDialog
    Inherits Form

    ''' <summary>Which button closed the dialog; closing it any other way reads as Cancel.</summary>
    Public Enum CustomDialogResults
        FirstButton = 0
        SecondButton = 1
        Cancel = 2
        ' The same answers under other names.
        Button1 = FirstButton
        Btn1 = FirstButton
        Result1 = FirstButton
        Answer1 = FirstButton
        Yes = FirstButton
        OK1 = FirstButton
        crOne = FirstButton
        btnLeft = FirstButton
        RightButton = FirstButton
        Outer = FirstButton
        Button2 = SecondButton
        Btn2 = SecondButton
        Result2 = SecondButton
        Answer2 = SecondButton
        No = SecondButton
        btnRight = SecondButton
        Inner = SecondButton
    End Enum

    Private ReadOnly _firstButton As New Button With {.AutoSize = True, .MinimumSize = New Size(90, 27)}
    Private ReadOnly _secondButton As New Button With {.AutoSize = True, .MinimumSize = New Size(90, 27)}
    Private ReadOnly _cancelButton As New Button With {.AutoSize = True, .MinimumSize = New Size(90, 27), .Text = "Отмена", .DialogResult = DialogResult.Cancel}

    Public Property CustomDialogResult As CustomDialogResults = CustomDialogResults.Cancel

    ''' <summary>width and height apply when above zero; the message wraps to the width.</summary>
    Public Sub New(title As String, message As String, firstButtonText As String, secondButtonText As String, icon As Icon,
                   Optional width As Integer = 0, Optional height As Integer = 0, Optional showCancel As Boolean = True, Optional showFirstButton As Boolean = True)
        Text = title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Width = If(width > 0, width, 420)
        Dim picture As New PictureBox With {.Image = icon.ToBitmap(), .Size = icon.Size, .Location = New Point(12, 12)}
        Dim label As New Label With {.Text = message, .AutoSize = True, .Location = New Point(24 + icon.Width, 12), .MaximumSize = New Size(Me.Width - icon.Width - 60, 0)}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(6)}
        _firstButton.Text = firstButtonText
        _secondButton.Text = secondButtonText
        _cancelButton.Visible = showCancel
        _firstButton.Visible = showFirstButton
        buttons.Controls.AddRange({_cancelButton, _secondButton, _firstButton})
        Controls.AddRange({picture, label, buttons})
        AddHandler _firstButton.Click, Sub() Close(CustomDialogResults.FirstButton)
        AddHandler _secondButton.Click, Sub() Close(CustomDialogResults.SecondButton)
        AddHandler _cancelButton.Click, Sub() Close(CustomDialogResults.Cancel)
        CancelButton = _cancelButton
        Me.Height = If(height > 0, height, Math.Max(label.PreferredSize.Height, icon.Height) + 110)
    End Sub

    Private Overloads Sub Close(result As CustomDialogResults)
        CustomDialogResult = result
        DialogResult = If(result = CustomDialogResults.Cancel, DialogResult.Cancel, DialogResult.OK)
    End Sub

    ''' <summary>Gives the focus to the button of that answer.</summary>
    Public Sub SetButtonSelected(button As CustomDialogResults)
        Select Case button
            Case CustomDialogResults.FirstButton : ActiveControl = _firstButton
            Case CustomDialogResults.SecondButton : ActiveControl = _secondButton
        End Select
    End Sub

    ''' <summary>The widest dialog that still fits on the form's screen with the margin left free.</summary>
    Public Shared Function GetMaxWidth(owner As Control, margin As Integer) As Integer
        Dim screen As Screen = If(owner Is Nothing, Screen.PrimaryScreen, Screen.FromControl(owner))
        Return screen.WorkingArea.Width - margin
    End Function
End Class

''' <summary>A question with Yes, No and Cancel under the question icon.</summary>
Public Class FormDialogWithIconAndTooltip
    Inherits Form

    Public Enum DialogWithIconAndTooltipResults
        Yes = 0
        No = 1
        Cancel = 2
    End Enum

    Public Property DialogWithIconAndTooltipResult As DialogWithIconAndTooltipResults = DialogWithIconAndTooltipResults.Cancel

    Public Sub New(message As String)
        Text = Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Width = 460
        Dim icon As Icon = SystemIcons.Question
        Dim picture As New PictureBox With {.Image = icon.ToBitmap(), .Size = icon.Size, .Location = New Point(12, 12)}
        Dim label As New Label With {.Text = message, .AutoSize = True, .Location = New Point(24 + icon.Width, 12), .MaximumSize = New Size(Width - icon.Width - 60, 0)}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(6)}
        For Each answer In {DialogWithIconAndTooltipResults.Cancel, DialogWithIconAndTooltipResults.No, DialogWithIconAndTooltipResults.Yes}
            Dim result = answer
            Dim button As New Button With {.Text = If(answer = DialogWithIconAndTooltipResults.Yes, "Да", If(answer = DialogWithIconAndTooltipResults.No, "Нет", "Отмена")),
                                           .DialogResult = If(answer = DialogWithIconAndTooltipResults.Cancel, DialogResult.Cancel, DialogResult.OK)}
            AddHandler button.Click, Sub() DialogWithIconAndTooltipResult = result
            buttons.Controls.Add(button)
            If answer = DialogWithIconAndTooltipResults.Cancel Then CancelButton = button
        Next
        Controls.AddRange({picture, label, buttons})
        Height = Math.Max(label.PreferredSize.Height, icon.Height) + 110
    End Sub
End Class

''' <summary>Shows a log file; the file is deleted when the window closes (after Save As has had its chance to copy it).</summary>
Public Class FormViewLog
    Inherits Form

    Private ReadOnly _filePath As String
    Private ReadOnly _content As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}

    ''' <summary>useDefaultEncoding reads the file in the system's code page, else as UTF-8 (or as its byte order mark says).</summary>
    Public Sub New(title As String, filePath As String, Optional useDefaultEncoding As Boolean = False)
        _filePath = filePath
        Text = title
        Size = New Size(700, 500)
        StartPosition = FormStartPosition.CenterParent
        Dim menu As New MenuStrip()
        Dim fileMenu As New ToolStripMenuItem("Файл")
        fileMenu.DropDownItems.Add("Сохранить как...", Nothing, Sub() SaveAs())
        fileMenu.DropDownItems.Add("Закрыть", Nothing, Sub() Close())
        menu.Items.Add(fileMenu)
        Controls.Add(_content)
        Controls.Add(menu)
        MainMenuStrip = menu
        Try
            _content.Text = If(useDefaultEncoding, File.ReadAllText(filePath, Encoding.Default), File.ReadAllText(filePath))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    Private Sub SaveAs()
        Using dialog As New SaveFileDialog With {.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*", .DefaultExt = "txt"}
            If dialog.ShowDialog(Me) = DialogResult.Cancel Then Return
            Try
                File.Copy(_filePath, dialog.FileName, True)
            Catch ex As SystemException
                Alert.Warning(Me, ex.Message)
            End Try
        End Using
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        If File.Exists(_filePath) Then File.Delete(_filePath)
    End Sub
End Class

''' <summary>
''' Shows the progress of a background job (a ThreadProc of OBVEVO.Common.CS: its ProcArgs give
''' Message, Position, Count and State) and closes when the job ends, fails or is cancelled. Cancel
''' asks the job to stop through its Cancel(form).
''' </summary>
Public Class FormProgress
    Inherits Form

    ' The values of OBVEVO.Common.CS.Sys.State after the start: error, cancel, warning, end.
    Private Const RunningState As Integer = 0
    Private Const WarningState As Integer = 3

    Private ReadOnly _worker As Object
    Private ReadOnly _message As New Label With {.AutoSize = True, .Location = New Point(8, 8)}
    Private ReadOnly _bar As New ProgressBar With {.Location = New Point(8, 32), .Size = New Size(464, 23)}
    Private ReadOnly _cancel As New Button With {.Text = "Отмена", .Location = New Point(396, 62)}
    Private WithEvents _timer As New Timer With {.Interval = 200}

    Public Sub New(caption As String, worker As Object)
        _worker = worker
        Text = caption
        ClientSize = New Size(480, 94)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange({_message, _bar, _cancel})
        AddHandler _cancel.Click, Sub() _worker.Cancel(Me)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        _timer.Start()
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        Dim args As Object = _worker.ProcArgs
        _message.Text = CStr(args.Message)
        Dim count As Integer = CInt(args.Count)
        _bar.Maximum = Math.Max(count, 1)
        _bar.Value = Math.Max(0, Math.Min(CInt(args.Position), _bar.Maximum))
        _cancel.Enabled = CBool(args.CanCanceled)
        Dim state As Integer = CInt(args.State)
        If state <> RunningState AndAlso state <> WarningState Then
            _timer.Stop()
            DialogResult = DialogResult.OK
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
