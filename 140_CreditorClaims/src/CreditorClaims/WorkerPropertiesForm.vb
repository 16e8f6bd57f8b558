' Edits one worker record tied to a debtor. The worker comes from one of three places: loaded from
' the store by id, copied from a clipboard worker object, or started as a blank row. The
' constructors store the ids and flags and then call Fill, which picks the source, so Fill must
' run only after those fields are set. Each edit to a validated box re-runs Validated to enable
' the buttons. Ok checks enterprise permission and then creates or updates the record. Continue
' creates a new worker and resets the form for the next one. Both save paths may send a
' worker-created statistic when the linked manager procedure has one of four types.
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class WorkerPropertiesForm

#Region "Constructor"
    ''' <summary>
    ''' Text still holds the designer title here, because the overloads change it in Fill only after
    ''' this constructor returns, so the screen view is reported under that title.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    ''' <summary>
    ''' Passing Nothing as iWorkerID opens the form for a new worker; any other id loads that worker
    ''' from the store.
    ''' </summary>
    Public Sub New( _
        ByVal iWorkerID As Guid, _
        ByVal iDeptorID As Guid, _
        ByVal bIsCompanyOfficial As Boolean, _
        ByVal iManProcId As Guid)

        Me.New()

        _deptorID = iDeptorID
        ' For a Guid, Nothing is Guid.Empty, so an empty id sets the new-worker flag.
        _isNewWorker = iWorkerID = Nothing
        _workerID = iWorkerID
        _isCompanyOfficial = bIsCompanyOfficial

        _managerProcedureID = iManProcId

        Fill()
    End Sub

    ''' <summary>
    ''' A clipboard worker is not treated as new, yet Ok still saves it with Create, using a fresh
    ''' row that carries the object's ID.
    ''' </summary>
    Public Sub New( _
            ByVal objWorker As App.ContractValidation.ClipboardDebtorWorker, _
            ByVal iDeptorID As Guid, _
            ByVal bIsCompanyOfficial As Boolean, _
            ByVal iManProcId As Guid)

        Me.New()

        _deptorID = iDeptorID
        _workerID = objWorker.ID
        _isNewWorker = False

        _worker = objWorker

        _isCompanyOfficial = bIsCompanyOfficial

        _managerProcedureID = iManProcId

        Fill()
    End Sub
#End Region

#Region "Var"
    ''' <summary>
    ''' Holds the single Worker row, at index 0, that Ok and Continue write into; it stays Nothing
    ''' in the clipboard case until Ok builds it.
    ''' </summary>
    Private _ds As WorkerDS

    Private _deptorID As Guid
    Private _workerID As Guid

    Private _isNewWorker As Boolean
    Private _isCompanyOfficial As Boolean

    ''' <summary>
    ''' When set, Fill reads the field values from this object, and Ok builds a new dataset instead
    ''' of reusing _ds.
    ''' </summary>
    Private _worker As App.ContractValidation.ClipboardDebtorWorker = Nothing

    Private ReadOnly _project As GARTARO.Domain.ProjectGroup

    ''' <summary>
    ''' Guid.Empty skips the manager procedure lookup, so no statistic is sent.
    ''' </summary>
    Private ReadOnly _managerProcedureID As Guid
#End Region

#Region "Sub Fill"
    ''' <summary>
    ''' Branches in priority order: the clipboard object first, then a blank row for a new worker,
    ''' then loading by id. It then sets the button state that txt_TextChanged maintains afterwards.
    ''' </summary>
    Private Sub Fill()
        If _worker IsNot Nothing Then
            txtFirstName.Text = _worker.FirstName
            txtLastName.Text = _worker.LastName
            txtMiddleName.Text = _worker.MiddleName
            txtPosition.Text = _worker.Position

            cbIsMemberAssembly.Checked = _worker.IsAssemblyMember

            ' A Date compared with Nothing tests against Date.MinValue, so an unset date leaves
            ' its box empty instead of showing that minimum date.
            If _worker.DateNotification <> Nothing Then
                txtNotification_Date.Text = _worker.DateNotification
            End If

            If _worker.OrderDate <> Nothing Then
                txtOrder_Date.Text = _worker.OrderDate
            End If

        Else

            If _isNewWorker Then
                Me.Text = "Свойства работника — Новый работник"
                _ds = New WorkerDS

                Dim newR As WorkerDS.WorkerRow = BO.WorkerBO.NewWorkerRow(_ds)

                _ds.Worker.AddWorkerRow(newR)
            Else

                FillByWorker()

            End If
        End If

        txtLastName.Select()

        btnOk.Enabled = Validated()
        ' Continue is offered only for new or clipboard workers and starts disabled, so only a
        ' later text change can enable it.
        btnContinue.Visible = _isNewWorker OrElse _worker IsNot Nothing
        btnContinue.Enabled = False

    End Sub

    ''' <summary>
    ''' Assumes the lookup returns at least one row, because index 0 is read without a count check.
    ''' The title is built from the stored last and first names.
    ''' </summary>
    Private Sub FillByWorker()

        btnContinue.Visible = False

        _ds = BO.WorkerBO.GetById(_workerID, Nothing)

        Dim row As WorkerDS.WorkerRow = _ds.Worker(0)

        Me.Text = "Свойства работника — " & FullName2(StringDBValue(row, "lastname"), StringDBValue(row, "firstname"))

        txtLastName.Text = StringDBValue(row, "lastname")
        txtFirstName.Text = StringDBValue(row, "firstname")
        txtMiddleName.Text = StringDBValue(row, "middlename")

        txtNotification_Date.Text = StringDBValue(row, "date_notification", DBTypeEnum.Date)
        txtOrder_Date.Text = StringDBValue(row, "order_date", DBTypeEnum.Date)
        txtOrder_Number.Text = StringDBValue(row, "order_number", DBTypeEnum.String)
        txtPosition.Text = StringDBValue(row, "position", DBTypeEnum.String)

        cbIsMemberAssembly.Checked = BoolDBValue(row, "is_member_assembly")
    End Sub
#End Region

#Region "Function Validated"
    ''' <summary>
    ''' Last and first name are required and middle name is always marked valid. Each date box is
    ''' checked by ValidateDate with False passed. Order number and position are not checked, so
    ''' they never block saving.
    ''' </summary>
    Private Function Validated() As Boolean

        Dim vc As New ValidationContext(tipValidation)

        vc.ValidateRequired(txtLastName)
        vc.ValidateRequired(txtFirstName)
        vc.MarkValid(txtMiddleName)
        vc.ValidateDate(txtNotification_Date, False)
        vc.ValidateDate(txtOrder_Date, False)

        Return vc.Validated
    End Function
#End Region

#Region "Sub txt_TextChanged"
    ''' <summary>
    ''' Wired only to the five validated boxes; edits to order number, position or the checkbox do
    ''' not change button state.
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                txtNotification_Date.TextChanged, _
                txtOrder_Date.TextChanged, _
                txtLastName.TextChanged, _
                txtMiddleName.TextChanged, _
                txtFirstName.TextChanged

        Dim bIsValid As Boolean = Validated()

        btnOk.Enabled = bIsValid

        ' The Enter key target follows the state: Continue when the form is valid and the worker
        ' is new, Ok when it is valid otherwise, and Cancel when it is invalid. A clipboard worker
        ' is not new, so its Continue button stays disabled.
        If bIsValid AndAlso _isNewWorker Then
            btnContinue.Enabled = True
            If btnContinue.Enabled Then
                Me.AcceptButton = btnContinue
            End If
        Else
            btnContinue.Enabled = False
            If bIsValid Then
                Me.AcceptButton = btnOk
            Else
                Me.AcceptButton = btnCancel
            End If
        End If

    End Sub
#End Region

#Region "Sub btnOk_Click"
    ''' <summary>
    ''' Works in two phases: a permission check with its own error handling, then copying the boxes
    ''' into the row and saving.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Cursor = Cursors.WaitCursor

        Try
            ' Only enterprise builds check the current user against the project group of the
            ' manager procedure, asking for Create on a new worker and Update otherwise.
            If Common.g_IsEnterprise Then
                Dim project As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_managerProcedureID)

                Dim isAccessAvailable As Boolean = False
                If _isNewWorker Then
                    isAccessAvailable = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, project, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                Else
                    isAccessAvailable = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, project, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                End If
                If Not isAccessAvailable Then
                    MessageBox.Show(GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel)
                    ' Setting DialogResult to None keeps the dialog open. The cursor is reset by
                    ' hand because this Try has no Finally.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.DialogResult = Windows.Forms.DialogResult.None
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        Try
            Dim row As WorkerDS.WorkerRow

            ' A loaded or new worker reuses row 0 of _ds. A clipboard worker gets a fresh dataset
            ' whose new row takes the clipboard worker's id.
            If _worker Is Nothing Then
                row = _ds.Worker(0)
            Else
                _ds = New WorkerDS

                Dim newR As WorkerDS.WorkerRow = BO.WorkerBO.NewWorkerRow(_ds)

                newR.worker_id = _worker.ID

                _ds.Worker.AddWorkerRow(newR)

                row = newR

            End If

            Dim dt As WorkerDS.WorkerDataTable = _ds.Worker

            ' Names are trimmed. Dates and the checkbox are passed as text with a type tag, for
            ' example CStr(True) gives "True" for the Boolean column.
            SetDbValue(row, "lastname", txtLastName.Text.Trim)
            SetDbValue(row, "firstname", txtFirstName.Text.Trim)
            SetDbValue(row, "middlename", txtMiddleName.Text.Trim)

            SetDbValue(row, "deptor_id", Util.FormatGuid(_deptorID), DBTypeEnum.Guid)

            SetDbValue(row, "date_notification", txtNotification_Date.Text, DBTypeEnum.Date)
            SetDbValue(row, "order_date", txtOrder_Date.Text, DBTypeEnum.Date)
            SetDbValue(row, "order_number", txtOrder_Number.Text)

            SetDbValue(row, "position", txtPosition.Text)

            SetDbValue(row, "is_member_assembly", CStr(cbIsMemberAssembly.Checked), DBTypeEnum.Boolean)

            ' New and clipboard workers are inserted; only a worker loaded by id is updated.
            If _isNewWorker Or _worker IsNot Nothing Then

                BO.WorkerBO.Create(_ds)

                Dim mpdsMngPr As ManagerProcedureDS = Nothing
                Dim mprowMngPr As ManagerProcedureDS.ManagerProcedureRow = Nothing
                ' The statistic is sent only when a procedure id was given, its row exists, and
                ' its procedure_id is one of the four listed types.
                If _managerProcedureID <> Guid.Empty Then
                    mpdsMngPr = BO.ManagerProcedureBO.GetByManProcId(_managerProcedureID)
                    If mpdsMngPr.ManagerProcedure.Count > 0 Then
                        mprowMngPr = mpdsMngPr.ManagerProcedure(0)
                        If New Guid() {DBCommon.GetGuid(ManagerProcedureType.ObservationNew), DBCommon.GetGuid(ManagerProcedureType.AbsentDebtorNew), _
                            DBCommon.GetGuid(ManagerProcedureType.ExternalManagementNew), DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew)}.Contains(mprowMngPr.procedure_id) Then
                            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.WorkersCreate, Nothing)
                        End If
                    End If
                End If

            Else
                BO.WorkerBO.Update(_ds)
            End If

        Catch exp As Exception
            Alert.ShowErrorBox(exp)
            ' The dialog stays open so the user can correct the input; Finally restores the cursor
            ' on every path.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub
#End Region

#Region "Sub btnContinue_Click"
    ''' <summary>
    ''' Saves with Create, then prepares the form for another entry. The permission check runs
    ''' before the wait cursor is set, so its early exits need no cursor reset.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        Dim project As GARTARO.Domain.ProjectGroup
        Dim isAccessAvailable As Boolean = True
        If Common.g_IsEnterprise Then
            Try
                project = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_managerProcedureID)

                If _isNewWorker Then
                    isAccessAvailable = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, project, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                Else
                    isAccessAvailable = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, project, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                End If
                If Not isAccessAvailable Then
                    MessageBox.Show(GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel)
                    Exit Sub
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Exit Sub
            End Try
        End If

        Me.Cursor = Cursors.WaitCursor

        Try

            Dim row As WorkerDS.WorkerRow


            row = _ds.Worker(0)

            Dim dt As WorkerDS.WorkerDataTable = _ds.Worker

            SetDbValue(row, "lastname", txtLastName.Text.Trim)
            SetDbValue(row, "firstname", txtFirstName.Text.Trim)
            SetDbValue(row, "middlename", txtMiddleName.Text.Trim)

            SetDbValue(row, "deptor_id", Util.FormatGuid(_deptorID), DBTypeEnum.Guid)

            SetDbValue(row, "date_notification", txtNotification_Date.Text, DBTypeEnum.Date)
            SetDbValue(row, "order_date", txtOrder_Date.Text, DBTypeEnum.Date)
            SetDbValue(row, "order_number", txtOrder_Number.Text)

            SetDbValue(row, "position", txtPosition.Text)

            SetDbValue(row, "is_member_assembly", CStr(cbIsMemberAssembly.Checked), DBTypeEnum.Boolean)

            BO.WorkerBO.Create(_ds)

            Dim mpdsMngPr As ManagerProcedureDS = Nothing
            Dim mprowMngPr As ManagerProcedureDS.ManagerProcedureRow = Nothing
            If _managerProcedureID <> Guid.Empty Then
                mpdsMngPr = BO.ManagerProcedureBO.GetByManProcId(_managerProcedureID)
                If mpdsMngPr.ManagerProcedure.Count > 0 Then
                    mprowMngPr = mpdsMngPr.ManagerProcedure(0)
                    If New Guid() {DBCommon.GetGuid(ManagerProcedureType.ObservationNew), DBCommon.GetGuid(ManagerProcedureType.AbsentDebtorNew), _
                        DBCommon.GetGuid(ManagerProcedureType.ExternalManagementNew), DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew)}.Contains(mprowMngPr.procedure_id) Then
                        CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.WorkersCreate, Nothing)
                    End If
                End If
            End If


            ' A new worker gets a fresh blank row, so the next save inserts a separate record
            ' instead of reusing the one just created.
            If _isNewWorker Then
                Me.Text = "Свойства работника — Новый работник"
                _ds = New WorkerDS

                Dim newR As WorkerDS.WorkerRow = BO.WorkerBO.NewWorkerRow(_ds)

                _ds.Worker.AddWorkerRow(newR)
            Else
                FillByWorker()
            End If

            txtLastName.Select()

            btnOk.Enabled = Validated()
            btnContinue.Enabled = Validated()

            ' Each cleared box raises txt_TextChanged. With the names empty, Validated fails, so
            ' Ok and Continue end up disabled and Cancel becomes the accept button.
            txtLastName.Text = ""
            txtFirstName.Text = ""
            txtMiddleName.Text = ""
            txtNotification_Date.Text = ""
            txtOrder_Date.Text = ""
            txtOrder_Number.Text = ""
            txtPosition.Text = ""
            cbIsMemberAssembly.Checked = False

        Catch exp As Exception
            Alert.ShowErrorBox(exp)
            Me.DialogResult = Windows.Forms.DialogResult.None
            ' On failure the typed values are kept and the dialog stays open, so the user can
            ' retry.
            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

#End Region

End Class
End Namespace
