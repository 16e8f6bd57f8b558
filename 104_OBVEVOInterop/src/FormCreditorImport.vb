' Runs a two-step wizard that imports a creditor claims register from an Excel file. The first
' page takes the file path and a safe-mode choice. Next moves to the progress page and starts an
' ImportCreditor with those values and the procedure, queue and part given to the constructor. The
' importer's ProcArgs.Change event drives ThreadProc_Changed, which updates the progress bar,
' stage icons and buttons. On end, error or cancel that handler drops the importer, sets _canBreak
' and closes the form, so Closing can report OK, and LogFileName holds the importer's log report
' path.
#Region " Imports "

Imports OBVEVO.Common.CS
Imports GALRIRIX.KMImport.Business
Imports OBVEVO.Common.CS.Sys.ThreadProc
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Common
Imports OBVEVO.Domain
Imports OBVEVO.Data
Imports System.Resources

#End Region

Namespace OBVEVO.Interop

#Region " Classes "

Public Class FormCreditorImport
    Inherits Form


#Region "Поля"

    ''' <summary>
    ''' Guid.Empty means no procedure was given, and btnNext_Click passes that test to
    ''' ImportCreditor as a separate flag.
    ''' </summary>
    Private _manprocId As Guid = Guid.Empty
    Private _queueNo As Long = -1
    Private _part As Long = -1

    Private _isBuilder As Boolean = False

    Private _importCreditor As ImportCreditor = Nothing
    Private _importException As Exception = Nothing

    Private _logFileName As String = String.Empty
    ''' <summary>
    ''' Set only by the terminal branches of ThreadProc_Changed, and Closing turns it into
    ''' DialogResult.OK on the last page.
    ''' </summary>
    Private _canBreak As Boolean = False

    Protected _CurrentStep As Integer = 0
    ''' <summary>
    ''' Indexes here match those of m_StepDescs and m_StepSubDescs, and SetStep reads all three with
    ''' the same step number.
    ''' </summary>
    Protected _StepPanels As ArrayList = New ArrayList
    Protected m_StepDescs() As String = {"Импорт реестра требований кредиторов", ""}
    Protected m_StepSubDescs() As String = {"Укажите имя файла с реестром требований кредиторов.", "Подождите, пока идет импорт данных."}
#End Region

#Region " Contructor "
    ''' <summary>
    ''' Keeps the field defaults (Guid.Empty, -1, -1, False), so the importer later gets True for
    ''' the empty-procedure flag.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Overload Constructor
    Public Sub New(ByVal manprocId As Guid, _
                    ByVal queueNo As Long, ByVal part As Long, _
                    ByVal isBuilder As Boolean)

        MyBase.New()

        _manprocId = manprocId
        _queueNo = queueNo
        _part = part

        _isBuilder = isBuilder

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Empty until the first progress event copies the importer's LogReportFile, so it is meant to
    ''' be read after the dialog closes.
    ''' </summary>
    Public ReadOnly Property LogFileName() As String
        Get
            Return _logFileName
        End Get
    End Property
#End Region

#Region " Events Handlers "

    Private Shadows Sub Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Adding order fixes the step numbers: pnlPage1 is step 0, the file page, and pnlPage3 is
        ' step 1, the progress page.
        Me._StepPanels.Add(pnlPage1)
        Me._StepPanels.Add(Me.pnlPage3)

        Me.SetStep(0)

    End Sub

    Private Shadows Sub Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is refused whenever Cancel is disabled, and SetStep disables it on the last
        ' page, so the progress page closes only after ThreadProc_Changed enables Cancel again.
        e.Cancel = Not Me.btnCancel.Enabled

        ' While an import object exists, closing only asks it to cancel and keeps the form open.
        ' The form closes later, when ThreadProc_Changed gets State.CancelProcess and clears
        ' _importCreditor.
        If Not _importCreditor Is Nothing Then
            _importCreditor.Cancel(Me)
            e.Cancel = True
        End If

        ' The dialog result is set only on the last step. It is OK only when the Cancel, Error or
        ' End branch of ThreadProc_Changed has set _canBreak first.
        If Me._CurrentStep = Me._StepPanels.Count - 1 Then

            If Me._canBreak Then
                Me.DialogResult = DialogResult.OK
            Else
                Me.DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides and disables every panel, then shows only the chosen one, so one page is usable at a
    ''' time. With two panels, step 1 is last, so Next reads "Закрыть" and Cancel and Back are off,
    ''' while step 0 has Cancel on and Back off.
    ''' </summary>
    Private Sub SetStep(ByVal step_number As Integer)
        Dim pnl As Panel

        For Each pnl In Me._StepPanels
            pnl.Visible = False
            pnl.Enabled = False
        Next pnl

        pnl = CType(Me._StepPanels.Item(step_number), Panel)
        pnl.Visible = True
        pnl.Enabled = True

        Me.lblStepDesc.Text = Me.m_StepDescs(step_number)
        Me.lblStepSubDesc.Text = Me.m_StepSubDescs(step_number)

        Me._CurrentStep = step_number

        Me.btnNext.Enabled = True
        Me.btnNext.Text = CStr(IIf( _
            step_number = Me._StepPanels.Count - 1, "&Закрыть", "&Далее >"))
        Me.btnCancel.Enabled = step_number < Me._StepPanels.Count - 1
        Me.btnBack.Enabled = Me.btnCancel.Enabled AndAlso step_number > 0

    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Me.Cursor = Cursors.WaitCursor

        ' Computed before any check, so a failed check on step 0 exits and leaves the page
        ' unchanged.
        Dim nextStep As Integer = Me._CurrentStep + 1

        Try
            Select Case Me._CurrentStep
                Case 0

                    If Me.TextBoxPathExcel.Text.Trim.Length = 0 Then
                        Me.Cursor = Cursors.Default
                        Common.Alert.Warning(Me, "Укажите имя файла c реестром требований кредиторов.")
                        Exit Sub
                    End If

                Case 1
                    ' On the last page Next acts as Close, but Closing still decides whether the
                    ' form really closes.
                    Me.Close()
                    Exit Sub
            End Select
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Common.Alert.Warning(Me, ex.Message)
            Exit Sub
        End Try

        ' The page switches before the importer starts, so progress events arrive with the
        ' progress page shown and Cancel disabled.
        Me.SetStep(nextStep)

        Try
            Select Case Me._CurrentStep
                Case 1

                    ' The sixth argument is True exactly when no procedure id was given, for
                    ' example after the parameterless constructor.
                    _importCreditor = New ImportCreditor( _
                                       Me.TextBoxPathExcel.Text, _
                                       Me.chbSafeMode.Checked, _
                                       _manprocId, _queueNo, _part, _
                                       _manprocId = Guid.Empty, _
                                       _isBuilder)

                    ' Subscribed before Import so that no progress report is missed.
                    AddHandler _importCreditor.ProcArgs.Change, New ChangeEventHandler(AddressOf Me.ThreadProc_Changed)


                    _importCreditor.Import()

            End Select
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Common.Alert.Warning(Me, ex.Message)
            Exit Sub
        End Try

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Guard keeps the step from going below 0.
        If Me._CurrentStep > 0 Then
            Me.btnNext.Enabled = True
            Me.SetStep(Me._CurrentStep - 1)
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Me.OpenExcelFileDialog.ShowDialog() = DialogResult.OK Then
            Me.TextBoxPathExcel.Text = Me.OpenExcelFileDialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' устанавливает картинки состояния этапов
    ''' </summary>
    Private Sub SetProgressImage(ByVal [step] As Integer, _
                            ByVal [state] As State)
        ' EndProcess leaves the icons and fonts as they are.
        If [state] = State.EndProcess Then Exit Sub

        ' Guards every ImageList lookup, so an empty list changes only label fonts and colours.
        Dim hasImages As Boolean = Not Me.ImageList1.Images Is Nothing AndAlso _
                            Me.ImageList1.Images.Count > 0

        Try
            ' Image 0 marks the active stage, 1 a stage left behind and 2 a failed one. Each step
            ' bolds its own label and makes the previous one regular. Example: step 1 with
            ' ErrorProcess gives PictureBox1 image 1, PictureBox2 image 2 and a red bold Label3.
            Select Case [step]
                Case 0
                    If hasImages Then Me.PictureBox1.Image = Me.ImageList1.Images(0)
                    Me.Label2.Font = New Font(Me.Label2.Font, FontStyle.Bold)
                    If [state] = Sys.State.ErrorProcess Then
                        If hasImages Then Me.PictureBox1.Image = Me.ImageList1.Images(2)
                        Me.Label2.ForeColor = Color.Red
                    End If

                Case 1
                    Me.Label2.Font = New Font(Me.Label2.Font, FontStyle.Regular)
                    If hasImages Then Me.PictureBox1.Image = Me.ImageList1.Images(1)

                    If hasImages Then Me.PictureBox2.Image = Me.ImageList1.Images(0)
                    Me.Label3.Font = New Font(Me.Label3.Font, FontStyle.Bold)
                    If [state] = Sys.State.ErrorProcess Then
                        If hasImages Then Me.PictureBox2.Image = Me.ImageList1.Images(2)
                        Me.Label3.ForeColor = Color.Red
                    End If

                Case 2
                    Me.Label3.Font = New Font(Me.Label3.Font, FontStyle.Regular)
                    If hasImages Then Me.PictureBox2.Image = Me.ImageList1.Images(1)

            End Select
        Catch ex As Exception
            Throw New Exception("Ошибка при установке иконок", ex)
        End Try
    End Sub
#End Region

#Region " ThreadProc Handlers "

    ''' <summary>
    ''' Прогресс
    ''' </summary>
    Private Sub ThreadProc_Changed(ByVal sender As Object, ByVal e As Sys.ThreadProcEventArgs)
        ' Refreshed on every event, so LogFileName is set before a terminal branch below clears
        ' the importer.
        If Not _importCreditor Is Nothing Then _logFileName = _importCreditor.LogReportFile
        Me.SetProgressImage(e.ProcStep, e.State)
        ' Maximum is set before Value and Position is clamped to Count, because a ProgressBar
        ' rejects a Value above Maximum. Example: Count 10 and Position 12 shows 10.
        Me.ProgressBar.Maximum = e.Count

        If e.Count < e.Position Then e.Position = e.Count

        Me.ProgressBar.Value = e.Position
        Me.LabelInfo.Text = e.Message

        ' While the import reports it cannot be cancelled, Cancel and Next stay off, which also
        ' makes Closing refuse to close.
        Me.btnCancel.Enabled = e.CanCanceled
        Me.btnNext.Enabled = e.CanCanceled

        Select Case e.State
            ' Each terminal state enables the buttons again, clears the importer and sets
            ' _canBreak before Close, so Closing neither cancels again nor blocks, and reports OK.
            Case Sys.State.CancelProcess
                _importCreditor = Nothing
                Me.btnCancel.Enabled = True
                Me.btnNext.Enabled = True
                _canBreak = True
                Me.Close()
            Case Sys.State.StartProcess

            Case Sys.State.ErrorProcess
                ' Read before _importCreditor is set to Nothing, and its message then replaces the
                ' progress text.
                _importException = _importCreditor.ThreadException
                Me.btnCancel.Enabled = True
                Me.btnNext.Enabled = True
                _importCreditor = Nothing
                Me.LabelInfo.Text = _importException.Message
                _canBreak = True
                Me.Close()
            Case Sys.State.EndProcess
                _importCreditor = Nothing
                Me.btnCancel.Enabled = True
                Me.btnNext.Enabled = True
                _canBreak = True
                Me.Close()
        End Select
    End Sub


#End Region

End Class

#End Region

End Namespace
