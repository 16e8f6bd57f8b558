' Shows one debtor-debt record in a dialog and lets the user edit it. The record is held in a
' typed DeptorsDebtDS row: the row is loaded or created, copied into the controls, and written
' back from them on OK before Update or Create is called. The constructor fixes the project and
' record id and creates a numbered default row when the id is empty, then fills the controls.
' After that, status changes and most text edits rerun ValidateForm, which drives the OK button,
' the analysis-request checkbox and the extract button. The status combo (0 to 3) chooses which
' panel is shown, which fields are validated and which columns are saved. The form can also build
' an analysis request keyed by the debt id and send it on a background worker, show stored
' analysis results as HTML in an embedded browser, and write a state-register extract into the
' procedure folder from the debitor's INN and OGRN.
Imports Newtonsoft.Json
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.UIBase.Lookup
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission.PermissionChecker

Namespace CreditorClaims
Public Class DebtForm
    Inherits Form

    ''' <summary>
    ''' Procedure the debt belongs to. It is written into manproc_id of a new row and used to
    ''' compute the next number; in enterprise mode it also finds the project group used for
    ''' permission checks.
    ''' </summary>
    Private ReadOnly projectId As Guid = Guid.Empty
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(DebtForm))

    ''' <summary>
    ''' Id of the edited row. When the form opens for a new record it is Guid.Empty until
    ''' InitializeDebt replaces it with the new row's ID. It is also the key of the analysis request
    ''' and of the lookups in returned results.
    ''' </summary>
    Dim debtId As Guid

    ''' <summary>
    ''' One-row dataset holding the record; debtRow is its first DeptorsDebt row, and the same
    ''' dataset is passed to Update or Create on save.
    ''' </summary>
    Dim debtSet As DeptorsDebtDS
    Dim debtRow As DeptorsDebtDS.DeptorsDebtRow

    ''' <summary>
    ''' Debtor of the current workspace, read once at construction; its INN, OGRN, SNILS and full
    ''' name form the debtor part of analysis requests.
    ''' </summary>
    Private ReadOnly deptorRow As DeptorDS.DeptorRow
    ''' <summary>
    ''' Result of the last INN check made by ValidateForm, reused by the extract button instead of
    ''' validating again.
    ''' </summary>
    Private innValid As Boolean
    ''' <summary>
    ''' Analysis result for this debt; FleshView deserializes it from analyse_data, and btnOK_Click
    ''' serializes it back into the row when it is not Nothing.
    ''' </summary>
    Private analyseData As DebtHelpInfo

    ''' <summary>
    ''' Set in the constructor from whether the passed record id was empty. It stays True after
    ''' InitializeDebt gives the new row an ID, and it selects Create over Update and the create
    ''' permission over the update permission.
    ''' </summary>
    Private ReadOnly isNew As Boolean

    ''' <summary>
    ''' Contact chosen as debitor; Guid.Empty means none, and in that case the saved row's
    ''' debitor_contact_id is left as it was.
    ''' </summary>
    Private debitorContactId As Guid

    ''' <summary>
    ''' Stylesheet embedded in every HTML fragment written into the analysis browser.
    ''' </summary>
    Const AnalyticStyle As String = "html { padding: 4px; margin: 0 } p { padding: 0; padding-bottom: 4px; margin: 0; font-size: 12px; font-family: tahoma; }"
    ''' <summary>
    ''' Message shown when an analysis request cannot be built; {0} receives the missing
    ''' requirement.
    ''' </summary>
    Const AnalyticHintFormat As String = "Для получения аналитической справки по дебиторской задолженности необходимо {0}"
    
    ''' <summary>
    ''' Project group of the procedure. It is looked up only in enterprise mode and is passed to the
    ''' permission checker on OK.
    ''' </summary>
    Private ReadOnly projGroup As GARTARO.Domain.ProjectGroup

    ''' <summary>
    ''' Runs designer setup and DPI scaling. The record constructor chains here first, so the
    ''' controls exist before any data is loaded into them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Scale factor: it stays 1.0 at 96 DPI or below; at 120 DPI it becomes 1.25, so a form 400
        ' pixels high is resized to 500.
        Dim zl As Double = 1.0

        ' Benq patch for incorrect Form Layout at 120 DPI
        Using _g As Graphics = Me.CreateGraphics()
            Dim _dx As Integer = CInt(_g.DpiX)

            If _dx > 96 Then
                zl = _dx / 96.0
            End If
        End Using

        ' Set form layout relative to DPI
        Me.AutoScaleDimensions = New SizeF(CSng(zl * 96), CSng(zl * 96))
        ' AutoScaleDimensions was just set to the measured DPI, so Dpi mode scales the controls
        ' relative to it.
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi

        ' Height and width are multiplied by the same factor by hand, e.g. a width of 600 becomes
        ' 750 at 120 DPI.
        Me.Height = CInt(Me.Height * zl)
        Me.Width = CInt(Me.Width * zl)

        ' Reports a screen view named by the form title; at this point the title does not yet
        ' carry the suffix that FleshView appends.
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Workspace state of the main controller; DirectCast throws InvalidCastException if the
    ''' controller instance is of another type. It supplies the debtor and procedure ids used by
    ''' this form.
    ''' </summary>
    Protected ReadOnly Property AMAState() As WorkspaceState
        Get
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' Opens the record debt_rec of procedure project, or a new record when debt_rec is Guid.Empty.
    ''' The steps run in a fixed order: ids and isNew, the workspace debtor, the browser, the
    ''' debitor picker, then InitializeDebt, which creates or loads debtRow. FleshView comes only
    ''' after that, because it reads debtRow.
    ''' </summary>
    Public Sub New(ByVal project As Guid, ByVal debt_rec As Guid)
        Me.New()

        debtId = debt_rec
        projectId = project

        isNew = (debtId = Guid.Empty)

        deptorRow = GetCurrentDeptor(projectId)

        ' Loading a blank page gives the browser a document. The context-menu handler is attached
        ' to it when one is available, and SendAnalysisRequest and ShowAnalysisResult later write
        ' into it.
        wbMimelioAnalyticData.Navigate("about:blank")
        If Not IsNothing(wbMimelioAnalyticData.Document) Then
            AddHandler wbMimelioAnalyticData.Document.ContextMenuShowing, AddressOf DefaultContextMenu      
        End If

        ' Configures the debitor lookup with its dialog title and filter; its Selected event fills
        ' the debitor fields.
        linkDebitor.Init(New LookupSettings("Выбор дебитора", LSuiteFilters.CC), False)

        InitializeDebt()

        FleshView()

        ' projGroup stays Nothing outside enterprise mode, and btnOK_Click reads it only in
        ' enterprise mode.
        If g_IsEnterprise Then
            projGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(projectId)
        End If
    End Sub

    ''' <summary>
    ''' Allows the browser's own context menu only over INPUT or TEXTAREA elements. Elsewhere,
    ''' including points with no element, ReturnValue is False and the menu is suppressed.
    ''' </summary>
    Private Sub DefaultContextMenu(ByVal sender As System.Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs)
        Dim ht As HtmlElement = CType(sender, HtmlDocument).GetElementFromPoint(e.ClientMousePosition)
        Dim TagNameInputOrTextArea As Boolean = Not IsNothing(ht) AndAlso (ht.TagName.ToUpper.Equals("INPUT") Or ht.TagName.ToUpper.Equals("TEXTAREA"))

        e.ReturnValue = TagNameInputOrTextArea
    End Sub


    ''' <summary>
    ''' Prepares debtSet and debtRow for FleshView. An existing record is loaded by id and its first
    ''' row taken; a new one gets the next number and default columns before being added to the
    ''' table.
    ''' </summary>
    Public Sub InitializeDebt()
        If debtId <> Guid.Empty Then
            debtSet = DeptorDebtsBO.GetByID(debtId, Nothing)
            debtRow = debtSet.DeptorsDebt(0)
        Else
            ' The next number follows the highest one in the procedure, e.g. a last number of 41
            ' gives 42.
            Dim number As Long = DeptorDebtsBO.GetLastNumber(projectId, Nothing) + 1

            debtSet = New DeptorsDebtDS
            debtRow = DeptorDebtsBO.NewDeptorsDebtRow(debtSet)

            ' The new row's ID replaces Guid.Empty, so the analysis request and result lookup have
            ' a key before the record is ever saved.
            debtId = debtRow.ID

            debtRow.DebtNumber = number

            Dim dt = debtSet.DeptorsDebt

            ' Defaults for a new row: the procedure id, status 0, not exact, not written off and a
            ' sold price of 0. Each value is passed as a string and converted according to the
            ' given DBCommon type.
            DBCommon.SetDbValue(debtRow, "manproc_id", Util.FormatGuid(projectId), DBCommon.DBTypeEnum.Guid)

            DBCommon.SetDbValue(debtRow, "DebtStatus", "0", DBCommon.DBTypeEnum.Number)
            DBCommon.SetDbValue(debtRow, "IsExact", "False", DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(debtRow, "IsWriteOff", "False", DBCommon.DBTypeEnum.Boolean)

            DBCommon.SetDbValue(debtRow, "price_sold", "0", DBCommon.DBTypeEnum.Currency)

            ' The row is added to the table only after its columns are set.
            dt.AddDeptorsDebtRow(debtRow)
        End If
    End Sub

    ''' <summary>
    ''' Reads the debtor from the workspace state's DebtorID rather than from the manproc_id
    ''' argument, and returns the first row of the result.
    ''' </summary>
    Private Function GetCurrentDeptor(ByVal manproc_id As Guid) As DeptorDS.DeptorRow
        Dim id_debtor As Guid = AMAState.DebtorID

        Return DeptorBO.GetById(id_debtor).Deptor(0)
    End Function


    Private Sub SetNoExpiredCreditor()
        pnlDebtAnalisys.Visible = False
    End Sub

    ''' <summary>
    ''' Copies debtRow into the controls. The text assignments raise the TextChanged handlers, so
    ''' FleshToModel and validation rerun as the fields fill.
    ''' </summary>
    Private Sub FleshView()
        Dim dt = debtSet.DeptorsDebt

        txtNumber.Text = DBCommon.StringDBValue(debtRow, "DebtNumber", DBCommon.DBTypeEnum.String)
        linkDebitor.txtText.Text = DBCommon.StringDBValue(debtRow, "DebitorName", DBCommon.DBTypeEnum.String)
        txtDebitorAddress.Text = DBCommon.StringDBValue(debtRow, "DebitorAddress", DBCommon.DBTypeEnum.String)

        txtDebtSumm.Text = DBCommon.StringDBValue(debtRow, "Summ", DBCommon.DBTypeEnum.Currency)
        txtEstimateSumm.Text = DBCommon.StringDBValue(debtRow, "DebtValue", DBCommon.DBTypeEnum.Currency)

        txtDebitorInn.Text = DBCommon.StringDBValue(debtRow, "inn", DBCommon.DBTypeEnum.String)
        txtDebitorOgrn.Text = DBCommon.StringDBValue(debtRow, "debitor_ogrn", DBCommon.DBTypeEnum.String)
        txtComment.Text = DBCommon.StringDBValue(debtRow, "comment", DBCommon.DBTypeEnum.String)
        ' The contact id is kept only when the column has a value, so an unlinked record leaves
        ' debitorContactId as Guid.Empty.
        If Not debtRow.Isdebitor_contact_idNull Then
            debitorContactId = debtRow.debitor_contact_id
        End If

        ' Stored analysis is JSON and is shown only when the column holds non-empty text.
        If Not debtRow.Isanalyse_dataNull AndAlso Not String.IsNullOrEmpty(debtRow.analyse_data) Then
            analyseData = JsonConvert.DeserializeObject(Of DebtHelpInfo)(debtRow.analyse_data)
            ShowAnalysisResult(wbMimelioAnalyticData, txtMimelioPrice, lnkMimelioExtended, analyseData)
        End If

        If Not debtRow.Ishas_requestNull Then
            chkHasRequest.Checked = debtRow.has_request
        End If

        If debtRow.IsDebtDateNull Then
            txtDate.Text = ""
        Else
            txtDate.Text = debtRow.DebtDate.ToShortDateString
        End If

        ' Index 0 is set first, so any status other than 1, 2 or 3 shows as inactive. Each
        ' assignment raises cmbStatus_SelectedIndexChanged, which shows the panel for that status
        ' and resizes the form.
        cmbStatus.SelectedIndex = 0
        Select Case debtRow.DebtStatus
            Case 1
                cmbStatus.SelectedIndex = 1

                If debtRow.IsExactDateNull Then
                    txtExactDate.Text = ""
                Else
                    txtExactDate.Text = debtRow.ExactDate.ToShortDateString
                End If
                txtExactSumm.Text = DBCommon.StringDBValue(debtRow, "ExactSumm", DBCommon.DBTypeEnum.Currency)
            Case 2
                cmbStatus.SelectedIndex = 2
                txtWriteOffBase.Text = DBCommon.StringDBValue(debtRow, "WriteBase", DBCommon.DBTypeEnum.String)

                If debtRow.IsWriteDateNull Then
                    txtWriteOffDate.Text = ""
                Else
                    txtWriteOffDate.Text = debtRow.WriteDate.ToShortDateString
                End If
            Case 3
                cmbStatus.SelectedIndex = 3
        End Select

        ' An empty debitor name marks a new record: the title gets a new-record suffix and the
        ' extract button stays hidden until FleshToModel re-evaluates it. Otherwise the debitor
        ' name is appended to the title.
        If linkDebitor.txtText.Text.Trim = String.Empty Then
            Me.Text &= " — новая запись"
            btnExtractFromEGRUL.Visible = False
        Else
            Me.Text &= " — " & linkDebitor.txtText.Text
        End If

        cbExclude.Checked = DBCommon.BoolDBValue(debtRow, "item_exclude")

        txtDebtDocumentType.Text = DBCommon.StringDBValue(debtRow, "debt_document_reason", DBCommon.DBTypeEnum.String)
        txtDebtDocumentNumber.Text = DBCommon.StringDBValue(debtRow, "debt_number_reason", DBCommon.DBTypeEnum.String)
        txtDebtDocumentDate.Text = DBCommon.StringDBValue(debtRow, "debt_date_reason", DBCommon.DBTypeEnum.String)

        ' The sold-item control reads its own columns from the same row.
        UCItemSold.LoadFromDebtor(debtSet.DeptorsDebt(0))
    End Sub

    ''' <summary>
    ''' Shows only the panel of the selected status and resizes the form. Recovered (1) shows the
    ''' exact-date panel and moves the analysis panel down to y 300 with a form height of 613.
    ''' Written off (2) and sold (3) hide the analysis panel, and any other index shows it at y 268.
    ''' Validation reruns because the required fields depend on the status.
    ''' </summary>
    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                               Handles cmbStatus.SelectedIndexChanged
        Select Case cmbStatus.SelectedIndex
            Case 1
                pnlExact.Visible = True
                PanelWriteOff.Visible = False
                UCItemSold.Visible = False
                pnlDebtAnalisys.Visible = True
                pnlDebtAnalisys.Location = New Point(3, 300)

                Me.Height = 613
            Case 2
                pnlExact.Visible = False
                PanelWriteOff.Visible = True
                UCItemSold.Visible = False
                pnlDebtAnalisys.Visible = False
                Me.Height = 560
            Case 3
                pnlExact.Visible = False
                PanelWriteOff.Visible = False
                UCItemSold.Visible = True
                ' Choosing sold sets the control's sold flag, which btnOK_Click saves as
                ' item_sold.
                UCItemSold.ItemSold = True
                pnlDebtAnalisys.Visible = False
                Me.Height = 560
            Case Else
                pnlExact.Visible = False
                PanelWriteOff.Visible = False
                UCItemSold.Visible = False
                pnlDebtAnalisys.Visible = True
                pnlDebtAnalisys.Location = New Point(3, 268)

                Me.Height = 560
        End Select

        btnOk.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' Shared handler for the debitor picker, the sold-item control and most text boxes. It updates
    ''' the expiry label and puts a zero amount into empty amount boxes that are not being edited.
    ''' It then recomputes the OK button, the extract button and the request checkbox from the
    ''' validation result.
    ''' </summary>
    Private Sub FleshToModel(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles linkDebitor.TextChanged, _
                UCItemSold.ContentChanged, _
                txtDate.TextChanged, _
                txtNumber.TextChanged, _
                txtDebitorAddress.TextChanged, _
                txtDebtSumm.TextChanged, _
                txtEstimateSumm.TextChanged, _
                txtExactSumm.TextChanged, _
                txtDebitorInn.TextChanged, _
                txtDebitorOgrn.TextChanged, _
                txtWriteOffDate.TextChanged, _
                txtWriteOffBase.TextChanged, _
                txtExactDate.TextChanged, _
                txtDebtDocumentDate.TextChanged

        ' A debt date more than three years before now shows lblExpired; text that is not a date
        ' leaves the label as it was.
        If IsDate(txtDate.Text) Then
            Dim curDate As DateTime = CDate(txtDate.Text)
            lblExpired.Visible = curDate < Now.AddYears(-3)
        End If

        ' A focused box is left empty so the user can clear it while typing; its LostFocus handler
        ' fills it afterwards.
        If Not txtEstimateSumm.Focused AndAlso txtEstimateSumm.Text.Trim = "" Then
            txtEstimateSumm.Text = Util.FormatCurrency(0)
        End If

        If Not txtDebtSumm.Focused AndAlso txtDebtSumm.Text.Trim = "" Then
            txtDebtSumm.Text = Util.FormatCurrency(0)
        End If

        If Not txtExactSumm.Focused AndAlso txtExactSumm.Text.Trim = "" Then
            txtExactSumm.Text = Util.FormatCurrency(0)
        End If

        ' ValidateForm also refreshes innValid, which the extract button relies on.
        btnOk.Enabled = ValidateForm()

        btnExtractFromEGRUL.Visible = CanExtractFromEgrul()

        cbSendRequestToMimelio.Enabled = btnOk.Enabled
    End Sub

    ''' <summary>
    ''' Checks the common fields, then the fields of the selected status. Fields hidden for that
    ''' status are marked valid so earlier error marks on them do not remain. The form is valid only
    ''' when the main context, the INN check and the OGRN check all pass.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim vc As New ValidationContext(tolValidation)
        vc.ValidateRequired(txtNumber)
        vc.ValidateInteger(txtNumber, Integer.MinValue, Integer.MaxValue)
        vc.ValidateRequired(linkDebitor.txtText)
        vc.ValidateRequired(txtDebitorAddress)
        vc.ValidateDate(txtDate, False)
        vc.ValidateRequired(txtDebtSumm)
        vc.ValidateCurrency(txtDebtSumm, 0.01)
        vc.ValidateCurrency(txtEstimateSumm, 0.00)
        vc.ValidateDate(txtDebtDocumentDate, False)

        Select Case cmbStatus.SelectedIndex
            Case 0  ' Неактивно
                vc.MarkValid(txtExactDate)               
                vc.MarkValid(txtExactSumm)

                vc.MarkValid(txtWriteOffDate)
                vc.MarkValid(txtWriteOffBase)
            Case 1  ' Взыскано
                vc.MarkValid(txtWriteOffDate)
                vc.MarkValid(txtWriteOffBase)

                vc.ValidateDate(txtExactDate, False)
                vc.ValidateRequired(txtExactDate)

                vc.ValidateRequired(txtExactSumm)

                ' The debt sum is parsed to serve as the third argument of the exact-sum check;
                ' text that does not parse leaves it at 0.0.
                Dim ds As Double = 0.0
                Double.TryParse(txtDebtSumm.Text, ds)

                vc.ValidateCurrency(txtExactSumm, 0.01, ds)

            Case 2  ' Списано  
                vc.MarkValid(txtExactDate)
                vc.MarkValid(txtExactSumm)

                vc.ValidateDate(txtWriteOffDate, False)

                vc.ValidateRequired(txtWriteOffDate)
                vc.ValidateRequired(txtWriteOffBase)
            Case 3  ' Продано    
                ' For sold, the sold-item control adds its own checks to the same context.
                UCItemSold.ValidateSoldFields(vc)
        End Select

        ' Stored before returning, so btnExtractFromEGRUL_Click sees the latest INN result.
        innValid = ValidateInn()

        Return vc.Validated AndAlso innValid AndAlso ValidateOgrn()
    End Function


    ''' <summary>
    ''' Uses its own ValidationContext on innValidation, so INN errors are marked separately from
    ''' the main tolValidation context.
    ''' </summary>
    Private Function ValidateInn() As Boolean
        Dim vc As New ValidationContext(innValidation)
        vc.ValidateINN(txtDebitorInn)
        Return vc.Validated
    End Function


    ''' <summary>
    ''' Same pattern as ValidateInn, on ogrnValidation.
    ''' </summary>
    Private Function ValidateOgrn() As Boolean
        Dim vc As New ValidationContext(ogrnValidation)
        vc.ValidateOGRN(txtDebitorOgrn)
        Return vc.Validated
        
    End Function


    ''' <summary>
    ''' Saves the form into debtRow and writes it with Update or Create. In enterprise mode the user
    ''' needs the create permission in projGroup for a new record, or the update permission for an
    ''' existing one. Every failure path sets DialogResult to None so the dialog does not close with
    ''' a result.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        Try
            If g_IsEnterprise Then
                Dim allowed As Boolean = False

                If isNew Then
                    allowed = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, projGroup, AppCommands.CommonEmployer.Create)
                Else
                    allowed = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, projGroup, AppCommands.CommonEmployer.Update)
                End If

                If Not allowed Then
                    Alert.Warning(Me, NotEnoughEmplAccessLevel())
                    Me.DialogResult = DialogResult.None

                    Return
                End If
            End If
        Catch ex As Exception
            ' A failed permission check is logged and shown, then treated as a refusal.
            logger.Error("Ошибка проверки прав доступа", ex)
            Alert.ShowErrorBox(ex)
            Me.DialogResult = DialogResult.None

            Return
        End Try


        Cursor = Cursors.WaitCursor
        Try
            ' Re-reads the first row of debtSet, the same row that FleshView displayed.
            debtRow = debtSet.DeptorsDebt(0)

            Dim dt = debtSet.DeptorsDebt

            DBCommon.SetDbValue(debtRow, "DebtNumber", txtNumber.Text, DBCommon.DBTypeEnum.String)


            DBCommon.SetDbValue(debtRow, "DebtDate", txtDate.Text, DBCommon.DBTypeEnum.Date)

            DBCommon.SetDbValue(debtRow, "DebitorName", linkDebitor.txtText.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(debtRow, "DebitorAddress", txtDebitorAddress.Text, DBCommon.DBTypeEnum.String)

            ' Amounts are written as Decimal, while FleshView read them as Currency strings.
            DBCommon.SetDbValue(debtRow, "Summ", txtDebtSumm.Text, DBCommon.DBTypeEnum.Decimal)
            DBCommon.SetDbValue(debtRow, "DebtValue", txtEstimateSumm.Text, DBCommon.DBTypeEnum.Decimal)

            DBCommon.SetDbValue(debtRow, "inn", txtDebitorInn.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(debtRow, "debitor_ogrn", txtDebitorOgrn.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(debtRow, "comment", txtComment.Text, DBCommon.DBTypeEnum.String)

            DBCommon.SetDbValue(debtRow, "item_sold", CStr(UCItemSold.ItemSold), DBCommon.DBTypeEnum.Boolean)
            ' price_sold is reset to 0 on every save and is set from the control only for the sold
            ' status.
            DBCommon.SetDbValue(debtRow, "price_sold", "0", DBCommon.DBTypeEnum.Currency)
            debtRow.has_request = chkHasRequest.Checked
            ' Both dates start as now. Recovered then overwrites ExactDate with the entered date
            ' and written off overwrites WriteDate, while the other statuses keep now.
            debtRow.ExactDate = Now
            debtRow.WriteDate = Now

            ' Writes the status code and that status's own columns; every status other than
            ' recovered clears ExactSumm.
            Select Case cmbStatus.SelectedIndex
                Case 0  ' Неактивно
                    debtRow.DebtStatus = 0
                    debtRow.SetExactSummNull()
                Case 1  ' Взыскано
                    debtRow.DebtStatus = 1
                    DBCommon.SetDbValue(debtRow, "ExactDate", txtExactDate.Text, DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(debtRow, "ExactSumm", txtExactSumm.Text, DBCommon.DBTypeEnum.Decimal)
                Case 2  ' Списано  
                    debtRow.DebtStatus = 2
                    DBCommon.SetDbValue(debtRow, "WriteDate", txtWriteOffDate.Text, DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(debtRow, "WriteBase", txtWriteOffBase.Text, DBCommon.DBTypeEnum.String)
                    debtRow.SetExactSummNull()
                Case 3  ' Продано      
                    debtRow.DebtStatus = 3
                    DBCommon.SetDbValue(debtRow, "price_sold", UCItemSold.PriceSold, DBCommon.DBTypeEnum.Currency)
                    DBCommon.SetDbValue(debtRow, "date_sold", UCItemSold.SoldDate, DBCommon.DBTypeEnum.Date)
                    DBCommon.SetDbValue(debtRow, "sold_contract_number", UCItemSold.SoldContractNumber, DBCommon.DBTypeEnum.String)
                    debtRow.SetExactSummNull()
            End Select

            DBCommon.SetDbValue(debtRow, "item_exclude", CStr(cbExclude.Checked), DBCommon.DBTypeEnum.Boolean)

            DBCommon.SetDbValue(debtRow, "debt_document_reason", txtDebtDocumentType.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(debtRow, "debt_date_reason", txtDebtDocumentDate.Text, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(debtRow, "debt_number_reason", txtDebtDocumentNumber.Text, DBCommon.DBTypeEnum.String)

            ' debitor_contact_id is written only when a contact was loaded or picked; otherwise
            ' the row's value stays unchanged.
            If debitorContactId <> Guid.Empty Then
                DBCommon.SetDbValue(debtRow, "debitor_contact_id", debitorContactId.ToString(), DBCommon.DBTypeEnum.Guid)
            End If

            ' When a result is present, its JSON and its price are stored again with the row.
            If Not IsNothing(analyseData) Then
                DBCommon.SetDbValue(debtRow, "analyse_data", JsonConvert.SerializeObject(analyseData), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(debtRow, "analyse_price", analyseData.MimelioPrice, DBCommon.DBTypeEnum.Currency)
            End If

            ' The request hash and revision are cleared on every save.
            DBCommon.SetDbValue(debtRow, "analyse_request_hash", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(debtRow, "analyse_revision", String.Empty, DBCommon.DBTypeEnum.String)

            ' isNew, not the current debtId, chooses the call, because a new record already has an
            ' ID from InitializeDebt.
            If Not isNew Then
                DeptorDebtsBO.Update(debtSet, Nothing)
            Else
                DeptorDebtsBO.Create(debtSet, Nothing)
            End If
        Catch ex As Exception
            ' Save errors are shown and keep the dialog open; the Finally block restores the
            ' cursor in both cases.
            Alert.ShowErrorBox(ex)
            Me.DialogResult = DialogResult.None
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Fills the debitor fields from the picked contact. The display text is the short name, or the
    ''' full name when the short name is null or empty, paired with the contact id. OGRN and INN are
    ''' cleared when the contact lacks them, so values from an earlier choice do not remain. The
    ''' address is built from post_index, region1, city and a_address, and validation reruns.
    ''' </summary>
    Private Sub linkDebitor_Selected(ByVal sender As OBVEVO.UIBase.UCObjectPicker, ByVal row As System.Data.DataRow) Handles linkDebitor.Selected
        Dim ContactRow As ContactDS.ContactRow = CType(row, ContactDS.ContactRow)

        If ContactRow.IsshortnameNull OrElse _
            String.IsNullOrEmpty(ContactRow.shortname) Then
            linkDebitor.SetValue(ContactRow.ContactFullName, ContactRow.contact_id)
        Else
            linkDebitor.SetValue(ContactRow.shortname, ContactRow.contact_id)
        End If

        If Not ContactRow.IsogrnNull() Then
            txtDebitorOgrn.Text = ContactRow.ogrn
        Else
            txtDebitorOgrn.Text = String.Empty
        End If

        If Not ContactRow.IsinnNull() Then
            txtDebitorInn.Text = ContactRow.inn
        Else
            txtDebitorInn.Text = String.Empty
        End If

        Me.debitorContactId = ContactRow.contact_id
        txtDebitorAddress.Text = OBVEVO.Common.StringUtils.Address(ContactRow.post_index, ContactRow.region1, ContactRow.city, _
                                                                ContactRow.a_address)
        btnOk.Enabled = ValidateForm()
        cbSendRequestToMimelio.Enabled = btnOk.Enabled
    End Sub

    ''' <summary>
    ''' On first show the request checkbox also requires a valid INN, and focus goes to the picker's
    ''' open link.
    ''' </summary>
    Private Sub FormDeptorsDebtProp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnOk.Enabled = ValidateForm()
        cbSendRequestToMimelio.Enabled = btnOk.Enabled And ValidateInn()

        linkDebitor.lnkOpen.Select()
    End Sub

    ''' <summary>
    ''' Clicking selects the whole amount so typing replaces it. The same click and LostFocus pair
    ''' exists for the estimate and exact sums.
    ''' </summary>
    Private Sub txtDebtSumm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDebtSumm.Click
        txtDebtSumm.SelectAll()
    End Sub

    ''' <summary>
    ''' Leaving a blank box restores a formatted zero.
    ''' </summary>
    Private Sub txtDebtSumm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDebtSumm.LostFocus
        If txtDebtSumm.Text.Trim = "" Then
            txtDebtSumm.Text = Util.FormatCurrency(0)
        End If
    End Sub

    Private Sub txtEstimateSumm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEstimateSumm.Click
        txtEstimateSumm.SelectAll()
    End Sub

    Private Sub txtEstimateSumm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEstimateSumm.LostFocus
        If txtEstimateSumm.Text.Trim = "" Then
            txtEstimateSumm.Text = Util.FormatCurrency(0)
        End If
    End Sub
    Private Sub txtExactSumm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtExactSumm.Click
        txtExactSumm.SelectAll()
    End Sub

    Private Sub txtExactSumm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExactSumm.LostFocus
        If txtExactSumm.Text.Trim = "" Then
            txtExactSumm.Text = Util.FormatCurrency(0)
        End If
    End Sub

    ''' <summary>
    ''' Generates a state-register extract for the debitor. The license is refreshed first, and an
    ''' expired support date shows the activation form and stops. The INN must then have passed the
    ''' last validation and be non-empty; a missing OGRN only warns before continuing.
    ''' </summary>
    Private Sub btnExtractFromEGRUL_Click(sender As Object, e As EventArgs) Handles btnExtractFromEGRUL.Click
        WorkspaceState.InitializeLicense()
        If WorkspaceState.MaxSupportDate < Now() Then
            Dim frmError = New SupportActivationForm With {.StartPosition = FormStartPosition.CenterParent}
            frmError.ShowDialog(Me)
            Exit Sub
        End If

        If Not innValid Then
            Alert.Info(Me, "Для получения выписки из ЕГРЮЛ требуется ИНН. Проверьте правильность заполнения поля.")

            Return
        End If

        Dim dInn = txtDebitorInn.Text
        Dim dOGRN = txtDebitorOgrn.Text
        Dim dName = linkDebitor.txtText.Text

        If String.IsNullOrEmpty(dInn) Then
            Alert.Info(Me, "Для получения выписки из ЕГРЮЛ нужно заполнить ИНН")
            Return
        End If

        If String.IsNullOrEmpty(dOGRN) Then
            Alert.Info(Me, "Т.к. ОГРН отсутствует, Вы можете получить неточную информацию о предприятии. " + vbNewLine + "Для получения выписки по ОГРН перейдите в раздел контрагентов.")
        End If

        ' The extract is written to the folder of the current procedure for the current manager
        ' and debtor.
        Dim path = FileStorageBO.GetProcedureFolderPath(WorkspaceState.CurrentManagerId, AMAState.DebtorID,
                                                        AMAState.ProcedureID, Nothing)

        ' GenerateExtract returns False when no data was found for the given identifiers.
        If Not ExtractFromEGRUL.GenerateExtract(dInn, dOGRN, path, dName) Then
            Alert.Info(Me, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " & vbNewLine &
                           "Проверьте правильность введённого ИНН.")
        End If
    End Sub

    ''' <summary>
    ''' True when at least one of INN and OGRN has text, e.g. INN filled and OGRN empty gives True;
    ''' False only when both are empty.
    ''' </summary>
    Private Function CanExtractFromEgrul() As Boolean
        If (Not String.IsNullOrEmpty(txtDebitorInn.Text) And String.IsNullOrEmpty(txtDebitorOgrn.Text)) Then
            Return True
        ElseIf (String.IsNullOrEmpty(txtDebitorInn.Text) And Not String.IsNullOrEmpty(txtDebitorOgrn.Text)) Then
            Return True
        ElseIf (Not String.IsNullOrEmpty(txtDebitorInn.Text) And Not String.IsNullOrEmpty(txtDebitorOgrn.Text)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checking the box disables it until the worker finishes and then builds the request;
    ''' unchecking does nothing. The request is sent only when CreateAnalysisRequest returns one.
    ''' </summary>
    Private Sub cbSendRequestToMimelio_CheckedChanged(sender As Object, e As EventArgs) Handles cbSendRequestToMimelio.CheckedChanged
        If cbSendRequestToMimelio.Checked Then
            cbSendRequestToMimelio.Enabled = False
            Dim reqData = CreateAnalysisRequest()

            If Not reqData Is Nothing Then
                logger.DebugFormat("Сериализация 1: {0}", JsonConvert.SerializeObject(reqData))

                SendAnalysisRequest(JsonConvert.SerializeObject(reqData))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Создание запроса на mimelio.ru
    ''' </summary>
    Private Function CreateAnalysisRequest() As DebtsRequest
        ' Identity of the workspace debtor; each null column becomes an empty string.
        Dim inn, ogrn, snils, fullname As String
        inn = String.Empty
        ogrn = String.Empty
        snils = String.Empty
        fullname = String.Empty

        If Not deptorRow.IsinnNull() Then
            inn = deptorRow.inn
        End If

        If Not deptorRow.IsogrnNull() Then
            ogrn = deptorRow.ogrn
        End If

        If Not deptorRow.IssnilsNull() Then
            snils = deptorRow.snils
        End If

        If Not deptorRow.IsfullnameNull() Then
            fullname = deptorRow.fullname
        End If

        ' A debitor INN is required; without it the hint is shown and Nothing is returned.
        If String.IsNullOrEmpty(txtDebitorInn.Text) Then
            MessageBox.Show(String.Format(AnalyticHintFormat, "указать ИНН дебитора"))
            Return Nothing
        End If

        Dim exactSummDec, debtSummDec, totalDec As Decimal
        exactSummDec = 0
        debtSummDec = 0
        totalDec = 0

        ' The debt sum must parse as Decimal, while the exact sum is optional.
        If Not Decimal.TryParse(txtDebtSumm.Text, debtSummDec) Then
            MessageBox.Show(String.Format(AnalyticHintFormat, "указать корректную начальную стоимость"))
            Return Nothing
        End If

        ' Remaining amount is the debt sum minus the recovered sum, e.g. 1000 and 250 give 750.
        ' When the exact sum is empty or does not parse, the remaining amount stays 0.
        If Not String.IsNullOrEmpty(txtExactSumm.Text) And Decimal.TryParse(txtExactSumm.Text, exactSummDec) Then
            totalDec = debtSummDec - exactSummDec
        End If

        Dim d As DateTime
        Dim dser As String = String.Empty

        ' The debt date is serialized with Json.NET and the surrounding quotes are removed, giving
        ' ISO 8601 text; an empty or unparsable date sends an empty string.
        If Not String.IsNullOrEmpty(txtDate.Text) And DateTime.TryParse(txtDate.Text, d) Then
            dser = JsonConvert.SerializeObject(d)
            dser = dser.Replace("""", String.Empty)
        End If

        ' A single entry keyed by debtId, so the returned result can be matched to this record;
        ' the debitor SNILS is always sent empty.
        Dim dic As New Dictionary(Of Guid, OBVEVO.DebtData) From {{
                                                                debtId, New OBVEVO.DebtData With {
                                                                        .DebitorOwner = New DebtorIdentity With {.Inn = txtDebitorInn.Text,
                                                                                                            .Ogrn = txtDebitorOgrn.Text,
                                                                                                            .Snils = String.Empty,
                                                                                                            .Name = linkDebitor.txtText.Text},
                                                                        .DateOfCreation = dser,
                                                                        .RestAmount = totalDec,
                                                                        .StartAmount = debtSummDec}}}

        Return New DebtsRequest With {.DebtorData = New DebtorInfo2 With {.Inn = inn,
                                                                        .Ogrn = ogrn,
                                                                        .Snils = snils,
                                                                        .DebtorName = fullname},
            .DebtList = dic}
    End Function

    ''' <summary>
    ''' Writes a sent-request notice into the browser and hands the serialized request to a new
    ''' BackgroundWorker; when the worker completes, the checkbox is re-enabled.
    ''' </summary>
    Private Sub SendAnalysisRequest(ByVal reqstr As String)
        Dim bw As New System.ComponentModel.BackgroundWorker()
        AddHandler bw.DoWork, AddressOf AnalysisRequestDoWork
        AddHandler bw.RunWorkerCompleted, AddressOf AnalysisRequestCompleted

        If bw.IsBusy <> True Then
            wbMimelioAnalyticData.Navigate("about:blank")

            wbMimelioAnalyticData.Document.Write(String.Format("<html><meta charset=""utf-8"" /><body><style>{0}</style><div>{1}</div></body></html>",
                                                               AnalyticStyle, "<p>Отправили запрос об анализе дебиторской задолженности на <a href=""https://mimelio.ru"">mimelio.ru</a></p>"))
            bw.RunWorkerAsync(reqstr)
        End If
    End Sub

    ''' <summary>
    ''' RunWorkerCompleted is raised on the UI thread when the worker was started there, so the
    ''' checkbox can be changed directly.
    ''' </summary>
    Private Sub AnalysisRequestCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        cbSendRequestToMimelio.Enabled = True
    End Sub

    Private Sub AnalysisRequestDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
    End Sub

    ''' <summary>
    ''' Проверяет наличие результата оценки по ГУИД записи о дебиторской задолженности
    ''' </summary>
    Private Function HasAnalysisResult(ByVal mimelioAData As IDictionary(Of Guid, DebtHelpInfo)) As Boolean
        ' With no dictionary there is no result.
        If IsNothing(mimelioAData) Then
            Return False
        End If

        If Not IsNothing(mimelioAData.FirstOrDefault(Function(pair) pair.Key = debtId)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Заполняет переменную самой последней актуальной записью по ключу
    ''' </summary>
    ''' <param name="mimelioAData">Коллекция данных оценки по имеющимся ключам,
    ''' где ключ - ГУИД записи в таблице deptorsdebt, а значение - данные с сайта mimelio.ru</param>
    Private Sub FillAnalysisResult(ByVal mimelioAData As IDictionary(Of Guid, DebtHelpInfo))
        ' Takes the entry for debtId, which must exist. A point in its price becomes a comma, and
        ' the price is stored in analyse_price when it parses as Double under the current culture,
        ' e.g. "1500.50" becomes "1500,50", which parses to 1500.5 where the decimal separator is
        ' a comma. The JSON is then rewritten and the hash and revision reset.
        analyseData = mimelioAData.FirstOrDefault(Function(pair) pair.Key = debtId).Value

        analyseData.MimelioPrice = analyseData.MimelioPrice.Replace(".", ",")
        Dim price As Double = 0.0
        If Double.TryParse(analyseData.MimelioPrice, price) Then
            debtRow.analyse_price = CStr(price)
        End If

        debtRow.analyse_data = JsonConvert.SerializeObject(analyseData)
        debtRow.analyse_request_hash = String.Empty
        debtRow.analyse_revision = 0
    End Sub

    ''' <summary>
    ''' Renders a result. When called off the UI thread, it re-invokes itself through
    ''' ShowAnalysisResultHandler on priceBox's thread. The result must not be Nothing, since its
    ''' description and price are read directly. The extended link becomes visible when the result
    ''' carries a URL.
    ''' </summary>
    Private Sub ShowAnalysisResult(ByVal browser As WebBrowser, ByVal priceBox As TextBox, ByVal extendedLink As LinkLabel, ByVal result As DebtHelpInfo)
        If priceBox.InvokeRequired Then
            priceBox.Invoke(New ShowAnalysisResultHandler(AddressOf ShowAnalysisResult), New Object() {browser, priceBox, extendedLink, result})
        Else
            If Not IsNothing(result) AndAlso Not String.IsNullOrEmpty(result.MimelioUrl) Then
                lnkMimelioExtended.Visible = True
            End If
            Dim viewHtml As String =
                    String.Format("<html><meta charset=""utf-8"" /><body><style>{0}</style><div>{1}</div></body></html>",
                                  AnalyticStyle, result.ShortDescription)

            ' OpenNew clears the document before the fragment is written, so earlier text is
            ' replaced.
            browser.Document.OpenNew(False)
            browser.Document.Write(viewHtml)

            priceBox.Text = result.MimelioPrice
        End If
    End Sub

    ''' <summary>
    ''' Delegate matching ShowAnalysisResult, used for the Invoke call.
    ''' </summary>
    Private Delegate Sub ShowAnalysisResultHandler(ByVal browser As WebBrowser, ByVal priceBox As TextBox, ByVal extendedLink As LinkLabel, ByVal result As DebtHelpInfo)

    ''' <summary>
    ''' Both links open the configured analytics link through the shell's default handler.
    ''' </summary>
    Private Sub lnkMimelioComments_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkMimelioComments.LinkClicked, lnkMimelioDebtAnalyse.LinkClicked
        Process.Start(Settings.Instance.ALinkAnalytics)
    End Sub

    ''' <summary>
    ''' Opens the result's own URL only when a result with a non-empty URL is present.
    ''' </summary>
    Private Sub lnkMimelioExtended_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkMimelioExtended.LinkClicked
        If Not IsNothing(analyseData) AndAlso Not String.IsNullOrEmpty(analyseData.MimelioUrl) Then
            Process.Start(analyseData.MimelioUrl)
        End If
    End Sub
End Class
End Namespace
