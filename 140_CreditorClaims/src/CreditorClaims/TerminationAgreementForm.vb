' Lets the user edit a termination agreement held in a procedure team row. The constructor loads
' the agreement model from the row through TerminationAgreementHelper, and on load ShowForm copies
' that model into the controls. Every edit to the name or either date re-runs Validate, which
' enables OK only when all checks pass. OK copies the controls back into the model, while Cancel
' sets the model to Nothing, so a caller reading GetTerminationAgreementModel afterwards gets
' either the edited agreement or Nothing.
Option Strict On

Imports OBVEVO.Common.Validation
Imports OBVEVO.Domain.ManagerProcedureTeam
Imports OBVEVO.Data
Imports Accounts
Imports App.ContractValidation

Namespace CreditorClaims
Public Class TerminationAgreementForm
    ''' <summary>
    ''' Private, so the form can only be built through the row constructor, which still runs the
    ''' designer initialisation first.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Форма редактирования соглашения о расторжении договора
    ''' </summary>
    ''' <param name="row">Ряд из таблицы команды процедуры</param>
    ''' <param name="validateDates">временный параметр - определяет как должны проверяться даты</param>
    Public Sub New(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ByVal validateDates As Boolean)
        Me.New()
        Me.validateDate = validateDates
        Me.terminationAgreementRow = row
        Me.terminationAgreementModel = TerminationAgreementHelper.GetTerminationAgreement(row)
    End Sub

    ''' <summary>
    ''' Chooses the rule pair in Validate: procedure finish date checks when True, additional
    ''' contract date checks when False.
    ''' </summary>
    Private validateDate As Boolean = False

    Private terminationAgreementRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow

    Private terminationAgreementModel As TerminationAgreementInfo
    ''' <summary>
    ''' Получение соглашения с сотрудником
    ''' </summary>
    Public ReadOnly Property GetTerminationAgreementModel() As TerminationAgreementInfo
        Get
            Return Me.terminationAgreementModel
        End Get
    End Property

    ''' <summary>
    ''' Creates a model if there is none, for example after Cancel has cleared it or the helper
    ''' returned Nothing, then overwrites every field from the controls.
    ''' </summary>
    Private Sub FillModel()
        'инициализация модели соглашения
        If GetTerminationAgreementModel Is Nothing Then
            Me.terminationAgreementModel = New TerminationAgreementInfo
        End If
        GetTerminationAgreementModel.Name = Me.tbName.Text 'наименование соглашения
        GetTerminationAgreementModel.Number = Me.tbNumber.Text 'номер соглашения
        'дата соглашения
        If Me.mtbAgreementDate.MaskCompleted Then
            GetTerminationAgreementModel.AgreementDate = CDate(Me.mtbAgreementDate.Text)
        Else
            GetTerminationAgreementModel.AgreementDate = Nothing
        End If
        'дата вступления в силу соглашения
        If Me.mtbEffectiveDate.MaskCompleted Then
            GetTerminationAgreementModel.EffectiveDate = CDate(Me.mtbEffectiveDate.Text)
        Else
            GetTerminationAgreementModel.EffectiveDate = Nothing
        End If
        GetTerminationAgreementModel.Notes = Me.tbNotes.Text 'примечание
    End Sub

    ''' <summary>
    ''' Empty strings and missing dates are skipped, so those controls keep their designer values.
    ''' </summary>
    Private Sub ShowForm()
        'отображаем данные по договору с привлеченным специалистом
        If GetTerminationAgreementModel IsNot Nothing Then
            If Not String.IsNullOrEmpty(GetTerminationAgreementModel.Name) Then
                Me.tbName.Text = GetTerminationAgreementModel.Name
            End If
            If Not String.IsNullOrEmpty(GetTerminationAgreementModel.Number) Then
                Me.tbNumber.Text = GetTerminationAgreementModel.Number
            End If
            If GetTerminationAgreementModel.AgreementDate.HasValue Then
                Me.mtbAgreementDate.Text = CStr(GetTerminationAgreementModel.AgreementDate.Value)
            End If
            If GetTerminationAgreementModel.EffectiveDate.HasValue Then
                Me.mtbEffectiveDate.Text = CStr(GetTerminationAgreementModel.EffectiveDate.Value)
            End If
            If Not String.IsNullOrEmpty(GetTerminationAgreementModel.Notes) Then
                Me.tbNotes.Text = GetTerminationAgreementModel.Notes
            End If
        End If
    End Sub
    ''' <summary>
    ''' Валидация
    ''' </summary>
    Private Function Validate() As Boolean
        ' All checks report into one context, and Validated stays True only if none of them fails.
        Dim validateContext As New ValidationContext(Me.ttValidation)
        validateContext.ValidateRequired(Me.tbName, -1, False)
        validateContext.ValidateDate(Me.mtbAgreementDate, True)
        validateContext.ValidateDate(Me.mtbEffectiveDate, True)
        ' Both dates go through the same rule, chosen once by the constructor flag.
        If Me.validateDate Then
            ContractDateValidator.ValidateProcedureFinishDate(Me.terminationAgreementRow, Me.mtbAgreementDate, validateContext)
            ContractDateValidator.ValidateProcedureFinishDate(Me.terminationAgreementRow, Me.mtbEffectiveDate, validateContext)
        Else
            ContractDateValidator.ValidateAdditionalContractDate(Me.terminationAgreementRow, Me.mtbAgreementDate, validateContext)
            ContractDateValidator.ValidateAdditionalContractDate(Me.terminationAgreementRow, Me.mtbEffectiveDate, validateContext)
        End If

        ' Because every text change calls this, OK stays disabled whenever the current input fails
        ' a check.
        Me.btnOk.Enabled = validateContext.Validated
        Return validateContext.Validated
    End Function

    Private Sub TerminationAgreementForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ShowForm()
        ' Runs after ShowForm, so the OK button's initial state reflects the loaded data.
        Me.Validate()

        Me.tbName.Select()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Validation is not repeated here; it relies on OK being disabled while the input is
        ' invalid.
        Me.FillModel()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clearing the model is how a cancel reaches the caller through
        ' GetTerminationAgreementModel.
        Me.terminationAgreementModel = Nothing
    End Sub


    Private Sub tbName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbName.TextChanged
        Me.Validate()
    End Sub

    ''' <summary>
    ''' One handler serves both date boxes, so each keystroke in either date re-runs validation.
    ''' </summary>
    Private Sub mtbcontractDate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtbEffectiveDate.TextChanged, mtbAgreementDate.TextChanged
        Me.Validate()
    End Sub
End Class
End Namespace
