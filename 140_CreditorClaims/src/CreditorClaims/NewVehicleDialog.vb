' A dialog that records a vehicle against the procedure held in _manProcId. When the debtor is
' physical, the vehicle is stored as a MovableItem through a personal-property controller;
' otherwise it is stored as a row in the item list. Every change to a validated text box re-runs
' ValidateInput, which turns OK and Continue on or off together. On load, the next item number is
' proposed for non-physical debtors. OK saves the vehicle, and for physical debtors it also moves
' the main view to the personal item list. Continue saves, clears the text boxes and proposes a
' new number, so several vehicles can be entered one after another.
Imports OBVEVO.Common
Imports OBVEVO.Common.Util
Imports OBVEVO.Data
Imports OBVEVO.Domain.PersonalProperty
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase
Imports System.Windows.Forms
Imports OBVEVO.Data.BO
Imports System.IO
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports GARTARO.PersonalProperty.Core
Imports OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization

Namespace CreditorClaims
Public Class NewVehicleDialog
    ''' <summary>
    ''' Stays Guid.Empty when the parameterless constructor is used; the number lookups, the debtor
    ''' lookups and both save paths all read it.
    ''' </summary>
    Private _manProcId As Guid = Guid.Empty
    Private amaSection As OBVEVO.UI.AMASection
    Private amaController As OBVEVO.UIBase.IController

#Region " AMAState "
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs InitializeComponent through Me.New first, then switches the form to DPI scaling at a 96
    ''' DPI base before storing the procedure id.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid)
        Me.New()
        AutoScaleDimensions = New SizeF(96.0!, 96.0!)
        AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
        _manProcId = manProcId
    End Sub
    ''' <summary>
    ''' Casts the shared controller instance to MainController; CType throws if the instance is of
    ''' any other type.
    ''' </summary>
    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property
    ''' <summary>
    ''' Текущий раздел
    ''' </summary>
    Private ReadOnly Property CurrentSection() As String
        Get
            ' Converts the state's current section into the name that btnOk_Click compares with
            ' "PersonalItemList".
            Return SectionCatalog.GetSectionName(AMAState.CurrentSection)
        End Get
    End Property
#End Region

#Region " Form events "
    ''' <summary>
    ''' Validates once before any typing, so OK and Continue start in the state that matches the
    ''' empty fields.
    ''' </summary>
    Private Sub FormMailVehicle_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Input_TextChanged(Me, System.EventArgs.Empty)
        If (AMAState.IsPhysicalDeptor = False) Then
            ' Proposes the last stored number plus one; for example, a last number of 4 gives "5".
            ' For physical debtors the field is hidden and ValidateInput skips it as well.
            txtVehicleNumber.Text = CStr(ItemListBO.GetLastNumber(_manProcId, Nothing) + 1)
            txtVehicleNumber.Select()
        Else
            txtVehicleNumber.Visible = False
            lblVehicleNumber.Visible = False
        End If
    End Sub
#End Region


#Region " EventHandler "
    ''' <summary>
    ''' Only the boxes that ValidateInput checks are wired here; fields such as colour or engine
    ''' number do not trigger revalidation.
    ''' </summary>
    Private Sub Input_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOutDate.TextChanged, _
        txtRegistrationDate.TextChanged, txtModel.TextChanged, _
        txtVIN.TextChanged, txtMadeYear.TextChanged, _
        txtHorsepower.TextChanged, txtPowerKilowatt.TextChanged, txtVehicleNumber.TextChanged
        btnOk.Enabled = ValidateInput()
        btnContinue.Enabled = btnOk.Enabled
    End Sub
#End Region

    Private Function ValidateInput() As Boolean
        ' Each check below reports to this context and uses tipValidation for its messages, and
        ' Validated is read only after every check has run.
        Dim manager As New ValidationContext(tipValidation)

        If (AMAState.IsPhysicalDeptor = False) Then
            manager.ValidateRequired(txtVehicleNumber, -1, False)
            ' Accepts 1 to 32767, which is the upper limit of a 16-bit signed integer.
            manager.ValidateInteger(txtVehicleNumber, 1, 32767)
        End If

        manager.ValidateRequired(txtModel, -1, False) 'Validate Required

        manager.ValidateDate(txtRegistrationDate, False)
        manager.ValidateDate(txtOutDate, False)
        manager.ValidateDateMax(txtOutDate, Date.Now, "")
        ' Requires the registration date to come before the removal date, with a separate message
        ' shown for each box.
        manager.ValidateDateRange(txtRegistrationDate, txtOutDate, "Начальная дата должна быть меньше чем Конечная.", "Конечная дата должна быть больше чем Начальная.")

        ' The year of manufacture may not be earlier than the year of MinDate.
        manager.ValidateInteger(txtMadeYear, MinDate.Year, Integer.MaxValue)
        ' Requires exactly 17 word characters; a 16-character value, or one that contains a
        ' hyphen, is rejected.
        manager.ValidateRegEx(txtVIN, "^\w{17}$", "Введенное значение не является VIN")
        manager.ValidateDecimal(txtHorsepower, 0, Decimal.MaxValue)
        manager.ValidateDecimal(txtPowerKilowatt, 0, Decimal.MaxValue)
        Return manager.Validated
    End Function

#Region "Save data"

    ''' <summary>
    ''' Builds a single-row ItemListDS for the Transport system group and passes it to
    ''' ItemListBO.Create; only the non-physical branches of OK and Continue call it.
    ''' </summary>
    Private Sub SaveItem()
        Dim groupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.Transport)
        Dim ds As ItemListDS = New ItemListDS
        Dim dr As ItemListDS.ItemListRow = BO.ItemListBO.NewItemListRow(ds)

        dr.manproc_id = _manProcId
        ' These direct assignments fill the key columns before the row is added; the SetDbValue
        ' calls that follow write manproc_id and group_id again from formatted GUID strings.
        dr.group_id = Guid.Empty
        ds.ItemList.AddItemListRow(dr)

        DBCommon.SetDbValue(dr, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(dr, "group_id", Util.FormatGuid(groupId), DBCommon.DBTypeEnum.Guid)

        DBCommon.SetDbValue(dr, "item_number", txtVehicleNumber.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "name", txtModel.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "made_year", txtMadeYear.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "inventory_number", txtRegistrationNo.Text, DBCommon.DBTypeEnum.String)
        ' All price and sum columns are written as zero; only identifying data and the comment
        ' come from the form.
        DBCommon.SetDbValue(dr, "price_balance", 0, DBCommon.DBTypeEnum.Decimal)
        DBCommon.SetDbValue(dr, "price_permanent", 0, DBCommon.DBTypeEnum.Decimal)
        DBCommon.SetDbValue(dr, "price_estimation", 0, DBCommon.DBTypeEnum.Decimal)
        DBCommon.SetDbValue(dr, "price_sold", "0", DBCommon.DBTypeEnum.Decimal)

        ' The registration date line is always written, even when the date is empty, while the
        ' removal date line appears only when that date is filled. Every line after it is always
        ' present.
        Dim way As String = "Дата учета: " & " " & txtRegistrationDate.Text & vbCrLf
        If Not String.IsNullOrEmpty(txtOutDate.Text) Then
            way += "Дата снятия:" & " " & txtOutDate.Text & vbCrLf
        End If
        way += "Цвет: " & " " & txtColor.Text & vbCrLf _
        & "Гамма: " & " " & txtGamma.Text & vbCrLf _
        & "Номер двигателя: " & " " & txtMotor.Text & vbCrLf _
        & "Номер кузова: " & " " & txtBodyNumber.Text & vbCrLf _
        & "Номер шасси: " & " " & txtChassis.Text & vbCrLf _
        & "Номер ПТС: " & " " & txtPassrort.Text & vbCrLf _
        & "Номер свидетельства: " & " " & txtCertificate.Text & vbCrLf _
        & "Мощность (л.с./кВт): " & " " & txtHorsepower.Text & "/" & txtPowerKilowatt.Text & vbCrLf _
        & "VIN: " & " " & txtVIN.Text
        DBCommon.SetDbValue(dr, "comment", way, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(dr, "item_sum", 0, DBCommon.DBTypeEnum.Decimal)
        DBCommon.SetDbValue(dr, "tag", 0, DBCommon.DBTypeEnum.String)
        BO.ItemListBO.Create(ds, Nothing)
    End Sub
#End Region

#Region "Save movable object"

    ''' <summary>
    ''' Assembles the object that the physical-debtor path stores; it reads the same text boxes as
    ''' SaveItem but maps them to named properties.
    ''' </summary>
    Private Function CreateMovableItem() As MovableItem
        Dim power As String = String.Empty

        If (Not String.IsNullOrEmpty(txtHorsepower.Text)) Then
            power = txtHorsepower.Text
        End If
        ' Combines the two power values; "150" and "110" give "150 (110)", and a kilowatt value on
        ' its own gives "110".
        If (Not String.IsNullOrEmpty(txtPowerKilowatt.Text)) Then
            If (Not String.IsNullOrEmpty(power)) Then
                power += " (" & txtPowerKilowatt.Text & ")"
            Else
                power = txtPowerKilowatt.Text
            End If
        End If

        ' Only non-empty fields are added here, so the description can be empty, and the
        ' certificate line has no trailing line break.
        Dim description As String = String.Empty
        If (Not String.IsNullOrEmpty(txtRegistrationDate.Text)) Then
            description = "Дата учета: " & " " & txtRegistrationDate.Text & vbCrLf
        End If
        If (Not String.IsNullOrEmpty(txtOutDate.Text)) Then
            description += "Дата снятия:" & " " & txtOutDate.Text & vbCrLf
        End If
        If (Not String.IsNullOrEmpty(txtGamma.Text)) Then
            description += "Гамма: " & " " & txtGamma.Text & vbCrLf
        End If
        If (Not String.IsNullOrEmpty(txtCertificate.Text)) Then
            description += "Номер свидетельства: " & " " & txtCertificate.Text
        End If

        Dim Obj As New MovableItem()

        Obj.Name = "Легковой автомобиль"
        Obj.IsExcluded = False


        Obj.MadeYear = txtMadeYear.Text
        ' VehicleNumber receives the VIN, and GosRegNumber receives the registration number.
        Obj.VehicleNumber = txtVIN.Text
        Obj.VehicleBrand = txtModel.Text
        Obj.VehiclePassport = txtPassrort.Text
        Obj.Color = txtColor.Text
        Obj.GosRegNumber = txtRegistrationNo.Text

        Obj.ChassisNumber = txtChassis.Text
        Obj.BodyNumber = txtBodyNumber.Text
        Obj.EnginePower = power
        Obj.EngineNumber = txtMotor.Text

        Obj.Description = description
        Return Obj
    End Function
#End Region

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click

        Cursor = Cursors.WaitCursor

        ' The save path depends on the debtor record of the procedure, while the number field's
        ' visibility depends on AMAState.IsPhysicalDeptor.
        Dim manproc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcId)
        Dim deptor As DeptorDS = DeptorBO.GetById(manproc.ManagerProcedure(0).deptor_id)

        If DeptorBO.IsPhysical(deptor.Deptor(0)) Then

            Dim PropertyItem As MovableItem = CreateMovableItem()

            Dim controller As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection, Nothing)
            controller.CreateMovableObject(_manProcId, PropertyItem)

            Alert.Info(Me, "Объекты были добавлены в группу ""Транспортные средства"" раздела ""Конкурсная масса - Имущество гражданина""")

            ' Opens the section first and then its item list, after which the state is pointed at
            ' that list so the refresh below applies to the data just created.
            AMABaseController.Instance.DoCommand("MassaSection")
            AMABaseController.Instance.DoCommand("PersonalItemList")

            AMAState.CurrentSection = "PersonalItemList"
            If (CurrentSection = "PersonalItemList") Then
                AMABaseController.Instance.DoCommand("Refresh")
            End If

            ' Leaving here keeps a physical debtor's vehicle from also being written through
            ' SaveItem.
            Return
        End If

        SaveItem()

        Alert.Info(Me, "Объекты были добавлены в группу ""Транспортные средства"" раздела ""Конкурсная масса""")


    End Sub

    ''' <summary>
    ''' Uses the same save branching as OK but shows no message and does not navigate; the dialog is
    ''' then prepared for the next vehicle.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click

        Dim manproc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcId)
        Dim deptor As DeptorDS = DeptorBO.GetById(manproc.ManagerProcedure(0).deptor_id)

        If DeptorBO.IsPhysical(deptor.Deptor(0)) Then
            Dim PropertyItem As MovableItem = CreateMovableItem()

            Dim controller As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection, Nothing)
            controller.CreateMovableObject(_manProcId, PropertyItem)


        Else

            SaveItem()

        End If

        ' Clears text boxes that sit directly on the form or one level down inside a group box,
        ' but not deeper. Each cleared box raises TextChanged, so validation runs again and the
        ' buttons turn off while the model is empty.
        For Each ctrl As Control In Controls

            If TypeOf ctrl Is TextBox Then
                ctrl.Text = String.Empty

            ElseIf TypeOf ctrl Is GroupBox Then
                For Each control_in_box As Control In ctrl.Controls
                    If TypeOf control_in_box Is TextBox Then
                        control_in_box.Text = String.Empty
                    End If
                Next
            End If
        Next

        If (AMAState.IsPhysicalDeptor = False) Then
            ' The new number is read after the save, so the row just stored is already counted:
            ' for example, 5 is followed by 6.
            txtVehicleNumber.Text = CStr(ItemListBO.GetLastNumber(_manProcId, Nothing) + 1)
            txtVehicleNumber.Select()
        End If

    End Sub

End Class
End Namespace
