' Dialog for entering or editing one measure record: a kind picked from a list, the measure taken,
' its result and an optional date. The constructor fills the kind list according to a procedure
' GUID and keeps the MeasureInfo to edit. On load the form copies that object into the controls.
' Validation runs on every kind or date change and enables OK only when it passes. OK writes the
' control values back into the same MeasureInfo instance, so the caller reads the edits from the
' object it passed in.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures

Namespace CreditorClaims
Public Class PropertyMeasureForm

    Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(PropertyMeasureForm))


#Region " Windows Form Designer generated code "

    Public Sub New(ByVal procedureRegionID As Guid, Optional ByVal showInfoText As Boolean = False, Optional ByVal existingMeasure As MeasureInfo = Nothing)
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        'Добавьте все инициализирующие действия после вызова InitializeComponent()
        InitializeComponent(procedureRegionID)

        ' With no existing record, a blank MeasureInfo is edited and the dialog works as an "add"
        ' form.
        If existingMeasure Is Nothing Then
            existingMeasure = New MeasureInfo
        End If

        _showInfoText = showInfoText
        _measureInfo = existingMeasure
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)

    End Sub


#End Region


    Public _measureInfo As MeasureInfo

    ''' <summary>
    ''' Both checks run before Validated is read, so each invalid control gets its own tip rather
    ''' than stopping at the first error.
    ''' </summary>
    Private Function Validate_() As Boolean
        Dim validation As New ValidationContext(Me.tipValidation)

        validation.ValidateDate(Me.mtbDateTakenMeasure, False)

        Me.pvVidMeasure.ControlValidate(validation.ValidateRequired(Me.comboBoxVidMeasure, -1, False))

        Return validation.Validated
    End Function

    Private Sub InitializeComponent(ByVal procedureTypeID As Guid)
        Select Case procedureTypeID
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                Me.comboBoxVidMeasure.Items.AddRange(_claimChoices)
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                Me.comboBoxVidMeasure.Items.AddRange(_trusteeChoices)
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)
                Me.comboBoxVidMeasure.Items.AddRange(_debtorActionChoices)
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                Me.comboBoxVidMeasure.Items.AddRange(_transactionChoices)
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor)
                Me.comboBoxVidMeasure.Items.AddRange(_refusalChoices)
            Case Else
                Dim procedureType As Guid = DBCommon.GetProcedureTypeID(procedureTypeID)
                Select Case procedureType
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                        Me.comboBoxVidMeasure.Items.AddRange(_claimChoices)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                        Me.comboBoxVidMeasure.Items.AddRange(_trusteeChoices)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                        Me.comboBoxVidMeasure.Items.AddRange(_debtorActionChoices)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                        Me.comboBoxVidMeasure.Items.AddRange(_transactionChoices)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor)
                        Me.comboBoxVidMeasure.Items.AddRange(_refusalChoices)
                End Select
        End Select
    End Sub

    Public _claimChoices As Object() = {"Требования, предъявляемые в АС, о признании недействительности сделок", _
        "Заявленные отказы от исполнения договоров и иных сделок", _
        "Выявление и истребование имущества должника, находящегося во владении у третьих лиц", _
        "Иные меры"} ' Для РИ ФО СО ВУ

    Public _debtorActionChoices As Object() = {"Совершение должником сделок с предварительного согласия ФУ или по решению АС", _
                                                    "Созыв собраний кредиторов о предварительном согласовании сделок и решений гражданина", _
                                                    "Заявления о признании недействительными сделок", "Ходатайства о принятии мер по обеспечению сохранности имущества гражданина", _
                                                    "Ходатайства о принятии мер по обеспечению требований кредиторов и интересов гражданина", _
                                                    "Ходатайства об истребовании доказательств при неисполнении должником обязанности", _
                                                    "Заявления об истребовании имущества должника из чужого незаконного владения", _
                                                    "Отказы от исполнения сделок должника", "Иные меры"} ' Для КП и КСА
    Public _transactionChoices As Object() = _
        {"Совершение должником сделок с имуществом с письменного согласия ФУ или по решению АС", _
                        "Созыв собраний кредиторов о предварительном согласовании сделок и решений гражданина", _
                        "Заявления о признании недействительными сделок", _
                        "Ходатайства о принятии мер по обеспечению сохранности имущества", _
                        "Ходатайства о принятии мер по обеспечению требований кредиторов и интересов гражданина", _
                         "Ходатайства об истребовании доказательств при неисполнении должником обязанности", _
                        "Заявления об истребовании имущества должника из чужого незаконного владения", _
                        "Отказ от исполнения сделок должника", _
                        "Иные меры"}
    Public _trusteeChoices As Object() = _
        {"Совершение должником сделок с имуществом с письменного согласия ВУ", _
                                        "Требования, предъявляемые в АС, о признании недействительности сделок", _
                                        "Ходатайства перед АС о доп. мерах по обеспечению сохранности имущества", _
                                        "Ходатайства в АС об отстранении руководителя должника от должности", _
                                        "Иные меры"} ' Для Упр. и ПБ
    Public _refusalChoices As Object() = {"Требования, предъявляемые в АС, о признании недействительности сделок", _
                                                         "Отказ от исполнения сделок должника", _
                                                         "Иные меры"} ' Для истребование



    ''' <summary>
    ''' Stored from the constructor argument.
    ''' </summary>
    Public _showInfoText As Boolean = False

    Private Sub LoadForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim measures As MeasureInfo = Me._measureInfo
        ' If the saved kind text is not one of the loaded items, the combo is left with no
        ' selection.
        Me.comboBoxVidMeasure.SelectedItem = measures.ВидМеры
        Me.txtTakenMeasure.Text = measures.ПринятаяМера
        Me.txtResult.Text = measures.Результат

        ' The date is shown as a short date in the current culture, which is the same culture Save
        ' uses to parse it back.
        If Not measures.ДатаПринятойМеры Is Nothing Then
            Me.mtbDateTakenMeasure.Text = measures.ДатаПринятойМеры.Value.Date.ToShortDateString
        Else
            Me.mtbDateTakenMeasure.Text = String.Empty
        End If
        ' OK starts out enabled or disabled from the values just loaded, so an incomplete existing
        ' record cannot be confirmed until it is corrected.
        Me.btnOK.Enabled = Me.Validate_
    End Sub

    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboBoxVidMeasure.SelectedIndexChanged, mtbDateTakenMeasure.TextChanged
        ' Only the kind and the date affect whether OK is enabled. The two text boxes are saved as
        ' they stand.
        Me.btnOK.Enabled = Me.Validate_
    End Sub
    Private Sub Save(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim measure As MeasureInfo = Me._measureInfo
        ' SelectedItem is read without a null check, which relies on OK being enabled only after
        ' the required kind check has passed.
        measure.ВидМеры = Me.comboBoxVidMeasure.SelectedItem.ToString
        measure.ПринятаяМера = Me.txtTakenMeasure.Text
        measure.Результат = Me.txtResult.Text
        Dim result As Date
        ' Text that does not parse, including an empty or half-filled mask, is saved as no date
        ' rather than rejected.
        If Not Date.TryParse(Me.mtbDateTakenMeasure.Text, result) Then
            Me._measureInfo.ДатаПринятойМеры = Nothing
        Else
            Me._measureInfo.ДатаПринятойМеры = New Nullable(Of Date)(result)
        End If
        ' This flag is cleared on every save, whatever its earlier value was.
        Me._measureInfo.ИзДелопроизводства = False
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub ExitWithoutSave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Nothing is written back on cancel, so the caller's MeasureInfo keeps its earlier values.
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
End Namespace
