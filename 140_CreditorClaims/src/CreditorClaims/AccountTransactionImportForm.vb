' Collects the parameters for importing account transactions: a start and end date, a 1C account,
' an accounting account and an optional debtor bank account, all tied to the manager procedure id
' passed to the constructor. On load the account combos are filled for that procedure, and every
' edit of the dates or account combos reruns Validation to enable or disable the OK button.
' Callers read the choices through the read-only properties, which convert control contents on
' each read, so they should read them only once OK is enabled.
Imports OBVEVO

Namespace CreditorClaims
Partial Public Class AccountTransactionImportForm
    ''' <summary>
    ''' Procedure id from the constructor; the Load handler uses it to fill and filter the account
    ''' combos, so it must be set before the form is shown.
    ''' </summary>
    Private _manProcId As Guid

    Public Sub New(ByVal manProcId As Guid)
        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        _manProcId = manProcId
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

#Region "ComboBox-events"
    Private Sub FormAccountTransactionImport1C_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Fill AMA / Bank account
        DataUtils.FillAccountCombo(ComboBoxAccountAMA, _manProcId)
        DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(ComboBoxAccountAMA, _manProcId, GARTARO.Domain.AccountingGroupsEnum.NotDefined)

        ' Takes the first procedure row to find the debtor whose bank accounts fill
        ' ComboBoxBankAccount.
        Dim managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        DataUtils.FillDeptorAccountCombo(ComboBoxBankAccount, True, managerProcedureRow.deptor_id, Guid.Empty)

        ' Sets the initial OK state, since the form opens before any account is chosen.
        btnOk.Enabled = Validation()
    End Sub

    Private Function Validation() As Boolean
        Dim validationContext As New OBVEVO.Common.Validation.ValidationContext(tipValidation)

        validationContext.ValidateRequired(txtDateStart, -1, False)
        validationContext.ValidateRequired(txtDateEnd, -1, False)
        validationContext.ValidateDate(txtDateStart, False)
        validationContext.ValidateDate(txtDateEnd, False)
        validationContext.ValidateDateRange(txtDateStart, txtDateEnd, "Начальная дата должна быть меньше чем Конечная.", "Конечная дата должна быть больше чем Начальная.")

        Dim validate1C As Boolean
        Dim validateCount As Boolean

        ' True means no 1C account is selected, so the check fails; Not inverts it for
        ' ControlValidate.
        validate1C = ComboBoxAccount1C.SelectedIndex = -1
        If validate1C Then pvAccount1C.ValidMessage = "Выберите счет"
        pvAccount1C.ControlValidate(Not validate1C)
        validationContext.ValidateIf(ComboBoxAccount1C, validate1C, "Выберите счет")

        validateCount = ComboBoxAccountAMA.SelectedIndex = -1
        pvAccountAMA.ControlValidate(Not validateCount)
        If validateCount Then pvAccountAMA.ValidMessage = "Выберите счет"
        validationContext.ValidateIf(ComboBoxAccountAMA, validateCount, "Выберите счет")

        ' OK becomes enabled only when the date checks and both account checks pass.
        Return validationContext.Validated
    End Function

    Private Sub txtDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateStart.TextChanged, txtDateEnd.TextChanged, ComboBoxAccount1C.SelectedIndexChanged, ComboBoxAccountAMA.SelectedIndexChanged
        btnOk.Enabled = Validation()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Date.Parse throws on empty or unparsable text, so read this only after Validation passed.
    ''' </summary>
    Public ReadOnly Property DateStart() As Date
        Get
            Return Date.Parse(txtDateStart.Text)
        End Get
    End Property

    Public ReadOnly Property DateEnd() As Date
        Get
            Return Date.Parse(txtDateEnd.Text)
        End Get
    End Property

    Public ReadOnly Property Account1CId() As Long
        Get
            ' Gives the zero-based position of the selected 1C item, or -1 when none is selected,
            ' not an id stored in the item.
            Return ComboBoxAccount1C.SelectedIndex
        End Get
    End Property

    Public ReadOnly Property AccountAMAId() As Guid
        Get
            Return CType(ComboBoxAccountAMA.SelectedItem, DataUtils.NameIdComboItem).ID
        End Get
    End Property

    Public ReadOnly Property AccountBankId() As Guid
        Get
            Dim result As Guid
            ' Index 0 is treated the same as no choice, so with index 0 or -1 the result is
            ' Guid.Empty.
            If ComboBoxBankAccount.SelectedIndex > 0 Then
                result = CType(ComboBoxBankAccount.SelectedItem, DataUtils.NameIdComboItem).ID
            Else
                result = Guid.Empty
            End If

            Return result
        End Get
    End Property
#End Region
End Class
End Namespace
