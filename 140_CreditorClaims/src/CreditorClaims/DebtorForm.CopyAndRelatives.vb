' Makes the debtor form act as the IExternalDebtor host: the external caller passes JSON into the
' public methods, each opens a modal editor (dependent, address, spouse, heir) and gets JSON back,
' or Nothing or its own input when the user cancels. Link-click handlers build clipboard text from
' the form's fields. The Build…Text helpers each return one section or an empty string,
' AppendClause joins clauses inside a section, and ShowCopyTip reports the outcome. The documents
' tab and the passport-copy link each build a fresh DebtorDocScanController from _caseId and
' _debtorId and decide what to show from the documents it loads.
#Region " Imports "

Imports System.Drawing.Color
Imports System.Text
Imports Newtonsoft
Imports GARTARO.Debtor.Main
Imports Interop.Datamart
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors

#End Region

Namespace CreditorClaims
Partial Public Class DebtorForm
    Inherits Form
    Implements IExternalDebtor

#Region "Интерфейс IExternalDebtor"


#Region "Иждивенцы"

    ''' <summary>
    ''' Null or empty JSON means a new dependent: dependentData stays Nothing and is mapped as such
    ''' into the editor. The return value lets the caller tell a cancel (Nothing) from a save (the
    ''' serialized dependent).
    ''' </summary>
    Public Function OpenDependentProps(dependentPropsJson As String) As String Implements IExternalDebtor.OpenDependentProps
        Dim dependentData As OBVEVO.Domain.DebtorFamily.Dependent.Dependent = Nothing

        'регразбор иждивенца из Json в Domian
        Try
            If (Not String.IsNullOrEmpty(dependentPropsJson)) Then
                ' Any deserialization failure is logged and shown to the user, and the method
                ' returns Nothing, the same result as a cancel.
                dependentData = Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.DebtorFamily.Dependent.Dependent)(dependentPropsJson)
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при десериализации данных иждивенца.", ex)
            OBVEVO.Common.Alert.Error("Произошла ошибка при десериализации данных иждивенца.", ex)
            Return Nothing
        End Try

        Dim isNewItem As Boolean = (dependentData Is Nothing)

        Dim isSaveClicked = False
        Dim dependentController = DebtorFamilyFactory.GetRelativePropsController(New RelativePropsBridge(Me))
        Dim dependentAdapter = DebtorFamilyFactory.GetDependentAdapter()

        ' The callback sets isSaveClicked whenever the controller invokes it and ignores its
        ' argument. That flag, not dependentModel, decides below whether anything is returned.
        Dim dependentModel = dependentController.EditRelativePerson(PathHelper.FormsPath, dependentAdapter.MapToRelativePerson(dependentData, Nothing), Sub(isClosed)
                                                                                                                                                          isSaveClicked = True
                                                                                                                                                      End Sub)

        If Not isSaveClicked Then
            Return Nothing
        End If

        'маппим в Domain обратно
        dependentData = dependentAdapter.MapFromRelativePerson(dependentModel, dependentData)

        'сериализуем в Json
        Return Json.JsonConvert.SerializeObject(dependentData)
    End Function

#End Region

#Region "Адрес — Открыть форму ввода Адреса"

    ''' <summary>
    ''' Returns the edited address as JSON only when the dialog ends with OK. Any other result falls
    ''' through the Using block and returns Nothing.
    ''' </summary>
    Public Function OpenAddressForm(jsonAddress As String) As String Implements IExternalDebtor.OpenAddressForm

        Dim addl = Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.Address.Address)(jsonAddress)
        Using f = New OBVEVO.WebForms.AddressForm.FormAddress(addl, Nothing)

        Dim dr = f.ShowDialog(Me)

        If dr = DialogResult.OK Then
            Dim addrl = f.Address
            Return Json.JsonConvert.SerializeObject(addrl)
        End If
        End Using

        Return Nothing
    End Function

#End Region

#Region "Доходы"

    ''' <summary>
    ''' Reads from the JSON of the first Deptor row, deserialized again on each call. Any exception,
    ''' including a missing row, is rethrown as BOException with the original as inner exception.
    ''' </summary>
    Public Function GetPhysicIncome(incomeIndex As Integer) As PhysicIncomes
        Try
            Dim dbModel = Json.JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(_debtorDataSet.Deptor(0).json)

            ' An index past the end returns Nothing rather than throwing. With 3 incomes the last
            ' valid index is 2, so index 3 gives 3 > 2 and returns Nothing.
            If incomeIndex > dbModel.incomes.Count - 1 Then
                Return Nothing
            End If

            Return dbModel.incomes(incomeIndex)
        Catch ex As Exception
            Throw New OBVEVO.Data.BOException("Ошибка при получении доходов должника", ex)
        End Try
    End Function

#End Region

#Region "Кнопки"

    ''' <summary>
    ''' Lets the external caller enable or disable OK. This sits next to UpdateOkButtonState, which
    ''' sets the same button from ValidateForm.
    ''' </summary>
    Public Sub UpdateBtnOk(bSet As Boolean) Implements IExternalDebtor.UpdateBtnOk
        btnOk.Enabled = bSet
    End Sub

#End Region

#End Region

#Region "События"

    ''' <summary>
    ''' Keeps the two radio buttons opposite. BuildStatusText reads only rbIsPensioner, so this sync
    ''' decides the copied status.
    ''' </summary>
    Private Sub SyncPensionerStatus(sender As Object, e As EventArgs) Handles rbIsEmployable.CheckedChanged
        rbIsPensioner.Checked = Not rbIsEmployable.Checked
    End Sub

    ''' <summary>
    ''' Re-runs ValidateForm on every text change of the region combo, so OK follows what the user
    ''' types as well as what they select.
    ''' </summary>
    Private Sub UpdateOkButtonState(sender As Object, e As EventArgs) Handles cmbRegion.TextChanged
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub UpdateSpousesButtonColor(sender As Object, e As EventArgs) Handles btnPackageSpousesWards.EnabledChanged
        ' Red while the button is enabled and grey when it is disabled, so the colour follows
        ' Enabled wherever it is changed.
        If btnPackageSpousesWards.Enabled = True Then
            btnPackageSpousesWards.BackColor = FromArgb(217, 69, 74) 'красный
        Else
            btnPackageSpousesWards.BackColor = FromArgb(204, 204, 204)
        End If
    End Sub

    Private Sub UpdateRegionComboStyle(sender As Object, e As EventArgs) Handles cmbRegion.SelectedIndexChanged
        ' With an item selected the combo becomes DropDownList, which allows no free typing. With
        ' no selection (-1) it returns to DropDown so text can be entered again.
        If cmbRegion.SelectedIndex <> -1 Then
            cmbRegion.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            cmbRegion.DropDownStyle = ComboBoxStyle.DropDown
        End If
    End Sub

    Private Sub UpdateRegion2ComboStyle(sender As Object, e As EventArgs) Handles cmbRegion2.SelectedIndexChanged
        If cmbRegion2.SelectedIndex <> -1 Then
            cmbRegion2.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            cmbRegion2.DropDownStyle = ComboBoxStyle.DropDown
        End If
    End Sub

    'Каталог ссылок "Все данные"
    'По клику на ссылку данные из формы копируются в буфер обмена
    Private Sub CopyPassportData(sender As Object, e As EventArgs) Handles linkCopyPassport.LinkClicked
        Dim data As String = String.Empty

        ' BuildPassportText calls Passport.ToString, so it runs only when a passport is set.
        ' Otherwise data stays empty and the prompt tooltip is shown.
        If lnkPassport.Passport IsNot Nothing Then data = Me.BuildPassportText()

        If Not String.IsNullOrEmpty(data) Then
            Clipboard.SetText(data)
            tipCopyData.Hide(Me)
            ShowCopyTip("Паспортные данные скопированы в буфер обмена.", linkCopyPassport)
        Else
            ShowCopyTip("Укажите паспортные данные для копирования в буфер обмена.", linkCopyPassport)
        End If
    End Sub

    Private Sub CopyPhysicalData(sender As Object, e As EventArgs) Handles lnkPhysical.LinkClicked
        ' Whitespace-only text counts as nothing to copy, so the prompt tooltip appears instead of
        ' clearing the clipboard.
        Dim data = BuildPhysicalText()
        If Not String.IsNullOrWhiteSpace(data) Then
            Clipboard.SetText(data)
            ShowCopyTip("Данные о гражданине скопированы в буфер обмена.", lnkPhysical)
        Else
            ShowCopyTip("Укажите данные гражданина для копирования в буфер обмена.", lnkPhysical)
        End If
    End Sub

    Private Sub CopyStatusData(sender As Object, e As EventArgs) Handles lnkStatus.LinkClicked
        ' BuildStatusText always returns at least its prefix, so in practice this link always
        ' copies.
        Dim data As String = BuildStatusText()
        If Not String.IsNullOrWhiteSpace(data) Then
            Clipboard.SetText(data)
            ShowCopyTip("Данные о статусе гражданина скопированы в буфер обмена.", lnkStatus)
        Else
            ShowCopyTip("Укажите статус гражданина для копирования в буфер обмена.", lnkStatus)
        End If
    End Sub

    Private Sub CopyDeathData(sender As Object, e As EventArgs) Handles lnkDeath.LinkClicked
        Dim data As String = BuildDeathText()
        If Not String.IsNullOrWhiteSpace(data) Then
            Clipboard.SetText(data)
            ShowCopyTip("Данные о смерти гражданина скопированы в буфер обмена.", lnkDeath)
        Else
            ShowCopyTip("Укажите данные о смерти гражданина для копирования в буфер обмена.", lnkDeath)
        End If
    End Sub

    ''' <summary>
    ''' Joins up to three sections with a blank line between them: citizen, passport, then either
    ''' death or status data.
    ''' </summary>
    Private Sub CopyAllPhysicalData(sender As Object, e As EventArgs) Handles lnkAll.LinkClicked
        Dim citizenInfo = BuildPhysicalText()
        Dim passportInfo As String = String.Empty
        If lnkPassport.Passport IsNot Nothing Then passportInfo = BuildPassportText()

        Dim paymentInfo As String

        ' For the deceased-debtor procedure the third section is the death data; for every other
        ' procedure it is the status line. Because the status line is never empty, the prompt
        ' branch below can only be reached in the deceased case.
        If _managerProcedureId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DeceasedDebtor) Then
            paymentInfo = BuildDeathText()
        Else
            paymentInfo = BuildStatusText()
        End If

        Dim textSb As New StringBuilder

        If Not String.IsNullOrWhiteSpace(citizenInfo) Then
            textSb.AppendLine(citizenInfo)
            textSb.AppendLine()
        End If

        If Not String.IsNullOrWhiteSpace(passportInfo) Then
            textSb.AppendLine(passportInfo)
            textSb.AppendLine()
        End If

        If Not String.IsNullOrWhiteSpace(paymentInfo) Then
            textSb.AppendLine(paymentInfo)
        End If

        If textSb.Length <> 0 Then
            ' TrimEnd drops the line breaks left after the last section that was appended. For
            ' example, with only citizen data, the blank line that follows it is removed.
            Clipboard.SetText(textSb.ToString.TrimEnd)
            ShowCopyTip("Все данные гражданина были скопированы в буфер обмена", lnkAll)
        Else
            ShowCopyTip("Укажите какие нибудь данные для копирования в буфер обмена", lnkAll)
        End If

    End Sub

    Private Function BuildPassportText() As String
        Dim passportInfo As String = lnkPassport.Passport.ToString()
        ' Removes carriage returns but keeps line feeds, so multi-line passport text keeps its
        ' line breaks as bare line feeds.
        passportInfo = passportInfo.Replace(vbCr, "")
        If Not String.IsNullOrEmpty(passportInfo) Then
            passportInfo = $"Паспортные данные: {passportInfo}"
        End If

        Return passportInfo
    End Function

    ''' <summary>
    ''' Builds "Должник: " + last, first and middle name + comma-separated tagged fields. The last
    ''' name carries its own trailing space and the middle name its own leading space, so "L", "F",
    ''' "M" give "L F M".
    ''' </summary>
    Private Function BuildPhysicalText() As String
        Dim townSb As New StringBuilder

        If Not String.IsNullOrWhiteSpace(tbPhysicalLastName.Text) Then
            townSb.Append($"{tbPhysicalLastName.Text} ")
        End If

        If Not String.IsNullOrWhiteSpace(tbPhysicalFirstName.Text) Then
            townSb.Append($"{tbPhysicalFirstName.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(tbPhysicalMiddlename.Text) Then
            townSb.Append($" {tbPhysicalMiddlename.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(tbPhysicalINN.Text) Then
            townSb.Append($", ИНН {tbPhysicalINN.Text}")
        End If

        ' Spaces and dashes are stripped only for the emptiness test, so a mask holding nothing
        ' but its separators counts as empty. The appended value is the unmodified mask text.
        If Not String.IsNullOrWhiteSpace(mtbPhysicalSNILS.Text.Replace(" ", "").Replace("-", "").Trim) Then
            townSb.Append($", СНИЛС {mtbPhysicalSNILS.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(tbPhysicalOGRN.Text) Then
            townSb.Append($", ОГРНИП {tbPhysicalOGRN.Text}")
        End If

        ' Same test for the birth date mask, this time ignoring spaces and dots.
        If Not String.IsNullOrWhiteSpace(mtbPhysicalDateBirth.Text.Replace(" ", "").Replace(".", "").Trim) Then
            townSb.Append($", дата рождения {mtbPhysicalDateBirth.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(tbPhysicalPlaceBirth.Text) Then
            townSb.Append($", место рождения {tbPhysicalPlaceBirth.Text}")
        End If

        Dim result As String = townSb.ToString()

        If Not String.IsNullOrEmpty(result) Then
            result = $"Должник: {result}"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Never returns an empty string: if rbIsPensioner is unchecked the citizen is reported as
    ''' able-bodied.
    ''' </summary>
    Private Function BuildStatusText() As String
        Dim sb As New StringBuilder("Статус гражданина: ")

        If rbIsPensioner.Checked Then
            sb.Append("Пенсионер")
        Else
            sb.Append("Трудоспособный")
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Each certificate part appends ", " only when a later part is present, so no trailing comma
    ''' appears. Series "S" plus issue date "D" with no death date gives "Свидетельство о смерти:
    ''' серия S, дата выдачи D".
    ''' </summary>
    Private Function BuildDeathText() As String
        Dim sb As New StringBuilder()

        If Not String.IsNullOrWhiteSpace(mtbDeathDate.Text.Trim.Replace(" ", "").Replace(".", "")) Then
            sb.Append($"Дата смерти {mtbDeathDate.Text}")
        End If

        ' The issue date is tested with spaces and dots removed, so an untouched mask does not
        ' count as data. The appended value is the raw mask text.
        Dim dateMaskText = mtbDeceasedInfoGivenDate.Text.Trim.Replace(" ", "").Replace(".", "")
        If Not String.IsNullOrWhiteSpace(txtDeceasedInfoSeries.Text) OrElse
            Not String.IsNullOrWhiteSpace(txtDeceasedInfoNumber.Text) OrElse
            Not String.IsNullOrWhiteSpace(dateMaskText) Then
            ' The certificate clause starts lower-case after a comma when a death date came first,
            ' and capitalised when it opens the text.
            If sb.Length > 0 Then
                sb.Append(", свидетельство о смерти: ")
            Else
                sb.Append("Свидетельство о смерти: ")
            End If

            If Not String.IsNullOrWhiteSpace(txtDeceasedInfoSeries.Text) Then
                sb.Append($"серия {txtDeceasedInfoSeries.Text}")

                If Not String.IsNullOrWhiteSpace(txtDeceasedInfoNumber.Text) OrElse
                Not String.IsNullOrWhiteSpace(dateMaskText) Then
                    sb.Append(", ")
                End If
            End If
            If Not String.IsNullOrWhiteSpace(txtDeceasedInfoNumber.Text) Then
                sb.Append($"номер {txtDeceasedInfoNumber.Text}")

                If Not String.IsNullOrWhiteSpace(dateMaskText) Then
                    sb.Append(", ")
                End If
            End If
            If Not String.IsNullOrWhiteSpace(dateMaskText) Then
                sb.Append($"дата выдачи {mtbDeceasedInfoGivenDate.Text}")
            End If
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Same joining scheme as the physical-person copy, with five sections in a fixed order. Only
    ''' the last section is not followed by a blank line, and TrimEnd removes any trailing break.
    ''' </summary>
    Private Sub CopyAllLegalData(sender As Object, e As EventArgs) Handles lnkCopyAll.LinkClicked
        'Данные о должнике:
        Dim debtorInfo = BuildLegalText()

        'Сведения о руководителе предприятия:
        Dim managerInfo = BuildManagerText()

        'Сведения о виде деятельности и статусе должника:
        Dim activityInfo = BuildOkvedText()

        'Сведения об ИФНС:
        Dim ifnsInfo = BuildIfnsText()

        'Сведения о свидетельстве об исключении из ЕГРЮЛ:
        Dim egrulInfo = BuildEgrulText()

        Dim textSb As New StringBuilder

        If Not String.IsNullOrWhiteSpace(debtorInfo) Then
            textSb.AppendLine(debtorInfo)
            textSb.AppendLine()
        End If

        If Not String.IsNullOrWhiteSpace(managerInfo) Then
            textSb.AppendLine(managerInfo)
            textSb.AppendLine()
        End If

        If Not String.IsNullOrWhiteSpace(activityInfo) Then
            textSb.AppendLine(activityInfo)
            textSb.AppendLine()
        End If

        If Not String.IsNullOrWhiteSpace(ifnsInfo) Then
            textSb.AppendLine(ifnsInfo)
            textSb.AppendLine()
        End If

        If Not String.IsNullOrWhiteSpace(egrulInfo) Then
            textSb.AppendLine(egrulInfo)
        End If

        If textSb.Length > 0 Then
            Clipboard.SetText(textSb.ToString.TrimEnd)
            ShowCopyTip("Все данные юридического лица были скопированы в буфер обмена", lnkCopyAll)
        Else
            ShowCopyTip("Укажите какие нибудь данные для копирования в буфер обмена", lnkCopyAll)
        End If

    End Sub

    Private Function BuildLegalText() As String
        Dim builder As New StringBuilder

        ' The full name is appended raw and never capitalised. Every later field goes through
        ' AppendClause, which capitalises only when the builder is still empty.
        If Not String.IsNullOrWhiteSpace(txtFullName.Text) Then
            builder.Append(txtFullName.Text)
        End If

        If Not String.IsNullOrWhiteSpace(txtName.Text) Then
            AppendClause(builder, txtName.Text)
        End If

        If Not String.IsNullOrWhiteSpace(txtINN.Text) Then
            AppendClause(builder, $"ИНН {txtINN.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(txtKPP.Text) Then
            AppendClause(builder, $"КПП {txtKPP.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(txtOgrn.Text) Then
            AppendClause(builder, $"ОГРН {txtOgrn.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(txtOkpo.Text) Then
            AppendClause(builder, $"ОКПО {txtOkpo.Text}")
        End If

        ' FSS and PFR numbers are tested with IsNullOrEmpty, while the fields above use
        ' IsNullOrWhiteSpace.
        If Not String.IsNullOrEmpty(txtRegFSS.Text) Then
            AppendClause(builder, $"р.н. ФСС {txtRegFSS.Text}")
        End If

        If Not String.IsNullOrEmpty(txtRegPFR.Text) Then
            AppendClause(builder, $"р.н. ПФР {txtRegPFR.Text}")
        End If

        Dim res As String = builder.ToString()

        If Not String.IsNullOrEmpty(res) Then
            res = $"Должник: {res}"
        End If

        Return res
    End Function

    Private Function BuildManagerText() As String
        Dim builder As New StringBuilder

        ' For the individual type the three manager name fields are combined by
        ' StringUtils.FullName. Otherwise only txtManagerFirstName is used, as a single name
        ' field.
        If rbTypeFizlico.Checked Then
            Dim managerName = OBVEVO.Common.StringUtils.FullName(txtManagerFirstName.Text, txtManagerMiddleName.Text, txtManagerLastName.Text)
            If Not String.IsNullOrWhiteSpace(managerName) Then
                builder.Append($"Руководитель предприятия: {managerName}")
            End If
        ElseIf Not String.IsNullOrWhiteSpace(txtManagerFirstName.Text) Then
            builder.Append($"Руководитель предприятия: {txtManagerFirstName.Text}")
        End If

        ' Needs both a selection and a non-blank SelectedValue. If no manager name was added, the
        ' clause opens the text and AppendClause capitalises it to "Форма допуска: …".
        If cbSecurityLevels.SelectedIndex <> -1 AndAlso
                Not String.IsNullOrWhiteSpace(CStr(cbSecurityLevels.SelectedValue)) Then

            AppendClause(builder, $"форма допуска: {cbSecurityLevels.SelectedValue}")
        End If

        Return builder.ToString()
    End Function

    Private Function BuildIfnsText() As String
        Dim builder As New StringBuilder

        ' Copies the text box inside the IFNS link control as is, with no prefix.
        If Not String.IsNullOrWhiteSpace(linkIFNS.txtText.Text) Then
            builder.Append(linkIFNS.txtText.Text)
        End If

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' The whole section is prefixed "ОКВЭД: ". With txtOkved empty and an activity "a", the first
    ''' clause is capitalised, giving "ОКВЭД: Виды деятельности: a".
    ''' </summary>
    Private Function BuildOkvedText() As String
        Dim builder As New StringBuilder

        If Not String.IsNullOrWhiteSpace(txtOkved.Text) Then
            builder.Append(txtOkved.Text)
        End If

        If Not String.IsNullOrWhiteSpace(txtActivity.Text) Then
            AppendClause(builder, $"виды деятельности: {txtActivity.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(txtEmployer.Text) Then
            AppendClause(builder, $"количество работников: {txtEmployer.Text}")
        End If

        If Not String.IsNullOrWhiteSpace(txtTerritoryFactor.Text) Then
            AppendClause(builder, $"районный коэффициент: {txtTerritoryFactor.Text}")
        End If

        ' A selected item wins. With no selection (-1), free text typed into the combo is used
        ' instead.
        If cmbCategory.SelectedIndex <> -1 AndAlso
                Not String.IsNullOrWhiteSpace(CStr(cmbCategory.SelectedItem)) Then

            AppendClause(builder, $"категория должника: {cmbCategory.SelectedItem}")

        ElseIf cmbCategory.SelectedIndex = -1 AndAlso
                Not String.IsNullOrWhiteSpace(cmbCategory.Text) Then

            AppendClause(builder, $"категория должника: {cmbCategory.Text}")
        End If

        Dim res As String = builder.ToString()

        If Not String.IsNullOrEmpty(res) Then
            res = $"ОКВЭД: {res}"
        End If

        Return res
    End Function

    Private Function BuildEgrulText() As String
        Dim builder As New StringBuilder

        ' Dots and spaces are stripped only to decide whether the date mask holds anything; the
        ' original mask text is what gets appended.
        Dim egrulExclusionDate As String = mtbEGRULExclusionDate.Text.Replace(".", "").Replace(" ", "")
        If (Not String.IsNullOrEmpty(txtEGRULExclusionNumber.Text)) OrElse
                (Not String.IsNullOrWhiteSpace(egrulExclusionDate)) Then
            builder.Append("Свидетельство об исключении из ЕГРЮЛ: ")
            If Not String.IsNullOrEmpty(txtEGRULExclusionNumber.Text) Then
                builder.Append($"№{txtEGRULExclusionNumber.Text}")
            End If

            ' Number and date give "№N от D". A date alone follows the prefix directly as "…ЕГРЮЛ:
            ' D".
            If Not String.IsNullOrWhiteSpace(egrulExclusionDate) Then
                If Not String.IsNullOrEmpty(txtEGRULExclusionNumber.Text) Then
                    builder.Append($" от {mtbEGRULExclusionDate.Text}")
                Else
                    builder.Append(mtbEGRULExclusionDate.Text)
                End If
            End If
        End If

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Capitalises the first character only when the clause opens the builder. It indexes
    ''' clause(0), so it needs a non-empty clause; every caller passes either a non-blank field or a
    ''' prefixed literal.
    ''' </summary>
    Private Sub AppendClause(sb As StringBuilder, clause As String)
        If sb.Length = 0 Then
            clause = $"{Char.ToUpper(clause(0))}{clause.Substring(1)}"
            sb.Append(clause)
        Else
            sb.Append($", {clause}")
        End If
    End Sub

    Private Sub ShowCopyTip(toolTipText As String, eControl As Control)
        ' Hiding first makes a repeated click restart the tooltip.
        tipCopyData.Hide(Me)

        ' The tip appears 5 px beyond the control's bottom-right corner relative to the control,
        ' and closes after 2000 ms.
        tipCopyData.Show(toolTipText, eControl, eControl.Width + 5, eControl.Height + 5, 2000)
    End Sub


    ''' <summary>
    ''' Only switching to the documents tab triggers work; selecting any other tab does nothing
    ''' here.
    ''' </summary>
    Private Sub OnDocumentsTabSelecting(sender As Object, e As TabControlCancelEventArgs) Handles tabProps.Selecting
        If (e.TabPage.Equals(tabDocuments)) Then
            RefreshDocumentsTab(sender, e)
        End If
    End Sub

    Private Sub RefreshDocumentsTab(sender As Object, e As TabControlCancelEventArgs)
        ' The first visit initialises the scans control lazily; later visits only refresh it.
        If UcDocumentScansTab1.IsInitialized Then
            UcDocumentScansTab1.RefreshPage()
        Else
            InitDocumentScans()
        End If
    End Sub

    Private Sub InitDocumentScans()
        ' The controller is bound to the current _caseId and _debtorId, so these must be set
        ' before the documents tab is first opened.
        Dim docScanDebtorBridge As GARTARO.FileStore.Core.Interfaces.IDebtorDocScanBridge = New DebtorDocScanAdapter()
        Dim docScanController As GARTARO.FileStore.Core.Interfaces.IDocumentScanController = New GARTARO.FileStore.Core.Controllers.DebtorDocScanController(
                docScanDebtorBridge,
                 _caseId,
                 _debtorId
            )

        If UcDocumentScansTab1 IsNot Nothing Then
            UcDocumentScansTab1.Init(docScanController, "паспорт")
            ' Removing before adding keeps exactly one subscription per event, even if this method
            ' runs more than once on the same control.
            RemoveHandler UcDocumentScansTab1.KeyEnterPressed, AddressOf ConfirmDocumentsDialog
            RemoveHandler UcDocumentScansTab1.KeyEscapePressed, AddressOf CancelDocumentsDialog

            AddHandler UcDocumentScansTab1.KeyEnterPressed, AddressOf ConfirmDocumentsDialog
            AddHandler UcDocumentScansTab1.KeyEscapePressed, AddressOf CancelDocumentsDialog
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while OK is disabled, so Enter in the scans tab honours the same validation as
    ''' the OK button.
    ''' </summary>
    Private Sub ConfirmDocumentsDialog()
        If btnOk.Enabled Then
            ' DialogResult is set to OK before SaveDebtor runs, and the form closes only if it is
            ' still OK afterwards. Any change to it during the save keeps the form open.
            Me.DialogResult = DialogResult.OK
            SaveDebtor(UcDocumentScansTab1, EventArgs.Empty)

            If Me.DialogResult = DialogResult.OK Then
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Escape in the scans tab closes the form as cancelled, with no confirmation.
    ''' </summary>
    Private Sub CancelDocumentsDialog()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    '####################################################Паспорт#########################################################################
    ''' <summary>
    ''' Подключает события в контроле паспорта
    ''' </summary>
    Private Sub BindPassportLink()
        ' Remove-then-add ensures each handler is attached once, however many times
        ' BindPassportLink is called.
        RemoveHandler lnkPassport.Click, AddressOf UpdatePassportLinkText
        AddHandler lnkPassport.Click, AddressOf UpdatePassportLinkText
        RemoveHandler lnkPassport.FormPassportScanLinkClicked, AddressOf OnPassportScanLinkClicked
        AddHandler lnkPassport.FormPassportScanLinkClicked, AddressOf OnPassportScanLinkClicked
    End Sub

    ''' <summary>
    ''' Обновляет текст ссылки на сканированную копию паспорта
    ''' </summary>
    Private Sub UpdatePassportLinkText(sender As Object, e As EventArgs)
        ' Builds a fresh controller on every click and reloads the stored documents, so the link
        ' text reflects what is stored right now.
        Dim docScanDebtorBridge As GARTARO.FileStore.Core.Interfaces.IDebtorDocScanBridge = New DebtorDocScanAdapter()
        Dim docScanController As GARTARO.FileStore.Core.Interfaces.IDocumentScanController = New GARTARO.FileStore.Core.Controllers.DebtorDocScanController(
                docScanDebtorBridge,
                 _caseId,
                 _debtorId
            )

        Dim list = docScanController.LoadDocuments()


        ' A passport copy is a stored document of the passport type (a new copy replaces the old
        ' one). The link is shown either way; only its text changes.
        Dim passportNotUpdate As Boolean = list.DocumentsList.Where(Function(x) x.Type = GARTARO.FileStore.Core.Controllers.DebtorDocScanController.TYPE_PASSPORT).Any()

        If (passportNotUpdate) Then
            lnkPassport.FormPassportScanLinkText = "Копия паспорта"
            lnkPassport.ShowFormPassportScanLink = True
        Else
            lnkPassport.FormPassportScanLinkText = "Добавить копию паспорта"
            lnkPassport.ShowFormPassportScanLink = True
        End If
    End Sub

    ''' <summary>
    ''' Обработчик событий в контроле сканированных копий паспорта
    ''' </summary>
    Private Sub OnPassportScanLinkClicked(sender As Object, e As GARTARO.Data.CS.PassportDocument.Forms.PassportScanLinkClickedEventArgs)
        Dim docScanDebtorBridge As GARTARO.FileStore.Core.Interfaces.IDebtorDocScanBridge = New DebtorDocScanAdapter()
        ' As in UpdatePassportLinkText, a new controller is built per click from _caseId and
        ' _debtorId.
        Dim docScanController As New GARTARO.FileStore.Core.Controllers.DebtorDocScanController(
                docScanDebtorBridge,
                 _caseId,
                 _debtorId
            )

        Dim list = docScanController.LoadDocuments()
        ' isListEmpty is True when a passport copy already exists; in that case
        ' the scan folder opens instead of the add form.
        Dim isListEmpty = list.DocumentsList.Where(Function(x) x.Type = GARTARO.FileStore.Core.Controllers.DebtorDocScanController.TYPE_PASSPORT).Any()
        If (isListEmpty) Then
            docScanController.OpenFolder(Me)
        Else
            ' "паспорт" is the same document label that InitDocumentScans passes to the scans tab.
            Using docScanAdd = New GARTARO.FileStore.Forms.AddSimpleDocumentForm(docScanController, "паспорт")

                ' On OK the saved documents replace the list loaded earlier. On cancel the earlier
                ' list, which has no passport copy, is kept, so the link keeps its "add" text.
                If docScanAdd.ShowDialog() = DialogResult.OK Then
                    list = docScanAdd.SavedDocs
                End If

                Dim passportNotUpdate As Boolean = list.DocumentsList.Where(Function(x) x.Type = GARTARO.FileStore.Core.Controllers.DebtorDocScanController.TYPE_PASSPORT).Any()

                If (passportNotUpdate) Then
                    ' The new link text is returned through the event arguments; lnkPassport is
                    ' not changed directly here.
                    e.FormPassportScanLinkText = "Копия паспорта"
                    e.ShowFormPassportScanLink = True
                Else
                    e.FormPassportScanLinkText = "Добавить копию паспорта"
                    e.ShowFormPassportScanLink = True
                End If

            End Using
        End If

    End Sub
    '####################################################Паспорт#########################################################################

#End Region

#Region "Открыть форму ввода Супруга"

    ''' <summary>
    ''' Empty input opens the editor for a new spouse. On cancel the original JSON is returned
    ''' unchanged, so the caller always receives valid state.
    ''' </summary>
    Public Function OpenSpouseProps(own As String) As String Implements IExternalDebtor.OpenSpouseProps
        Dim ds As OBVEVO.Domain.DebtorFamily.Spouse.Spouse = Nothing
        If Not String.IsNullOrEmpty(own) Then
            ds = Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.DebtorFamily.Spouse.Spouse)(own)
        End If
        Using f As New GARTARO.Data.CS.Debtor.Forms.FormSpouseProps(ds, New Addresses.DataMartStatistic())

        Dim apiKey As String = String.Empty
        Dim isSearchAvailable As Boolean = True

        ' If the current license cannot be read, the search token stays empty and search is marked
        ' unavailable instead of failing the dialog.
        Try
            apiKey = LicenseManager2.CurrentLicense.license_id
        Catch ex As Exception
            isSearchAvailable = False
        End Try

        ' Support counts as active while the maximum support date is not earlier than the current
        ' time.
        f.SearchSubdivisionsSettings = New OBVEVO.Domain.Search.SearchSettings() With
        {
            .Token = apiKey,
            .SearchUrl = $"{OBVEVO.Common.Settings.Instance.ALinkAnalytics}",
            .SupportIsActive = WorkspaceState.MaxSupportDate >= Date.Now,
            .SearchAvailable = isSearchAvailable,
            .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
        }

        Dim res = f.ShowDialog(Me)

        Dim rj As String = own

        If res = DialogResult.OK Then
            rj = Json.JsonConvert.SerializeObject(f.Spouse)
        End If

        Return rj
        End Using
    End Function

#End Region

#Region "Удаление супруга, иждивенца, подопечного"

    ''' <summary>
    ''' The page removes the row itself once the user confirms; No keeps it.
    ''' </summary>
    Public Function DeleteSpouse(spouseId As String) As Boolean Implements IExternalDebtor.DeleteSpouse
        ' Only asks for confirmation; the id argument is not used in this method.
        Return OBVEVO.Common.Alert.YesNo(Me, "Удалить сведения о супруге?")
    End Function

    Public Function DeleteDependent(dependentId As String) As Boolean Implements IExternalDebtor.DeleteDependent
        Return OBVEVO.Common.Alert.YesNo(Me, "Удалить сведения об иждивенце?")
    End Function

    Public Function DeleteHeir(heirId As String) As Boolean Implements IExternalDebtor.DeleteHeir
        Return OBVEVO.Common.Alert.YesNo(Me, "Удалить сведения о подопечном?")
    End Function

#End Region

#Region "Открыть форму ввода подопечного"

    Public Sub OnSaveHeir() Implements IExternalDebtor.OnSaveHeir
        ' DirectCast throws if the shared controller instance is not a MainController.
        DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.stsDebtor_WardSave, Nothing)
    End Sub

    ''' <summary>
    ''' Same flow as OpenSpouseProps: empty input opens a new heir and cancel returns the input JSON
    ''' unchanged.
    ''' </summary>
    Public Function OpenHeirProps(sJson As String) As String Implements IExternalDebtor.OpenHeirProps
        Dim heir As OBVEVO.Domain.DebtorFamily.Heirs.DebtorHeir = Nothing

        If Not String.IsNullOrEmpty(sJson) Then
            heir = Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.DebtorFamily.Heirs.DebtorHeir)(sJson)
        End If

        Using f As New GARTARO.Data.CS.Debtor.Forms.FormDebtorHeirProps(heir)

        Dim apiKey As String = String.Empty
        Dim isSearchAvailable As Boolean = True

        Try
            apiKey = LicenseManager2.CurrentLicense.license_id
        Catch ex As Exception
            isSearchAvailable = False
        End Try

        f.SearchSubdivisionsSettings = New OBVEVO.Domain.Search.SearchSettings() With
        {
            .Token = apiKey,
            .SearchUrl = $"{OBVEVO.Common.Settings.Instance.ALinkAnalytics}",
            .SupportIsActive = WorkspaceState.MaxSupportDate >= Date.Now,
            .SearchAvailable = isSearchAvailable,
            .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
        }

        Dim res = f.ShowDialog(Me)

        Dim rj As String = sJson

        If res = DialogResult.OK Then
            ' Statistics are sent only when the debtor dataset has a row; their identifiers come
            ' from the first row. Serialising the heir below does not depend on this check.
            If _debtorDataSet.Deptor.Any Then

                Dim firstRow = _debtorDataSet.Deptor(0)
                Dim inn = firstRow.inn
                Dim ognip = firstRow.ogrn
                Dim snils = firstRow.snils


                DMStatisticSender.Instance.SendStatistic(inn, ognip, snils, DMStatisticSections.FormDebtorHeirPropsClickSave)

            End If

            rj = Json.JsonConvert.SerializeObject(f.DebtorHeir)
        End If

        Return rj
        End Using
    End Function

#End Region

#Region "Функции заполнения ФИО"


    ''' <summary>
    ''' Clicking the declension link re-runs UpdateDeclension; nothing else is done here.
    ''' </summary>
    Private Sub OnHeirSaveRequested(sender As Object, e As EventArgs) Handles lnkNameDeclension.Click
        UpdateDeclension()
    End Sub

#End Region

End Class
End Namespace
