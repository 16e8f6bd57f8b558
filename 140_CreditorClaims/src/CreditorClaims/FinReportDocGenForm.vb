' A dialog that gathers a report date and output options and then asks a procedure document
' coordinator to build and open a financial report. The constructor creates the coordinator for
' the given process and user, then sets up the controls and the manager-signature checkbox from
' what the coordinator reports. Clicking Generate checks the date, shows the warning dialogs,
' disables the form and calls CallDocumentGeneration. That method gets a generator from the
' coordinator and listens to its init and step events, which create and advance a progress window;
' the window is closed in the Finally block. On failure or refusal, DialogResult is reset to None
' so the dialog stays open.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Reports
Imports System.Text
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Partial Class FinReportDocGenForm

#Region " Поля "

    ''' <summary>
    ''' Captured after the date text is set, so SetBakcColor can put back the box's normal color
    ''' once an invalid date is corrected.
    ''' </summary>
    Private ReadOnly _backButtonColor As Color
    ''' <summary>
    ''' Bound to the process id, the user and this form; it answers the signature and appeal checks,
    ''' creates generators and performs generation.
    ''' </summary>
    Private ReadOnly _generator As ManagerProcedureForms.ProcedureDocumentCoordinator

    ''' <summary>
    ''' Stays Nothing until a generator raises its init event, and is set back to Nothing once
    ''' generation ends.
    ''' </summary>
    Private _formProgressBar As FormProgressBar = Nothing
    ''' <summary>
    ''' The same id the coordinator receives; it is used again for the unconfirmed-transactions
    ''' prompt.
    ''' </summary>
    Private processId As Guid

#End Region

#Region " Свойства "

    Public ReadOnly Property IsAddMailOut As Boolean
        Get
            ' Guards against being read before InitializeComponent has created the checkbox.
            Return Me.cbAddToMailOut IsNot Nothing AndAlso Me.cbAddToMailOut.Checked
        End Get
    End Property

#End Region

#Region " Конструктор "

    Public Sub New(ByVal projectProPersonId As Guid, userId As Guid, Optional ByVal showManagerView As Boolean = False)
        Me.processId = projectProPersonId
        Me._generator = New ManagerProcedureForms.ProcedureDocumentCoordinator(projectProPersonId, userId, Me)
        Me.InitializeComponent()

        ' Must run after InitializeComponent, because it measures and moves the controls in the
        ' date row.
        Me.InitializeForm()
        Me.mtbReportDate.Text = Date.Now.Date.ToString("dd.MM.yyyy")
        Me._backButtonColor = mtbReportDate.BackColor
        If showManagerView Then
            Me.cbShowManagerSign.Visible = False
        End If

        ' The checkbox is on and editable only when a manager signature exists; otherwise it is
        ' forced off and locked, so generation receives False.
        If Me._generator.HasManagerSignature Then
            Me.cbShowManagerSign.Enabled = True
            Me.cbShowManagerSign.Checked = True
        Else
            Me.cbShowManagerSign.Checked = False
            Me.cbShowManagerSign.Enabled = False
        End If
    End Sub

#End Region

#Region " Обработчики событий "

#Region " Изменение масштаба "

    Private Sub InitializeForm()
        Dim dpiX As Single = 1
        Using g As Graphics = Me.CreateGraphics()
            dpiX = g.DpiX
        End Using

        ' DpiX reports the display's dots per inch, for example 96, so the row is re-centered for
        ' any such value.
        If dpiX <> 1 Then
            InitializeForm(Me.tblReportDate)
        End If
    End Sub

    Private Sub InitializeForm(ByVal panel As TableLayoutPanel)
        ' Example with zero margins: controls 20 and 30 high give a maximum of 30 and a middle of
        ' 15, so the top margins become 5 and 0; CInt rounds to even, so a maximum of 25 gives 12.
        Dim middle As Integer = GetHalfMaxHeight(panel)
        For Each c As Control In panel.Controls
            InitializeForm(CInt(middle - c.Height / 2), c)
        Next
    End Sub

    Private Function GetHalfMaxHeight(ByVal panel As TableLayoutPanel) As Integer
        ' For an empty panel, CInt(-1 / 2) rounds to 0.
        Dim maxHeight As Integer = -1
        For Each c As Control In panel.Controls
            Dim controlHeight As Integer = GetFullHeight(c)
            If maxHeight < controlHeight Then
                maxHeight = controlHeight
            End If
        Next
        Return CInt(maxHeight / 2)
    End Function

    Private Sub InitializeForm(ByVal top As Integer, ByVal ctrl As Control)
        Dim oldMargin As Padding = ctrl.Margin
        ' Only the top margin changes; the other three sides are kept.
        ctrl.Margin = New Padding(oldMargin.Left, top, oldMargin.Right, oldMargin.Bottom)
    End Sub

    Private Function GetFullHeight(ByVal ctrl As Control) As Integer
        Return ctrl.Height + ctrl.Margin.Vertical
    End Function

#End Region

    Private Sub btnGenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerate.Click
        Dim isValid As Boolean = ValidationContext.DateIsValid(Me.mtbReportDate, False)

        SetBakcColor(isValid)

        ' If parsing fails, extDate stays at MinValue and the appeal check is skipped.
        Dim extDate As Date = DateTime.MinValue
        If Date.TryParse(Me.mtbReportDate.Text, extDate) Then
            ' Only informs the user; generation still goes ahead.
            If Me._generator.HasAppealAfter(extDate) Then
                ShowFutureVerificationPeriod()
            End If
        End If

        ' AndAlso means the confirmation prompt appears only for a valid date; an invalid date or
        ' a refusal sets DialogResult to None, so the dialog does not close.
        If isValid AndAlso ReportWarningDialogs.ConfirmUnconfirmedTransactions(processId, extDate, Me) Then
            ReportWarningDialogs.ShowTransferSumsWarning(Me)

            ReportWarningDialogs.ShowInitialSaldoWarning(True, Me)

            ' Only direct children are disabled, and nested controls follow their parent; they are
            ' enabled again only if generation fails.
            Me.SetEnable(False, Me)

            CallDocumentGeneration()

            Dim _amabasecontroller As MainController = DirectCast(AMABaseController.Instance, MainController)

            _amabasecontroller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.dsReportGeneration, Nothing)
            ' The extra statistic is sent only when the report is made for a day other than today.
            If extDate.Date <> Date.Now.Date Then
                _amabasecontroller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FormManagerFinReportDocGenGenerateDocOnAnotherDate, Nothing)
            End If
        Else
            DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

    Private Sub SetEnable(ByVal enabled As Boolean, ByVal container As Control)
        For Each c As Control In container.Controls
            c.Enabled = enabled
        Next
    End Sub

    Private Sub SetBakcColor(ByVal isValid As Boolean)
        If isValid Then
            Me.mtbReportDate.BackColor = Me._backButtonColor
        Else
            Me.mtbReportDate.BackColor = ValidationContext.GetBadValueColor()
        End If
    End Sub

    Private Sub CallDocumentGeneration()
        Dim generator As DocumentGenerator = Nothing
        Try
            Dim reportDate As Date = Date.Now
            Date.TryParse(Me.mtbReportDate.Text, reportDate)
            generator = Me._generator.CreateDocumentGenerator(reportDate)

            ' Handlers are attached before generation so the init event can create the progress
            ' window.
            AddHandler generator.DocumentGeneratorInit, AddressOf GenerationInit
            AddHandler generator.DocumentGeneratorStep, AddressOf GenerationStep

            Me._generator.GenerateAndOpenDocument(generator, Me.cbSaveToFM.Checked, Me.cbAddToMailOut.Checked, Me.cbShowManagerSign.Checked)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch _Ex As Exception
            Alert.ShowErrorBox(_Ex)
            Me.SetEnable(True, Me)
            ' Re-enabling the controls and keeping the dialog open lets the user retry after the
            ' error box.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        Finally
            ' Handlers are detached and the window disposed only if the init event actually
            ' created one.
            If generator IsNot Nothing Then
                If Me._formProgressBar IsNot Nothing Then
                    RemoveHandler generator.DocumentGeneratorInit, AddressOf GenerationInit
                    RemoveHandler generator.DocumentGeneratorStep, AddressOf GenerationStep

                    Me._formProgressBar.Close()
                    Me._formProgressBar.Dispose()
                    Me._formProgressBar = Nothing
                End If
            End If
        End Try
    End Sub

    Private Sub ShowFutureVerificationPeriod()
        Dim result As StringBuilder = New StringBuilder()
        result.AppendFormat("Отчет будет сформирован на {0}. ", Me.mtbReportDate.Text)
        result.Append("Рекомендуем проверить корректность отображения данных в таблице ")
        result.Append("""Информация о жалобах на действия (бездействие) арбитражного управляющего"".")
        Alert.Info(Me, result.ToString())
    End Sub

#End Region

#Region " События генератора "

#Region " Инициализация "

    Private Sub GenerationInit(ByVal sender As Object, ByVal e As DocumentGeneratorInitEventArgs)
        ' e.Count sets the number of steps the bar expects; each step event advances it by one.
        Me._formProgressBar = New FormProgressBar(e.Count)
        Me._formProgressBar.Text = "Генерация документа"
        Me._formProgressBar.Show(Me)
        Me._formProgressBar.ProgressBar.Value = 0
    End Sub

    Private Sub GenerationStep(ByVal sender As Object, ByVal e As EventArgs)
        ' A step event that arrives without a prior init is ignored.
        If Me._formProgressBar IsNot Nothing Then
            Me._formProgressBar.MakeStep()
        End If
    End Sub

#End Region

#End Region

End Class
End Namespace
