' Dialog that creates or edits one assembly representative record for a procedure, held as the
' single row of an AssemblyRepresentativeDS. Init either builds a fresh row or loads an existing
' one by id, and in enterprise mode it also looks up the procedure's project group. On Load, the
' text boxes and status list are filled from that row, and name or status changes re-run
' validation to enable OK. OK checks permission, copies the fields back with BeforeSave, persists
' through AssemblyRepresentativeBO and exposes the affected id through ModificationId.
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.Controls
Imports GARTARO.Common.CS
Imports OBVEVO.Data.DBCommon
Imports GARTARO.Common
Imports GARTARO.UserPermission
Imports GARTARO.Domain

Namespace CreditorClaims
Partial Public Class RepresentativeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both kinds count as procedure operations for IsProcedure; only CreateInProc builds a new row
    ''' instead of loading one.
    ''' </summary>
    Public Enum OperationKind
        CreateInProc = 0
        EditInProc = 1
    End Enum

#Region "Public properties"
    Private _manProcId As Guid
    Public ReadOnly Property ManProcId() As Guid
        Get
            Return _manProcId
        End Get
    End Property

    Private _operation As OperationKind
    Public ReadOnly Property Operation() As OperationKind
        Get
            Return _operation
        End Get
    End Property

    Public ReadOnly Property IsCreate() As Boolean
        Get
            Return Operation = OperationKind.CreateInProc
        End Get
    End Property

    Public ReadOnly Property IsProcedure() As Boolean
        Get
            Return Operation = OperationKind.CreateInProc OrElse Operation = OperationKind.EditInProc
        End Get
    End Property

    Public ReadOnly Property IsFormEmpty() As Boolean
        Get
            Return (txtName.Text = String.Empty Or txtName.Text = "Участник собрания пока не известен") AndAlso txtPassport.Text <> String.Empty AndAlso txtAddress.Text <> String.Empty AndAlso txtDoverenost.Text <> String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Stays Guid.Empty until OK saves, then holds the id returned by Create or, for an edit, the
    ''' row's repr_id, so a caller can read it after a DialogResult of OK.
    ''' </summary>
    Private _modificationId As Guid = Guid.Empty
    Public ReadOnly Property ModificationId() As Guid
        Get
            Return _modificationId
        End Get
    End Property

    Private _reprDS As AssemblyRepresentativeDS
    Public ReadOnly Property ReprDS() As AssemblyRepresentativeDS
        Get
            Return _reprDS
        End Get
    End Property

    Private _projectGroup As ProjectGroup

    ''' <summary>
    ''' Assumes the dataset holds at least one representative row; Init adds one on create, and on
    ''' edit it relies on GetByID returning the row.
    ''' </summary>
    Public ReadOnly Property Row() As AssemblyRepresentativeDS.AssemblyRepresentativeRow
        Get
            Return ReprDS.AssemblyRepresentative.Rows(0)
        End Get
    End Property

#End Region

    Public Sub New(ByVal kind As OperationKind, ByVal reprId As Guid, ByVal procId As Guid)
        MyBase.New()
        Call Init(kind, reprId, procId)
    End Sub

    Public Sub New(ByVal kind As OperationKind, ByVal reprId As Guid, ByVal procId As Guid, ByVal parentProcId As Guid)
        MyBase.New()
        Call Init(kind, reprId, procId)
    End Sub

    ''' <summary>
    ''' Sets the operation and procedure id that IsCreate, FillControls and the permission check
    ''' later read, so it must run before the form loads. On create, reprId is ignored and a row
    ''' from NewAssemblyRepresentativeRow is added to a fresh dataset; on edit, the dataset comes
    ''' from GetByID(reprId).
    ''' </summary>
    Private Sub Init(ByVal kind As OperationKind, ByVal reprId As Guid, ByVal procId As Guid)
        InitializeComponent()
        _operation = kind
        _manProcId = procId

        If IsCreate Then
            _reprDS = New AssemblyRepresentativeDS
            _reprDS.AssemblyRepresentative.AddAssemblyRepresentativeRow(AssemblyRepresentativeBO.NewAssemblyRepresentativeRow(_reprDS))
        Else
            _reprDS = AssemblyRepresentativeBO.GetByID(reprId)
        End If

        ' _projectGroup is filled only in enterprise mode, the only mode in which BtnOk_Click
        ' passes it to the permission checker.
        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(procId)
        End If
    End Sub

    ''' <summary>
    ''' On create, the name gets the placeholder text and no status is selected; on edit, each text
    ''' box is filled from its column only while the box is still empty and the column is not null.
    ''' </summary>
    Private Sub FillControls()
        ShapeComboBoxStatus()

        If IsCreate Then
            LinkReprNameEmptyClick()
            ShowMessage(Nothing, "", False, False)
        Else
            If String.IsNullOrEmpty(txtName.Text) Then
                If Not Row.IsnameNull() Then
                    txtName.Text = Row.name
                End If

                StringDBValue(Row, "name", DBTypeEnum.String)
            End If

            If String.IsNullOrEmpty(txtPassport.Text) Then
                If Not Row.IspassportNull() Then
                    txtPassport.Text = Row.passport
                End If

                StringDBValue(Row, "passport", DBTypeEnum.String)
            End If

            If String.IsNullOrEmpty(txtAddress.Text) Then
                If Not Row.IsaddressNull() Then
                    txtAddress.Text = Row.address
                End If

                StringDBValue(Row, "address", DBTypeEnum.String)
            End If

            If String.IsNullOrEmpty(txtDoverenost.Text) Then
                If Not Row.IsdocumentNull() Then
                    txtDoverenost.Text = Row.document
                End If

                StringDBValue(Row, "document", DBTypeEnum.String)
            End If

            ' Status, read with 0 as the default, and custom_status are merged into one display
            ' text. If that text is a listed item it is selected; otherwise it is typed into the
            ' combo box, so a custom status survives editing.
            Dim status As Integer = IntDBValue(Row, "status", 0)
            Dim custom_status As String = StringDBValue(Row, "custom_status", DBTypeEnum.String)
            Dim cmbStatus As String = AssemblyRepresentativeBO.GetTextStatus(status, custom_status)

            If (cmbReprStatus.Items.Contains(cmbStatus)) Then
                cmbReprStatus.SelectedItem = cmbStatus
            Else
                cmbReprStatus.Text = cmbStatus
            End If
        End If


        ' The status validation panel is forced visible only on Windows XP; elsewhere it keeps its
        ' designer setting.
        If WinVersion.GetWindowsVersion() = WinVersion.WindowVersion.XP Then
            pvReprStatus.Visible = True
        End If

        ' Runs after filling, so OK starts disabled whenever the name or status is missing.
        btnOk.Enabled = IsDataValid()
    End Sub

    ''' <summary>
    ''' Lists three status texts only for procedure operations, which covers both OperationKind
    ''' values; other statuses can still appear as typed text from FillControls.
    ''' </summary>
    Private Sub ShapeComboBoxStatus()
        If IsProcedure Then
            cmbReprStatus.Items.Add(AssemblyRepresentativeBO.GetTextStatus(StatusRepr.Uchastvuet, ""))
            cmbReprStatus.Items.Add(AssemblyRepresentativeBO.GetTextStatus(StatusRepr.Peredal_golos, ""))
            cmbReprStatus.Items.Add(AssemblyRepresentativeBO.GetTextStatus(StatusRepr.Uchastvuet_v_vot, ""))
        End If
    End Sub

    Private Sub LinkReprNameEmptyClick()
        txtName.Text = "Участник собрания пока не известен"
    End Sub

    ''' <summary>
    ''' Must follow BeforeSave so the row carries the edited values.
    ''' </summary>
    Private Sub SaveData()
        If IsCreate Then
            _modificationId = AssemblyRepresentativeBO.Create(ReprDS)
        Else
            AssemblyRepresentativeBO.Update(ReprDS)
            _modificationId = Row.repr_id
        End If
    End Sub

    ''' <summary>
    ''' Copies the fields into the row FillControls read them from; a status text of no listed
    ''' status is kept as the custom status.
    ''' </summary>
    Private Sub BeforeSave()
        SetDbValue(Row, "name", txtName.Text, DBTypeEnum.String)
        SetDbValue(Row, "passport", txtPassport.Text, DBTypeEnum.String)
        SetDbValue(Row, "address", txtAddress.Text, DBTypeEnum.String)
        SetDbValue(Row, "document", txtDoverenost.Text, DBTypeEnum.String)
        ' GetStatus maps the displayed text back to a StatusRepr. The custom text is stored only
        ' when it maps to Иной and is cleared otherwise, so FillControls later rebuilds the same
        ' text through GetTextStatus.
        Dim status As StatusRepr = AssemblyRepresentativeBO.GetStatus(cmbReprStatus.Text)
        SetDbValue(Row, "status", CInt(status).ToString(), DBTypeEnum.Integer)
        SetDbValue(Row, "custom_status", If(status = StatusRepr.Иной, cmbReprStatus.Text, String.Empty), DBTypeEnum.String)
    End Sub

    ''' <summary>
    ''' Requires a non-empty name and status. The status result also drives the pvReprStatus marker,
    ''' and Validated reports the combined outcome for the context built on tolValidation.
    ''' </summary>
    Private Function IsDataValid() As Boolean
        Dim context = New OBVEVO.Common.Validation.ValidationContext(Me.tolValidation)
        context.ValidateRequired(Me.txtName, -1, False)
        pvReprStatus.ControlValidate(context.ValidateRequired(Me.cmbReprStatus, -1, False))
        Return context.Validated
    End Function

#Region "Control event handlers"
    Private Sub FormRepresemtative_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        FillControls()
    End Sub

    Private Sub cmbReprStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbReprStatus.SelectedIndexChanged
        Dim status As StatusRepr = AssemblyRepresentativeBO.GetStatus(cmbReprStatus.Text)

        Select Case status
            Case StatusRepr.Net_Svedeniy
            Case StatusRepr.Peredal_golos
            Case StatusRepr.Prisoedinilsya
            Case StatusRepr.Uchastvuet
            Case StatusRepr.Uchastvuet_v_vot
            Case StatusRepr.Proigral_Vibori
            Case StatusRepr.Sniat_targ_upravlyausheho
            Case StatusRepr.Konkursn_nabludateli
            Case StatusRepr.Vremen_uprav_n_sobran_kreditorov
        End Select
        ' A status change re-runs validation; name edits do the same in txtName_TextChanged.
        btnOk.Enabled = IsDataValid()
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.TextChanged
        btnOk.Enabled = IsDataValid()
    End Sub

    ''' <summary>
    ''' In enterprise mode, Create or Update permission is checked for the current user in the
    ''' procedure's project group. A denial, or any exception during that check, shows the access
    ''' warning and returns with the form still open and nothing saved. Otherwise the row is filled
    ''' and saved, and the form closes with DialogResult OK.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Try
            If Common.g_IsEnterprise Then
                Dim isAvailable = False
                If IsCreate Then
                    isAvailable = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                Else
                    isAvailable = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                End If

                If Not isAvailable Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try
        BeforeSave()
        SaveData()
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Closes without saving or setting DialogResult.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Overwrites any typed name with the placeholder, which then passes the required-name check
    ''' through txtName_TextChanged.
    ''' </summary>
    Private Sub LinkReprEmpty_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkReprEmpty.LinkClicked
        LinkReprNameEmptyClick()
    End Sub

    Private Sub ShowMessage(ByVal ctrl As Control, ByVal message As String, Optional ByVal isError As Boolean = False, Optional ByVal isInfo As Boolean = False)
    End Sub
#End Region

End Class
End Namespace
