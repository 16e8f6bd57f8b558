' Runs a three-step wizard that creates a new Deptor record for the manager passed to the
' constructor. Frame shows one page panel at a time, records the step in _currentStep and sets the
' titles and the Back and Next buttons. btnNext_Click moves forward: on step 1 it rejects a name
' and INN pair that already exists, and on step 2 it creates the record and closes the dialog. The
' name, full name and INN fields are validated again on every edit while step 1 is shown, and Next
' stays off until they pass. The id of the created record is left in _createdDeptorId for the
' caller.
Option Strict On

Imports OBVEVO.Data
Imports OBVEVO.Data.BO.DeptorBO
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation

Imports log4net

Namespace CreditorClaims
    Partial Public Class AddDeptorForm

        Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(AddDeptorForm))

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

            OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
        End Sub

        ''' <summary>
        ''' The count is used only on step 0, to show how many more records the host limit allows.
        ''' </summary>
        Public Sub New(ByVal managerId As Guid, ByVal deptorCount As Long)
            Me.New()
            Me._managerId = managerId
            Me._deptorCount = deptorCount
        End Sub

        'Набор Панелей на Форме (страниц)
        Protected _currentStep As Integer = 0
        ''' <summary>
        ''' Position in this list equals the step number, and the title arrays below use the same
        ''' index. It stays empty until Load fills it, so Frame must not be called before then.
        ''' </summary>
        Protected _stepPanels As ArrayList = New ArrayList

        Private Sub FormAddDeptor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            _stepPanels.Add(pnlPage1)
            _stepPanels.Add(pnlPage2)
            _stepPanels.Add(pnlPage3)
            Me.Frame(0)
        End Sub

        ''' <summary>
        ''' On the last step a close reports OK only once the record has been created, because
        ''' this runs after the Cancel button has set its own result.
        ''' </summary>
        Private Sub FormAddDeptor_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
            If Me._currentStep = _stepPanels.Count - 1 AndAlso Me._createdDeptorId <> Guid.Empty Then
                Me.DialogResult = DialogResult.OK
            End If
        End Sub

        Protected _managerId As Guid
        Protected _deptorCount As Long

        ''' <summary>
        ''' Stays Guid.Empty until Create returns, and the closing handler tests it to decide the
        ''' dialog result.
        ''' </summary>
        Public _createdDeptorId As Guid

        Protected _stepTitles() As String = New String() {("Создание нового предприятия"), ("Свойства предприятия"), ("Подтверждение создания предприятия")}
        Protected _stepSubTitles() As String = New String() {("Предупреждение о регистрационных ограничениях."), ("Укажите полное и сокращенные наименования предприятия, его ИНН."), ("Проверьте правильность наименований предприятия.")}

        ''' <summary>
        ''' Hides and disables every page, then enables only the requested one, so exactly one page
        ''' can take input. stepIndex must be 0 to 2, because larger values index past the panel and
        ''' title arrays.
        ''' </summary>
        Private Sub Frame(ByVal stepIndex As Integer)
            Dim panel As System.Windows.Forms.Panel
            For Each panel In _stepPanels
                panel.Visible = False
                panel.Enabled = False
            Next
            Dim pan As Panel = CType(_stepPanels(stepIndex), Panel)
            pan.Visible = True
            pan.Enabled = True
            lblStepDesc.Text = _stepTitles(stepIndex)
            lblStepSubDesc.Text = _stepSubTitles(stepIndex)

            _currentStep = stepIndex

            If stepIndex = 0 Then
                ' Shows the remaining allowance as the limit minus the count, for example 10 - 7 =
                ' 3; this is display only and blocks nothing.
                Me.lblLicenseInfo.Text = _
                    "Максимальное число предприятий - " & Launcher.Host.MaxDebtors & "." & vbCrLf & _
                    "В базу данных внесено предприятий - " & _deptorCount & "." & vbCrLf & _
                    "Возможно создать еще новых предприятий - " & (Launcher.Host.MaxDebtors - _deptorCount)
            End If

            ' The confirmation page shows copies taken on entry, so it always reflects the latest
            ' edits made on step 1.
            If stepIndex = 2 Then
                txtFullNameCopy.Text = txtFullName.Text
                txtNameCopy.Text = txtName.Text
                txtINNCopy.Text = txtINN.Text
            End If


            ' обеспечиваем блокировку клавиши далее до выполнения валидации на шаге ввода свойств предприятия
            If stepIndex = 1 Then
                Me.btnNext.Enabled = Me.validation()
            Else
                btnNext.Enabled = True
            End If

            btnBack.Enabled = (stepIndex > 0)
            ' On the last page Next reads as "Continue", because pressing it there creates the
            ' record instead of paging.
            btnNext.Text = CStr(IIf(stepIndex = _stepPanels.Count - 1, "&Продолжить", "&Далее >"))
        End Sub

        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
            Cursor = Cursors.WaitCursor
            ' Case 0 does nothing, so from the first page the click simply falls through to
            ' Frame(1).
            Dim newPage As Integer = _currentStep + 1

            Select Case _currentStep
                Case 0
                Case 1
                    ' Duplicate check against existing records of this manager; the name is
                    ' trimmed for the lookup and for the warning text.
                    Dim ds As OBVEVO.Data.DeptorDS = OBVEVO.Data.BO.DeptorBO.GetByNameByInnByManager(Me._managerId, txtName.Text.Trim(), Me.txtINN.Text, Nothing)
                    If ds.Deptor.Count > 0 Then
                        Alert.Warning(Me, OBVEVO.Data.BO.DeptorBO.PrepareMessage(ds, txtName.Text.Trim()) + _
                                                        vbCrLf + _
                                                        "Создать новое предприятие с указанными свойствами невозможно!")
                        Cursor = Cursors.Default
                        ' Stays on step 1 and restores the cursor itself, because the Frame call
                        ' at the end is skipped.
                        Return
                    End If
                Case 2
                    Dim ds As New OBVEVO.Data.DeptorDS
                    Dim newRow As OBVEVO.Data.DeptorDS.DeptorRow = OBVEVO.Data.BO.DeptorBO.NewDeptorRow(ds)
                    ds.Deptor.AddDeptorRow(newRow)

                    newRow.manager_id = _managerId
                    newRow.fullname = txtFullName.Text
                    newRow.name = txtName.Text
                    newRow.inn = txtINN.Text
                    ' Fields the wizard does not ask for are filled with fixed placeholder values.
                    newRow.kpp = "000000000"
                    newRow.manager_type = 1
                    newRow.manager_firstname = "Не указано"
                    newRow.manager_lastname = "Не указано"

                    ' Create returns the new id, which is kept before OK is set so the closing
                    ' handler also sees it.
                    _createdDeptorId = OBVEVO.Data.BO.DeptorBO.Create(ds, Nothing)
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                    ' Return prevents Frame(3), which would index past the three pages.
                    Return
                Case Else
            End Select

            Me.Frame(newPage)
            Cursor = Cursors.Default
        End Sub

        Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
            If _currentStep > 0 Then
                ' Frame sets Next again for the target step, re-running validation when it returns
                ' to step 1.
                btnNext.Enabled = True
                Me.Frame(_currentStep - 1)
            End If
        End Sub

#Region "Validation"

        ''' <summary>
        ''' Checks all three inputs against one context tied to tipValidation, so each failure can
        ''' show its tip. The result is true only if every check passed.
        ''' </summary>
        Private Function validation() As Boolean
            Dim context As ValidationContext = New ValidationContext(Me.tipValidation)
            context.ValidateRequired(Me.txtName, -1, False)
            context.ValidateRequired(Me.txtFullName, -1, False)
            context.ValidateRequired(Me.txtINN, -1, False)
            context.ValidateINN(Me.txtINN)

            Return context.Validated
        End Function

#End Region

        Private Sub Input_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtINN.TextChanged, txtName.TextChanged, txtFullName.TextChanged
            ' Edits only matter on step 1, where they decide whether Next is enabled.
            If Me._currentStep = 1 Then
                Me.btnNext.Enabled = Me.validation()
            End If
        End Sub
    End Class
End Namespace
