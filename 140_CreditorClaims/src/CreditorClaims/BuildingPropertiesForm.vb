' A dialog for creating or editing one construction object (a building) within a procedure, kept
' as the single row of a typed dataset. The constructor records the procedure, the building id and
' whether the building is new. Load creates or fetches that row and copies it into the controls.
' OK runs a permission check, copies the controls back into the row, asks before accepting a
' duplicate number and then creates or updates the building. The id of a created building is then
' readable through NewBuildingID.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.Util

Namespace CreditorClaims
Public Class BuildingPropertiesForm

    Private procId As Guid = Guid.Empty
    Private newId As Guid = Guid.Empty
    Private dataset As BuildingDS
    Private newObject As Boolean = True
    Private IsCurrentUserHasAccess As Boolean = True
    Private ReadOnly projectGroup As GARTARO.Domain.ProjectGroup

    ''' <summary>
    ''' For an existing building this is the id passed to the constructor; for a new one it is
    ''' Guid.Empty until Save stores the id returned by Create.
    ''' </summary>
    Public ReadOnly Property NewBuildingID() As Guid
        Get
            Return newId
        End Get
    End Property

    ''' <summary>
    ''' Reads the first row of the Building table, so it is usable only after Form_Load has filled
    ''' the dataset.
    ''' </summary>
    Private ReadOnly Property BuildingRow() As BuildingDS.BuildingRow
        Get
            Return dataset.Building(0)
        End Get
    End Property

    ''' <summary>
    ''' Private, so the form is always built through the public constructor with a procedure id.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        'Добавьте все инициализирующие действия после вызова InitializeComponent().
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' An omitted buildingId becomes Guid.Empty, which marks the building as new; any other id
    ''' means an existing building is loaded for editing.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, Optional ByVal buildingId As Guid = Nothing)
        Me.New()

        Me.procId = manProcId
        Me.newId = buildingId
        Me.newObject = (buildingId = Guid.Empty)
        IsCurrentUserHasAccess = UserProcedureBO.CheckUserProcedure(
            WorkspaceState.CurrentUser.Id,
            manProcId)

        ' projectGroup is set only in enterprise mode; the OK handler reads it only under the same
        ' flag.
        If g_IsEnterprise Then
            projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(procId)
        End If
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A new row gets the procedure id and the next free number for that procedure before
        ' binding, so the number box starts filled.
        If newObject Then
            dataset = New BuildingDS()
            Dim brow As BuildingDS.BuildingRow = BuildingBO.NewBuildingRow(dataset)
            DBCommon.SetDbValue(brow, "manproc_id", Util.FormatGuid(procId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(brow, "number", CStr(BuildingBO.GetNextBuildingNumber(procId)), DBCommon.DBTypeEnum.Integer)
            dataset.Building.AddBuildingRow(brow)
            tbName.Select()
        Else
            'Запрашиваем данные из БД
            dataset = BuildingBO.GetById(newId)
        End If

        BindControls()

        Me.Text = "Свойства объекта строительства — " + CStr(IIf(newObject, "Новый объект", BuildingRow.name))
        ' Sets the OK button for the initial values, because no TextChanged event has fired yet.
        btnOK.Enabled = ValidateFields()
    End Sub

    ''' <summary>
    ''' Only number, name and postal index are validated, so region, city and address edits need not
    ''' re-run the check.
    ''' </summary>
    Private Sub CommonField_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbName.TextChanged, tbNumber.TextChanged, txtPostIndex1.TextChanged
        btnOK.Enabled = ValidateFields()
    End Sub

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                   WorkspaceState.CurrentUser,
                   projectGroup,
                   GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                ' Resetting DialogResult to None keeps the dialog open instead of closing it with
                ' the button's result.
                DialogResult = Windows.Forms.DialogResult.None
                Return
            End If

            Cursor = Cursors.WaitCursor
            ' The row must hold the typed number before the duplicate check, which reads it from
            ' the row.
            SaveToDataset()
            If BuildingBO.IsBuildingNumberExists(BuildingRow.number, procId, BuildingRow.building_id) Then
                ' A duplicate number is allowed if the user confirms; declining keeps the dialog
                ' open for editing.
                If Alert.YesNo(Me, "Объект строительства с таким номером п/п уже есть в данной процедуре. Продожить создание?") Then
                    Save()
                Else
                    DialogResult = Windows.Forms.DialogResult.None
                End If
            Else
                Save()
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            DialogResult = Windows.Forms.DialogResult.None
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Save()
        If newObject Then
            newId = BuildingBO.Create(dataset, Nothing)
        Else
            BuildingBO.Update(dataset)
        End If
    End Sub

    Private Sub BindControls()
        Dim brow As BuildingDS.BuildingRow = BuildingRow
        tbNumber.Text = DBCommon.StringDBValue(brow, "number", DBCommon.DBTypeEnum.String)
        tbName.Text = brow.name
        txtPostIndex1.Text = DBCommon.StringDBValue(brow, "post_index", DBCommon.DBTypeEnum.String)
        ' The region list is filled here, and the stored province is then assigned as text, so a
        ' value missing from the list still appears.
        cbRegion1.Items.AddRange(
            RegionAddressDictionary.AllAddressRegion.Select(
                Function(regionInfo) regionInfo.Name).ToArray())
        cbRegion1.Text = DBCommon.StringDBValue(brow, "province", DBCommon.DBTypeEnum.String)
        txtCity1.Text = DBCommon.StringDBValue(brow, "city", DBCommon.DBTypeEnum.String)
        txtAddress1.Text = DBCommon.StringDBValue(brow, "address", DBCommon.DBTypeEnum.String)
    End Sub

    ''' <summary>
    ''' Number must be an integer from 1 up, so "0" or "abc" fails and "12" passes; name is required
    ''' and the postal index is checked. Results show through tpValidation.
    ''' </summary>
    Private Function ValidateFields() As Boolean
        Dim validator As Validation.ValidationContext = New Validation.ValidationContext(tpValidation)
        validator.ValidateRequired(tbNumber, -1, False)
        validator.ValidateInteger(tbNumber, 1, Integer.MaxValue)
        validator.ValidateRequired(tbName, -1, False)
        validator.ValidatePostIndex(txtPostIndex1)
        Return validator.Validated
    End Function

    ''' <summary>
    ''' Copies every editable control into the row, with the number text stored as an integer.
    ''' </summary>
    Private Sub SaveToDataset()
        Dim brow As BuildingDS.BuildingRow = BuildingRow
        DBCommon.SetDbValue(brow, "number", tbNumber.Text, DBCommon.DBTypeEnum.Integer)
        DBCommon.SetDbValue(brow, "name", tbName.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(brow, "post_index", txtPostIndex1.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(brow, "province", cbRegion1.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(brow, "city", txtCity1.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(brow, "address", txtAddress1.Text, DBCommon.DBTypeEnum.String)
    End Sub

    Private Sub lnkCopyFullAddress_LinkClicked(
        ByVal sender As Object,
        ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCopyFullAddress.LinkClicked

    End Sub

End Class
End Namespace
