Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.WebForms
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class BudgetSettingsForm
    Implements OBVEVO.UIBase.IView

    'item_guid - GUID элемента вида справочника статей бюджетов (бюджетная статья)
    Private m_ItemGuid As Guid
    'item_type_guid - GUID вида справочника статей бюджетов (справочник бюджетных статей)
    Private m_ItemTypeGuid As Guid
    'Флаг создания
    Private m_IsCreate As Boolean = False
    'Флаг - просмотр или редактирование
    Private m_IsInfo As Boolean
    'Ссылка на данные вида бюджетной статьи
    Private m_BudgetItemTypeDS As BudgetItemTypeDS
    'Ссылка на идентификатор категории бюджета
    Private m_CategoryID As Guid
    'Ссылка на процедуру (procedure_id)
    Private m_ProcedureID As Guid
    'Ссылки на идентификаторы категорий бюджета вида статей (строк)
    Private m_BindingCategory As New List(Of Guid)

    ''' <summary>
    ''' Both are replaced with fresh instances on every Load, so values assigned earlier through the
    ''' properties do not survive.
    ''' </summary>
    Private m_controller As BudgetSettingsController
    Private m_state As BudgetExpenseState

    Public Property Controller() As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return m_controller
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IController)
            m_controller = CType(Value, BudgetSettingsController)
        End Set
    End Property

    Public Property State() As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return m_state
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IState)
            m_state = CType(Value, BudgetExpenseState)
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'Данный вызов является обязательным для конструктора форм Windows Forms
        InitializeComponent()

        'Добавьте любую инициализацию после вызова InitializeComponent()

        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' specificationId is used twice: it becomes the BudgetSettings parent item and m_CategoryID,
    ''' which later scopes GetSettings, CreateByID and the binding save. id must be "I" or "E" for
    ''' the combo box to be preselected on load.
    ''' </summary>
    Public Sub New(ByVal categoryID As Guid, _
                   ByVal bindingID As Guid, _
                   ByVal isCreate As Boolean, _
                   ByVal procedureID As Guid, _
                   ByVal isInfo As Boolean, _
                   ByVal specificationId As Guid, _
                   ByVal id As String)
        Me.New()
        m_IsCreate = isCreate
        m_ItemGuid = categoryID
        m_ProcedureID = procedureID
        m_IsInfo = isInfo
        BudgetSettings.ItemTypeId = bindingID
        BudgetSettings.ParentItemId = specificationId
        m_CategoryID = specificationId
        BudgetSettings.AccountCategory = id

    End Sub

    Private Sub FormBudgetSettings_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_controller = New BudgetSettingsController(Me)
        m_state = New BudgetExpenseState(Me)

        Dim dsBudgetItem As BudgetItemDS
        ' When m_IsCreate is True, the existing item is loaded directly and the type's name box is
        ' locked; BudgetItem(0) is read without a count check. Otherwise CreateForm decides
        ' between an empty new row and a guarded load.
        If m_IsCreate Then
            dsBudgetItem = BudgetItemBO.GetById(m_ItemGuid)
            m_BudgetItemTypeDS = BudgetItemTypeBO.GetById(dsBudgetItem.BudgetItem(0).itemtype_id)
            FillForm(dsBudgetItem)
        Else
            CreateForm()
        End If

        ' The title is switched to the new-article text only when m_IsInfo is True; the designer
        ' title is kept otherwise.
        Text = IIf(m_IsInfo, "Новая статья бюджета", Text).ToString
        BudgetSettings.ReloadSettings()

        ' Setting SelectedIndex here raises SelectedIndexChanged, which writes AccountCategory
        ' back and revalidates. Any other category value leaves the combo box unselected, so
        ' validation fails and OK stays disabled.
        Select Case BudgetSettings.AccountCategory
            Case "I"
                cbExpenseType.SelectedIndex = 0
                lblType.Text = "Виды доходов, входящие в статью"
            Case "E"
                cbExpenseType.SelectedIndex = 1
                lblType.Text = "Виды расходов, входящие в статью"
        End Select
        ' The income or expense choice can be changed only in the m_IsInfo (new type) mode,
        ' because an existing type's category already determines its saved settings.
        cbExpenseType.Enabled = m_IsInfo
        txtName.Enabled = Not m_IsCreate

        If Not m_IsCreate Then
            btnOK.Enabled = Validate()
        End If

    End Sub

    ''' <summary>
    ''' In the m_IsInfo mode, exactly one empty row is added, because SaveSettings always writes to
    ''' row 0. In the other mode, a missing item leaves m_BudgetItemTypeDS unset and the form blank.
    ''' </summary>
    Private Sub CreateForm()
        If m_IsInfo Then
            m_BudgetItemTypeDS = New BudgetItemTypeDS
            Dim drItemType As BudgetItemTypeDS.BudgetItemTypeRow = BudgetItemTypeBO.NewBudgetItemTypeRow(m_BudgetItemTypeDS)
            m_BudgetItemTypeDS.BudgetItemType.AddBudgetItemTypeRow(drItemType)
        Else
            Dim ds As BudgetItemDS = BudgetItemBO.GetById(m_ItemGuid)
            If ds.BudgetItem.Count > 0 Then
                m_BudgetItemTypeDS = BudgetItemTypeBO.GetById(ds.BudgetItem(0).itemtype_id)
                FillForm(ds)
            End If
        End If
    End Sub

    Private Sub FillForm(ByVal budgetItem As BudgetItemDS)
        If m_BudgetItemTypeDS.BudgetItemType.Count > 0 Then
            txtName.Text = DBCommon.StringDBValue(m_BudgetItemTypeDS.BudgetItemType(0), "name", DBCommon.DBTypeEnum.String)
            txtDescription.Text = budgetItem.BudgetItem(0).description
        End If
        ' m_BindingCategory records the categories that were bound at load time, so that
        ' SaveBinding can pass the old state alongside the new one. Without FillForm it stays
        ' empty.
        m_ItemTypeGuid = budgetItem.BudgetItem(0).itemtype_id
        Dim dsBudgetSettings As BudgetSettingsDS = BudgetSettingsBO.GetSettings(m_ItemTypeGuid, _
                                                                                m_CategoryID, _
                                                                                BudgetSettings.AccountCategory, _
                                                                                False)
        For Each dr As BudgetSettingsDS.BudgetSettingsRow In dsBudgetSettings.BudgetSettings
            If dr.isBinding Then
                m_BindingCategory.Add(dr.category_id)
            End If
        Next
    End Sub

    Private Sub txtTitle_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        btnOK.Enabled = Validate()
    End Sub

    Private Sub cbExpenseType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbExpenseType.SelectedIndexChanged
        Select Case cbExpenseType.SelectedIndex
            Case 0
                BudgetSettings.AccountCategory = "I"
                lblType.Text = "Виды доходов, входящие в статью"
            Case 1
                BudgetSettings.AccountCategory = "E"
                lblType.Text = "Виды расходов, входящие в статью"
        End Select
        btnOK.Enabled = Validate()
    End Sub

    ''' <summary>
    ''' Both required checks run even when the first one fails, so tipValidation can mark every
    ''' empty control at once. The result is True only when the name and the combo box selection are
    ''' both present.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim context As New ValidationContext(Me.tipValidation)
        context.ValidateRequired(txtName, -1, False)
        context.ValidateRequired(cbExpenseType, -1, False)
        Validate = context.Validated
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        SaveSettings()
    End Sub

    Private Sub SaveSettings()
        Try
            ' Row 0 is filled in the same way for a new or an existing type. For example,
            ' m_IsCreate False with index 1 gives custom True and expense_type Outcome.
            With m_BudgetItemTypeDS.BudgetItemType(0)
                .custom = Not m_IsCreate
                .expense_type = CInt(IIf(cbExpenseType.SelectedIndex = 0, DBCommon.BudgetItemExpense.Income, DBCommon.BudgetItemExpense.Outcome))
                .procedure_id = m_ProcedureID
                .name = txtName.Text.Trim
            End With
            ' For a new type, Create must run first because CreateByID needs the returned type
            ' GUID. This also sets m_ItemTypeGuid, which SaveBinding then uses.
            If m_IsInfo Then
                'Создаем новый вид бюджетной статьи
                m_ItemTypeGuid = BudgetItemTypeBO.Create(m_BudgetItemTypeDS)
                BudgetItemBO.CreateByID(m_CategoryID, m_ItemTypeGuid, txtDescription.Text.Trim)
            Else
                'Изменяем вид бюджетной статьи 
                BudgetItemTypeBO.Update(m_BudgetItemTypeDS)
                Dim dsBudgetItem As BudgetItemDS = BudgetItemBO.GetById(m_ItemGuid)
                'Изменяем примечания для статьи
                dsBudgetItem.BudgetItem(0).description = txtDescription.Text.Trim
                BudgetItemBO.Update(dsBudgetItem)
            End If
            SaveBinding()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' Resetting DialogResult to None keeps the dialog open after an error, so the user can
            ' correct the input and retry.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End Try
    End Sub

    ' списки статей для сохранения
    ''' <summary>
    ''' Сохраняет привязки
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveBinding()
        Dim new_category As New List(Of Guid)
        ' The bindings are read from the control's current data, not from the form's own fields.
        ' For example, if {A,B} were bound at load and {B,C} are checked now, new_category is
        ' {B,C} and m_BindingCategory is {A,B}.
        For Each dr As BudgetSettingsDS.BudgetSettingsRow In Me.BudgetSettings.BudgetData.BudgetSettings
            If dr.isBinding Then
                new_category.Add(dr.category_id)
            End If
        Next
        BudgetSettingsBO.InsertWithDeleteDuplicateSettings(m_ItemTypeGuid, new_category, m_BindingCategory, m_CategoryID, True)
    End Sub

End Class
End Namespace
