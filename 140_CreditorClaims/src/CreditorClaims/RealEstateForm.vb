' Lets the user describe one real-estate object (land plot, building, structure or isolated space)
' and save it under a procedure, taking one of two paths chosen per click by the debtor's type.
' For a debtor that DeptorBO.IsPhysical reports as physical, GetMovableObject maps the inputs to
' an ImmovableItem that PersonalPropertyController stores. For any other debtor, AddObject checks
' the chosen group for an equal cadastral number, serializes the shared _realEstate to JSON and
' inserts one ItemList row. The two button handlers read state that AddObject leaves behind
' (_close_form, mgNMID, secondary_group), so AddObject must run before they decide whether to
' close, clear or open the edit form. Change handlers keep the buttons enabled only while
' UIValidate passes, fill the purpose list from the chosen kind, and compose a suggested name
' until the user types one.
Imports System.Web.Script.Serialization
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.Domain.ItemInfo
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports GARTARO.PersonalProperty.Core

Namespace CreditorClaims
Public Class RealEstateForm
    ''' <summary>
    ''' Id that AddObject gives the ItemList row it inserts; btnAdd_Click passes it to ItemEditForm
    ''' so the new row is opened for editing. It stays Guid.Empty until AddObject writes a row.
    ''' </summary>
    Private mgNMID As System.Guid
    ''' <summary>
    ''' Used as the procedure id: it locates the debtor, filters existing items, and is written to
    ''' manproc_id of new rows. It is only set by the constructor that takes an id, so with the
    ''' parameterless constructor it stays Guid.Empty.
    ''' </summary>
    Private main_Group_ID As System.Guid = System.Guid.Empty
    ''' <summary>
    ''' This one instance is reused by every AddObject call on this form. Appointment and
    ''' SquareObject are reset when no value is present, so an empty purpose or area does not keep
    ''' the value from the previous record in the JSON.
    ''' </summary>
    Public _realEstate As OBVEVO.Domain.ItemInfo.RealEstateInfo = New OBVEVO.Domain.ItemInfo.RealEstateInfo()
    ''' <summary>
    ''' System group picked by AddObject from comboNameObject's index (0 to 3). It is not reset
    ''' between calls, so an index outside 0 to 3 keeps the group of an earlier call, or Guid.Empty
    ''' if there was none.
    ''' </summary>
    Private secondary_group As System.Guid = System.Guid.Empty
    ''' <summary>
    ''' Result of the duplicate check in AddObject: True when no equal cadastral number was found or
    ''' the user agreed to add anyway. When False, AddObject writes nothing and the buttons neither
    ''' close the form nor clear the fields.
    ''' </summary>
    Private _close_form As Boolean = True
    Private _section As OBVEVO.UI.AMASection
    Private _controller As IController

    ''' <summary>
    ''' Builds the controls first, so the screen name sent to analytics is the form caption set
    ''' during InitializeComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    ''' <summary>
    ''' MyClass.New runs the parameterless constructor first, so InitializeComponent has created the
    ''' buttons before they are disabled below.
    ''' </summary>
    Public Sub New(ByVal idGroup As System.Guid)
        MyClass.New()

        ' DPI scaling at 96 dpi makes control sizes follow the system DPI rather than the system
        ' font size.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        main_Group_ID = idGroup

        ' Both buttons start disabled; only UIChanged enables them again, once UIValidate passes
        ' after a watched field changes.
        Me.btnAddObject.Enabled = False
        btnToNext.Enabled = False
    End Sub

#Region " Кнопки "
    ''' <summary>
    ''' Saves the object but keeps the form open for another entry, clearing the inputs afterwards
    ''' if the save went ahead.
    ''' </summary>
    Private Sub btnToNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToNext.Click
        ' Looks up the debtor of the first procedure row for main_Group_ID; indexing with (0)
        ' fails if the procedure or the debtor row is missing.
        If DeptorBO.IsPhysical(DeptorBO.GetById(ManagerProcedureBO.GetByManProcId(main_Group_ID).ManagerProcedure(0).deptor_id).Deptor(0)) Then
            ' Physical debtors: the item goes through PersonalPropertyController instead of an
            ' ItemList row, and no duplicate check is made on this branch.
            Dim propertyItem As ImmovableItem = GetMovableObject()
            Dim personalPropertyController As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection, Nothing)
            personalPropertyController.CreateImmovableObject(main_Group_ID, propertyItem)
        Else
            ' AddObject may ask about a duplicate cadastral number and sets _close_form from the
            ' answer.
            AddObject()
        End If
        ' On the physical branch this handler does not change _close_form, so its value from
        ' construction or from an earlier AddObject decides whether the fields are cleared.
        If (_close_form) Then
            txtSquareObject.Text = ""
            txtAddress.Text = ""
            txtInfo.Text = ""
            txtKadastrNumber.Text = ""
            txtNameNewObject.Text = ""
            ' Resetting the selections fires the change handlers (UIChanged, UpdateObjectName and
            ' the kind handler), so the button state and the generated name are recomputed from
            ' the now-empty inputs.
            comboAppointmentObject.SelectedIndex = -1
            comboNameObject.SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' Workspace state of the main controller; the cast fails if AMABaseController.Instance is not
    ''' a MainController.
    ''' </summary>
    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Private ReadOnly Property CurrentSection() As String
        Get
            Return AMAState.CurrentSection
        End Get
    End Property

    ''' <summary>
    ''' Saves the object and leaves the form; for non-physical debtors it then opens the new row in
    ''' ItemEditForm before closing.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddObject.Click
        If DeptorBO.IsPhysical(DeptorBO.GetById(ManagerProcedureBO.GetByManProcId(main_Group_ID).ManagerProcedure(0).deptor_id).Deptor(0)) Then
            Dim propertyItem As ImmovableItem = GetMovableObject()
            Dim personalPropertyController As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection, Nothing)
            personalPropertyController.CreateImmovableObject(main_Group_ID, propertyItem)
            ' The form is hidden and closed before the commands run, so the personal-item list is
            ' shown and refreshed after the new item exists.
            Me.Visible = False
            Me.Close()
            AMABaseController.Instance.DoCommand("MassaSection")
            AMABaseController.Instance.DoCommand("PersonalItemList")
            AMAState.CurrentSection = "PersonalItemList"
            If CurrentSection = "PersonalItemList" Then
                AMABaseController.Instance.DoCommand("Refresh")
            End If
        Else
            AddObject()
            ' Goes on only if the save went ahead and AddObject produced both a row id and a
            ' group; otherwise the form stays open with its inputs kept.
            If _close_form AndAlso mgNMID <> System.Guid.Empty AndAlso secondary_group <> System.Guid.Empty Then
                Me.Visible = False
                ' Modal edit of the row just inserted, using its id, its group and the procedure
                ' id; this form stays hidden while the editor is open.
                Dim f As New ItemEditForm(mgNMID, secondary_group, main_Group_ID, Nothing, False, False)
                f.ShowDialog(Me)
                ' The message names the group from comboNameObject, which AddObject required to be
                ' selected.
                Alert.Info(Me, "Объект добавлен в группу """ & comboNameObject.SelectedItem.ToString & """ раздела ""Конкурсная масса""")
                Me.Close()
                ' The refresh is issued only when the bankruptcy-estate section is current, since
                ' that is where the new row is listed.
                If CurrentSection = "MassaSection" Then
                    AMABaseController.Instance.DoCommand("Refresh")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one ItemList row for the entered object unless the user rejects a duplicate cadastral
    ''' number; the outcome is left in _close_form, mgNMID and secondary_group for the caller.
    ''' </summary>
    Private Sub AddObject()
        ' Reset at each call so a "No" from an earlier duplicate prompt does not block this save.
        _close_form = True
        Dim oJSonSerializer As JavaScriptSerializer = New JavaScriptSerializer()
        ' The index maps to a system group: 0 land plot, 1 buildings, 2 constructions, 3 isolated
        ' space; any other index leaves secondary_group as it was.
        Dim slct As Integer = comboNameObject.SelectedIndex
        Select Case slct
            Case 0
                secondary_group = DBCommon.GetGuid(DBCommon.SystemItemGroups.LandPlot)
            Case 1
                secondary_group = DBCommon.GetGuid(DBCommon.SystemItemGroups.Buildings)
            Case 2
                secondary_group = DBCommon.GetGuid(DBCommon.SystemItemGroups.Constructions)
            Case 3
                secondary_group = DBCommon.GetGuid(DBCommon.SystemItemGroups.InsulatedSpace)
        End Select

        ' Only items of this procedure in the chosen group are checked, so an equal number in
        ' another group does not prompt.
        Dim itlds As ItemListDS = ItemListBO.GetByGroup(main_Group_ID, secondary_group)
        For Each dr As ItemListDS.ItemListRow In itlds.ItemList
            ' Rows with a null json column, or whose JSON deserializes to Nothing or has no
            ' KadastrNumber, are skipped.
            If Not dr.IsjsonNull Then
                Dim eachRE As RealEstateInfo = oJSonSerializer.Deserialize(Of RealEstateInfo)(dr.json)
                If Not (eachRE Is Nothing) Then
                    If Not eachRE.KadastrNumber Is Nothing Then
                        ' The comparison is exact and ordinal, so spaces or letter case make
                        ' numbers differ; an empty box matches a stored number that is also empty.
                        If txtKadastrNumber.Text.Equals(eachRE.KadastrNumber) Then
                            ' Only the first match prompts; "Yes" keeps _close_form True and the
                            ' save continues, "No" cancels it.
                            _close_form = Alert.YesNo(Me, String.Format("Объект с кадастровым номером: {0} в группе {1} уже существует. Добавить объект в КМ?", txtKadastrNumber.Text, comboNameObject.SelectedItem.ToString()))
                            Exit For
                        End If

                    End If
                End If
            End If
        Next

        If _close_form = True Then
            ' The shared _realEstate is overwritten field by field, so every field is set here,
            ' including the ones that have no value.
            _realEstate.Address = txtAddress.Text
            If comboAppointmentObject.SelectedIndex <> -1 Then
                _realEstate.Appointment = comboAppointmentObject.SelectedItem.ToString
            Else
                _realEstate.Appointment = Nothing
            End If
            _realEstate.KadastrNumber = txtKadastrNumber.Text
            ' CDbl parses with the current culture and throws on text it cannot convert; the
            ' buttons are only enabled while the last UIValidate passed.
            If Not txtSquareObject.Text.Equals(String.Empty) Then
                _realEstate.SquareObject = CDbl(txtSquareObject.Text)
            Else
                _realEstate.SquareObject = Nothing
            End If
            ' Double quotes in the note become apostrophes in the JSON; the comment column below
            ' keeps the text as typed.
            _realEstate.Info = Replace(txtInfo.Text, """", "'")
            Dim jsonstring As String = StringHelpers.ToJsonString(_realEstate)
            ' A fresh id is made for every save; the callers read it back through mgNMID.
            mgNMID = System.Guid.NewGuid()
            Dim tmp As New ItemListDS
            ' The row lives in a new, empty ItemListDS, so ItemListBO.Create receives exactly one
            ' row.
            Dim dr As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(tmp)
            dr.item_id = mgNMID
            dr.manproc_id = main_Group_ID
            dr.group_id = System.Guid.Empty
            tmp.ItemList.AddItemListRow(dr)

            ' manproc_id and group_id are also written through SetDbValue; group_id moves from the
            ' Guid.Empty set above to the chosen group.
            SetDbValue(dr, "manproc_id", Util.FormatGuid(main_Group_ID), DBCommon.DBTypeEnum.[Guid])
            ' The item number continues the procedure's numbering: if GetLastNumber returns 7, the
            ' new row gets 8.
            SetDbValue(dr, "item_number", ItemListBO.GetLastNumber(main_Group_ID, Nothing) + 1, DBCommon.DBTypeEnum.Integer)
            SetDbValue(dr, "group_id", Util.FormatGuid(secondary_group), DBCommon.DBTypeEnum.[Guid])
            ' Requires a selected kind; SelectedItem is Nothing otherwise and ToString fails.
            SetDbValue(dr, "g_name", comboNameObject.SelectedItem.ToString(), DBCommon.DBTypeEnum.String)
            SetDbValue(dr, "name", txtNameNewObject.Text(), DBCommon.DBTypeEnum.String)
            ' All prices start at zero; price_sold is passed as the string "0" with the Decimal
            ' type.
            SetDbValue(dr, "price_balance", 0, DBCommon.DBTypeEnum.[Decimal])
            SetDbValue(dr, "price_permanent", 0, DBCommon.DBTypeEnum.[Decimal])
            SetDbValue(dr, "price_estimation", 0, DBCommon.DBTypeEnum.[Decimal])
            SetDbValue(dr, "price_sold", "0", DBCommon.DBTypeEnum.[Decimal])
            SetDbValue(dr, "json", jsonstring, DBCommon.DBTypeEnum.String)

            ' The comment is empty when there is no note, otherwise the label followed by the note
            ' text.
            Dim comment_note As String = String.Empty
            If Not txtInfo.Text.Equals(String.Empty) Then
                comment_note = comment_note & "Дополнительная информация: " & txtInfo.Text
            End If
            SetDbValue(dr, "comment", comment_note, DBCommon.DBTypeEnum.String)
            SetDbValue(dr, "item_sum", 0, DBCommon.DBTypeEnum.[Decimal])
            SetDbValue(dr, "tag", 0, DBCommon.DBTypeEnum.Integer)

            ' Persists the single row; the Nothing argument is passed through as given.
            ItemListBO.Create(tmp, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Maps the form inputs to an ImmovableItem for the personal-property controller;
    ''' comboNameObject must have a selection, or SelectedItem.ToString fails.
    ''' </summary>
    Private Function GetMovableObject() As ImmovableItem
        Dim movableObject As New ImmovableItem()
        ' Type defaults to "0" but every branch below sets it; name and category stay empty unless
        ' a purpose is selected.
        Dim type As String = "0"
        Dim name As String = String.Empty
        Dim category As String = String.Empty

        ' The cases are compared with comboNameObject's text, not the purpose text, and the match
        ' is exact, so any other text falls to Case Else.
        Select Case comboNameObject.SelectedItem.ToString
            ' Land plots get type "0", keep the kind text as name, and put the selected purpose
            ' into Category.
            Case "Земельный участок"
                type = "0"
                name = comboNameObject.SelectedItem.ToString
                If (comboAppointmentObject.SelectedIndex > -1) Then
                    category = comboAppointmentObject.SelectedItem.ToString
                End If
            ' Type "2"; here and in the two cases below the name is the selected purpose and
            ' Category stays empty.
            Case "Изолированное помещение", "Квартира"
                type = "2"
                If (comboAppointmentObject.SelectedIndex > -1) Then
                    name = comboAppointmentObject.SelectedItem.ToString
                End If
            ' Type "1" for the building texts listed; the plural "Здания" is one of them.
            Case "Здания", "Здание", "Здание жилое", "Здание жилое общего назначения", "Здание многоквартирного жилого дома", "Здание блокированного жилого дома", "Здание одноквартирного жилого дома", "Здание жилое специального назначения", "Здание общежития"
                type = "1"
                If (comboAppointmentObject.SelectedIndex > -1) Then
                    name = comboAppointmentObject.SelectedItem.ToString
                End If
            ' Everything else gets type "4", e.g. a kind reading "Сооружения" matches no listed
            ' text; the codes produced here are only 0, 1, 2 and 4.
            Case Else
                type = "4"
                If (comboAppointmentObject.SelectedIndex > -1) Then
                    name = comboAppointmentObject.SelectedItem.ToString
                End If
        End Select

        movableObject.ItemType = type
        movableObject.Address.FullAddress = txtAddress.Text
        movableObject.Name = name
        movableObject.Description = txtInfo.Text
        movableObject.Category = category
        movableObject.CadastralNumber = txtKadastrNumber.Text
        ' The area is passed as the raw text, not parsed, so an empty box gives an empty Area.
        movableObject.Area = txtSquareObject.Text
        ' Both report fields get the same composed or typed object name.
        movableObject.ReportString = txtNameNewObject.Text
        movableObject.InventoryReport = txtNameNewObject.Text
        Return movableObject
    End Function

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#End Region

#Region " Проверки "

    ''' <summary>
    ''' проверка правильности заполнения полей на форме
    ''' </summary>
    Private Function UIValidate() As Boolean
        ' The kind must be selected, and at least one of address and cadastral number must be
        ' filled; the area must parse as a double.
        Dim context = New ValidationContext(tipValidation)

        ' The kind check goes through pvNameObject as well as the shared context.
        pvNameObject.ControlValidate(context.ValidateRequired(comboNameObject, -1, False))

        ' With both empty, both fields are checked as required so both are marked; once one is
        ' filled, only that one is checked and the other is marked valid.
        If txtAddress.Text.Equals(String.Empty) AndAlso txtKadastrNumber.Text.Equals(String.Empty) Then
            context.ValidateRequired(txtAddress, -1, False)
            context.ValidateRequired(txtKadastrNumber, -1, False)
        ElseIf Not txtAddress.Text.Equals(String.Empty) Then
            context.ValidateRequired(txtAddress, -1, False)
            context.MarkValid(txtKadastrNumber)
        ElseIf Not txtKadastrNumber.Text.Equals(String.Empty) Then
            context.ValidateRequired(txtKadastrNumber, -1, False)
            context.MarkValid(txtAddress)

        End If

        ' The full Double range is allowed, so this checks only the number format, not a sign or
        ' size.
        context.ValidateDouble(txtSquareObject, Double.MinValue, Double.MaxValue)
        ' Validated reports the combined result of all checks made on this context.
        Return context.Validated
    End Function

    ''' <summary>
    ''' Re-enables the buttons after each edit of a watched field; purpose and name changes are not
    ''' watched, so they never change the button state.
    ''' </summary>
    Private Sub UIChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles comboNameObject.TextChanged, txtKadastrNumber.TextChanged, _
    txtSquareObject.TextChanged, txtAddress.TextChanged

        ' Both buttons follow the same rule, so they are always enabled or disabled together.
        btnAddObject.Enabled = UIValidate()
        btnToNext.Enabled = UIValidate()
    End Sub
#End Region


    ''' <summary>
    ''' Owner-draws purpose entries so long texts wrap over several rows; the row counts must match
    ''' MeasureItem or the text is clipped or leaves gaps.
    ''' </summary>
    Private Sub comboAppointmentObject_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles comboAppointmentObject.DrawItem
        ' Index -1 is the edit area with no item, so nothing is drawn then.
        If e.Index > -1 Then
            Dim str As String = comboAppointmentObject.Items(e.Index).ToString()
            ' The focused entry gets the inactive-caption background, the rest the window
            ' background.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            End If
            ' A new regular-style font is made for each drawn entry and disposed at the end of the
            ' Using block.
            Using itemFont As New Font(comboAppointmentObject.Font, FontStyle.Regular)
            ' Rows by length: up to 50 chars one, 51 to 90 two, 91 to 149 three, longer four; e.g.
            ' a 70-char text draws in 2 × ItemHeight.
            If (str.Length <= 50) Then
                e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight))
            ElseIf (str.Length > 50 AndAlso str.Length <= 90) Then
                e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 2))
            ElseIf (str.Length >= 90 AndAlso str.Length <= 149) Then
                e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 3))
            Else
                e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 4))
            End If
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Sets each purpose entry's height from its length with the same thresholds as DrawItem; it
    ''' takes effect because the kind handler sets DrawMode to OwnerDrawVariable.
    ''' </summary>
    Private Sub comboAppointmentObject_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles comboAppointmentObject.MeasureItem
        Dim str As String = comboAppointmentObject.Items(e.Index).ToString()
        ' 15 px per row: e.g. a 120-char text gives 45 px, one over 149 chars gives 60 px.
        If (str.Length <= 50) Then
            e.ItemHeight = 15
        ElseIf (str.Length > 50 AndAlso str.Length <= 90) Then
            e.ItemHeight = 30
        ElseIf (str.Length > 90 AndAlso str.Length <= 149) Then
            e.ItemHeight = 45
        Else
            e.ItemHeight = 60
        End If
    End Sub


    ''' <summary>
    ''' Refills the purpose list for the chosen kind, so a purpose from the previous kind cannot
    ''' stay selected.
    ''' </summary>
    Private Sub comboNameObject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboNameObject.SelectedIndexChanged
        ' Variable owner-draw makes the combo raise MeasureItem per entry and DrawItem for
        ' painting.
        comboAppointmentObject.DrawMode = DrawMode.OwnerDrawVariable

        ' The cases use the same index mapping as AddObject's group selection; index -1 or an
        ' index above 3 keeps the current purpose items.
        Select Case comboNameObject.SelectedIndex
            Case 0    'Земельный участок
                comboAppointmentObject.Items.Clear()

                comboAppointmentObject.Items.AddRange(New Object() {"Земельный участок", _
                 "Земельный участок сельскохозяйственного назначения", _
                 "Земельный участок для ведения товарного сельского хозяйства", _
                 "Земельный участок для ведения подсобного сельского хозяйства", _
                 "Земельный участок для ведения сельского хозяйства в исследовательских целях", _
                 "Земельный участок для ведения сельского хозяйства в учебных целях", _
                 "Земельный участок для ведения крестьянского (фермерского) хозяйства", _
                 "Земельный участок для огородничества", _
                 "Земельный участок для сенокошения и выпаса скота", _
                 "Земельный участок под служебный надел", _
                 "Земельный участок для иных сельскохозяйственных целей", _
                 "Земельный участок для ведения личного подсобного хозяйства", _
                 "Земельный участок для садоводства", _
                 "Земельный участок для индивидуального садоводства", _
                 "Земельный участок для коллективного садоводства", _
                 "Земельный участок для дачного строительства", _
                 "Земельный участок для традиционных народных промыслов", _
                 "Земельный участок для ведения охотничьего хозяйства", _
                 "Земельный участок для разведения диких животных", _
                 "Земельный участок для рыбоводства", _
                 "Земельный участок для размещения объектов жилой застройки", _
                 "Земельный участок для размещения объектов многоквартирной жилой застройки", _
                 "Земельный участок для размещения объектов усадебной застройки", _
                 "Земельный участок для размещения объектов многоквартирной жилой застройки с объектами обслуживания", _
                 "Земельный участок для размещения объектов усадебной застройки (строительства и обслуживания жилого дома) с объектами обслуживания", _
                 "Земельный участок для размещения объектов улично-дорожной сети общего пользования", _
                 "Земельный участок для размещения объектов промышленности", _
                 "Земельный участок для размещения объектов горнодобывающей промышленности", _
                 "Земельный участок для размещения объектов обрабатывающей промышленности", _
                 "Земельный участок для размещения объектов транспорта", _
                 "Земельный участок для размещения объектов железнодорожного транспорта", _
                 "Земельный участок для размещения объектов автомобильного транспорта", _
                 "Земельный участок для размещения объектов городского электрического транспорта", _
                 "Земельный участок для размещения объектов трубопроводного транспорта", _
                 "Земельный участок для размещения объектов внутреннего водного транспорта", _
                 "Земельный участок для размещения объектов воздушного транспорта", _
                 "Земельный участок для размещения объектов связи", _
                 "Земельный участок для размещения объектов энергетики", _
                 "Земельный участок для размещения объектов обороны и государственной безопасности", _
                 "Земельный участок для размещения объектов иного назначения", _
                 "Земельный участок для размещения объектов административного назначения", _
                 "Земельный участок для размещения объектов финансового назначения", _
                 "Земельный участок для размещения объектов розничной торговли", _
                 "Земельный участок для размещения объектов по ремонту и обслуживанию автомобилей (в том числе автомобильных заправочных и газонаполнительных станций)", _
                 "Земельный участок для размещения автостоянок и гаражей", _
                 "Земельный участок для размещения объектов оптовой торговли, материально-технического и продовольственного снабжения, заготовок и сбыта продукции", _
                 "Земельный участок для размещения объектов общественного питания", _
                 "Земельный участок для размещения объектов гостиничного назначения", _
                 "Земельный участок для размещения объектов здравоохранения и предоставления социальных услуг", _
                 "Земельный участок для размещения объектов образования и воспитания", _
                 "Земельный участок для размещения объектов научного назначения и научного обслуживания", _
                 "Земельный участок для размещения объектов религиозного (культового) назначения", _
                 "Земельный участок для размещения мест погребения", _
                 "Земельный участок для размещения объектов физкультурно-оздоровительного и спортивного назначения", _
                 "Земельный участок для размещения объектов культурно-просветительного и зрелищного назначения", _
                 "Земельный участок для размещения объектов бытового обслуживания населения", _
                 "Земельный участок для размещения объектов коммунального хозяйства", _
                 "Земельный участок для размещения объектов экстерриториального назначения", _
                 "Земельный участок для размещения объектов гидрометеорологического назначения", _
                 "Земельный участок для размещения объектов неустановленного назначения", _
                 "Земельный участок природоохранного назначения", _
                 "Земельный участок оздоровительного назначения", _
                 "Земельный участок рекреационного назначения", _
                 "Земельный участок историко-культурного назначения", _
                 "Земельный участок лесохозяйственного назначения", _
                 "Земельный участок водохозяйственного назначения", _
                 "Земельный участок запаса", _
                 "Земельный участок неустановленного назначения"})

            Case 1  '  Здания
                comboAppointmentObject.Items.Clear()

                comboAppointmentObject.Items.AddRange(New Object() {"Здание", _
                                                                    "Здание жилое", _
                                                                    "Здание жилое общего назначения", _
                                                                    "Здание многоквартирного жилого дома", _
                                                                    "Здание блокированного жилого дома", _
                                                                    "Здание одноквартирного жилого дома", _
                                                                    "Здание жилое специального назначения", _
                                                                    "Здание общежития", _
                                                                    "Здание спального корпуса школ-интернатов, детских домов", _
                                                                    "Здание дома для престарелых и инвалидов", _
                                                                    "Памятник исторический, идентифицированный в основном как жилой дом", _
                                                                    "Здание нежилое", _
                                                                    "Здание специализированное сельскохозяйственного назначения", _
                                                                    "Здание специализированное растениеводства", _
                                                                    "Здание специализированное животноводства", _
                                                                    "Здание специализированное лесохозяйственного назначения", _
                                                                    "Здание специализированное для рыбоводства", _
                                                                    "Здание специализированное горнодобывающей промышленности", _
                                                                    "Здание специализированное для добычи и переработки торфа", _
                                                                    "Здание специализированное для добычи нефти и газа", _
                                                                    "Здание горнодобывающей промышленности иного назначения", _
                                                                    "Здание специализированное обрабатывающей промышленности", _
                                                                    "Здание специализированное для производства продуктов питания, включая напитки, и табака", _
                                                                    "Здание специализированное для производства текстильных, швейных и кожаных изделий", _
                                                                    "Здание специализированное для обработки древесины и производства изделий из дерева, включая мебель", _
                                                                    "Здание специализированное для переработки нефти и газа, производства химических веществ, резиновых и пластмассовых изделий, прочих неметаллических минеральных продуктов", _
                                                                    "Здание специализированное для производства строительных материалов", _
                                                                    "Здание специализированное для металлургического производства и металлообработки", _
                                                                    "Здание специализированное для производства машин и оборудования (машиностроения)", _
                                                                    "Здание специализированное для производства электротехнического, электронного и оптического оборудования", _
                                                                    "Здание специализированное для производства транспортных средств и оборудования", _
                                                                    "Здание обрабатывающей промышленности иного назначения", _
                                                                    "Здание специализированное транспорта", _
                                                                    "Здание специализированное железнодорожного транспорта", _
                                                                    "Здание специализированное автомобильного транспорта", _
                                                                    "Здание специализированное городского электрического транспорта", _
                                                                    "Здание специализированное трубопроводного транспорта", _
                                                                    "Здание специализированное внутреннего водного транспорта", _
                                                                    "Здание специализированное воздушного транспорта", _
                                                                    "Здание специализированное связи", _
                                                                    "Здание специализированное энергетики", _
                                                                    "Здание специализированное иного назначения", _
                                                                    "Здание специализированное для ремонта и технического обслуживания автомобилей (в том числе автомобильные заправочные и газонаполнительные станции)", _
                                                                    "Здание специализированное организаций оптовой торговли, материально-технического снабжения и сбыта продукции", _
                                                                    "Здание специализированное розничной торговли", _
                                                                    "Здание гостиниц, мотелей, кемпингов", _
                                                                    "Здание специализированное здравоохранения и предоставления социальных услуг", _
                                                                    "Здание специализированное лечебно-санитарного назначения (морг)", _
                                                                    "Здание специализированное для общественного питания", _
                                                                    "Здание специализированное складов, торговых баз, баз материально-технического снабжения, хранилищ", _
                                                                    "Здание специализированное научно-исследовательских, проектных, конструкторских организаций, информационных центров, общественных организаций и государственных архивов", _
                                                                    "Здание административно-хозяйственное", _
                                                                    "Здание специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", _
                                                                    "Здание специализированное для размещения представительств иностранных государств", _
                                                                    "Здание специализированное финансового назначения", _
                                                                    "Здание специализированное для образования и воспитания", _
                                                                    "Здание специализированное для лечебно-профилактических и санаторно-курортных целей", _
                                                                    "Здание специализированное коммунального хозяйства", _
                                                                    "Здание специализированное культурно-просветительного и зрелищного назначения", _
                                                                    "Здание специализированное религиозного (культового) назначения", _
                                                                    "Здание специализированное для ритуально-похоронного обслуживания", _
                                                                    "Здание специализированное физкультурно-оздоровительного и спортивного назначения", _
                                                                    "Здание специализированное для бытового обслуживания населения", _
                                                                    "Здание специализированное для оказания ветеринарных услуг", _
                                                                    "Здание специализированное для размещения подразделений по чрезвычайным ситуациям", _
                                                                    "Здание специализированное для организации азартных игр", _
                                                                    "Здание многофункциональное", _
                                                                    "Памятник исторический, идентифицированный в основном как нежилой дом", _
                                                                    "Садовый, дачный домик (дача)", _
                                                                    "Здание неустановленного назначения"})
            Case 2  ' Сооружения
                comboAppointmentObject.Items.Clear()
                comboAppointmentObject.Items.AddRange(New Object() {"Сооружение", _
                                                                    "Сооружение специализированное сельскохозяйственного назначения", _
                                                                    "Сооружение специализированное лесохозяйственного назначения", _
                                                                    "Сооружение специализированное для рыбоводства", _
                                                                    "Сооружение специализированное горнодобывающей промышленности", _
                                                                    "Сооружение специализированное обрабатывающей промышленности", _
                                                                    "Сооружение специализированное транспорта", _
                                                                    "Сооружение специализированное железнодорожного транспорта", _
                                                                    "Сооружение специализированное автомобильного транспорта и автодорожного хозяйства", _
                                                                    "Сооружение специализированное городского электрического транспорта", _
                                                                    "Сооружение специализированное трубопроводного транспорта", _
                                                                    "Сооружение специализированное внутреннего водного транспорта", _
                                                                    "Сооружение специализированное воздушного транспорта", _
                                                                    "Сооружение специализированное связи", _
                                                                    "Сооружение специализированное энергетики", _
                                                                    "Сооружение специализированное водохозяйственного назначения", _
                                                                    "Сооружение специализированное коммунального хозяйства", _
                                                                    "Сооружение специализированное складов, хранилищ", _
                                                                    "Сооружение специализированное природоохранного назначения", _
                                                                    "Сооружение специализированное оздоровительного назначения", _
                                                                    "Сооружение специализированное рекреационного назначения", _
                                                                    "Сооружение специализированное историко-культурного назначения", _
                                                                    "Сооружение специализированное для культурно-просветительного и зрелищного назначения", _
                                                                    "Сооружение специализированное религиозного (культового) назначения", _
                                                                    "Сооружение специализированное физкультурно-оздоровительного и спортивного назначения", _
                                                                    "Сооружение специализированное научного назначения", _
                                                                    "Сооружение специализированное геодезического назначения", _
                                                                    "Сооружение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", _
                                                                    "Сооружение специализированное для размещения подразделений по чрезвычайным ситуациям", _
                                                                    "Сооружение специализированное гражданской обороны", _
                                                                    "Сооружение многофункциональное", _
                                                                    "Сооружение неустановленного назначения"})
            Case 3 ' Изолированное помещение
                comboAppointmentObject.Items.Clear()
                comboAppointmentObject.Items.AddRange(New Object() {"Изолированное помещение", _
                                                                    "Помещение, относящееся к жилищному фонду", _
                                                                    "Квартира", _
                                                                    "Секция (ячейка жилая) общежития", _
                                                                    "Жилая комната", _
                                                                    "Вспомогательное помещение жилого дома", _
                                                                    "Специальное жилое помещение", _
                                                                    "Помещение, не относящееся к жилищному фонду", _
                                                                    "Производственное помещение", _
                                                                    "Административное помещение", _
                                                                    "Торговое помещение", _
                                                                    "Административно-торговое помещение", _
                                                                    "Складское помещение", _
                                                                    "Помещение образовательного, воспитательного и научного назначения", _
                                                                    "Помещение санитарно-бытового назначения", _
                                                                    "Помещение здравоохранения", _
                                                                    "Помещение общественного питания", _
                                                                    "Помещение коммунального хозяйства", _
                                                                    "Помещение для оказания ветеринарных услуг", _
                                                                    "Помещение культурно-просветительного и зрелищного назначения", _
                                                                    "Помещение физкультурно-оздоровительного и спортивного назначения", _
                                                                    "Помещение транспортного назначения", _
                                                                    "Вспомогательное (подсобное) помещение, не относящееся к жилищному фонду", _
                                                                    "Помещение связи", _
                                                                    "Помещение для размещения представительств иностранных государств", _
                                                                    "Помещение финансового назначения", _
                                                                    "Помещение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", _
                                                                    "Помещение для ритуально-похоронного обслуживания", _
                                                                    "Помещение бытового обслуживания населения", _
                                                                    "Помещение для размещения подразделений по чрезвычайным ситуациям", _
                                                                    "Помещение гражданской обороны", _
                                                                    "Помещение для организации азартных игр", _
                                                                    "Помещение многофункциональное", _
                                                                    "Машино-место", _
                                                                    "Помещение неустановленного назначения"})
        End Select

        ' Its return value is not used here; button state is set only by UIChanged.
        UIValidate()
    End Sub


    ''' <summary>
    ''' True while the object name is still composed by UpdateObjectName; once the user types in the
    ''' name box it stays False, and nothing shown sets it back.
    ''' </summary>
    Private main_first_view As Boolean = True
    ''' <summary>
    ''' Key codes 48 to 57 are the main-row digits and 65 to 90 the letters A to Z; other keys such
    ''' as Backspace, Space or keypad digits leave the flag unchanged.
    ''' </summary>
    Private Sub txtNameNewObject_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNameNewObject.KeyDown
        If e.KeyCode >= 48 AndAlso e.KeyCode <= 57 Then
            main_first_view = False
        ElseIf e.KeyCode >= 65 AndAlso e.KeyCode <= 90 Then
            main_first_view = False
        End If

    End Sub

    ''' <summary>
    ''' Composes a suggested object name from kind, purpose, cadastral number, area and address and
    ''' writes it into txtNameNewObject. It runs on each watched change while main_first_view is
    ''' True; writing the box from code raises no KeyDown, so it does not stop later updates.
    ''' </summary>
    Private Sub UpdateObjectName(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboNameObject.SelectedValueChanged, txtAddress.TextChanged, comboAppointmentObject.SelectedValueChanged, txtKadastrNumber.TextChanged, txtSquareObject.TextChanged
        Dim temp As String = ""
        Dim name As String
        If (Me.main_first_view = True) Then

            temp = ""
            name = "находящееся по адресу: "

            ' The base text is the purpose if one is selected, otherwise the kind, otherwise
            ' empty.
            If (Me.comboAppointmentObject.SelectedIndex <> -1) Then
                temp = (Me.comboAppointmentObject.SelectedItem.ToString)
            ElseIf (Me.comboNameObject.SelectedIndex <> -1) Then
                temp = (Me.comboNameObject.SelectedItem.ToString)
            End If

            ' Land plots, monuments and houses use the masculine participle; the branches below
            ' choose between neuter, plural and feminine.
            If (Me.comboNameObject.SelectedIndex <> -1 AndAlso (Me.comboNameObject.SelectedItem.ToString.StartsWith("Земельный участок"))) OrElse (Me.comboAppointmentObject.SelectedIndex <> -1 AndAlso (Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("Памятник") > -1 OrElse Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("домик") > -1)) Then
                name = "находящийся по адресу: "
            Else
                ' Buildings or structures with no purpose get the plural form to agree with the
                ' plural kind name; with a purpose they get the neuter form.
                If (Me.comboNameObject.SelectedIndex <> -1) Then
                    If (Me.comboNameObject.SelectedItem.ToString.StartsWith("Здания")) OrElse (Me.comboNameObject.SelectedItem.ToString.StartsWith("Сооружения")) Then
                        If (Me.comboAppointmentObject.SelectedIndex <> -1) Then
                            name = "находящееся по адресу: "
                        Else
                            name = "находящиеся по адресу: "
                        End If
                    Else
                        ' Purposes containing "Квартира", "Секция" or "комната" get the feminine
                        ' form, every other case the neuter form; the same test repeats below for
                        ' when no kind is selected.
                        If (Me.comboAppointmentObject.SelectedIndex <> -1) Then
                            If (Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("Квартира") > -1 OrElse Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("Секция") > -1 OrElse Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("комната") > -1) Then
                                name = "находящаяся по адресу: "
                            Else
                                name = "находящееся по адресу: "
                            End If
                        Else
                            name = "находящееся по адресу: "
                        End If
                    End If
                Else
                    If (Me.comboAppointmentObject.SelectedIndex <> -1) Then
                        If (Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("Квартира") > -1 OrElse Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("Секция") > -1 OrElse Me.comboAppointmentObject.SelectedItem.ToString.IndexOf("комната") > -1) Then
                            name = "находящаяся по адресу: "
                        Else
                            name = "находящееся по адресу: "
                        End If
                    Else
                        name = "находящееся по адресу: "
                    End If
                End If
            End If

            ' The cadastral number is added whenever the box is not empty, even if it holds only
            ' spaces, with a lower-case label after other text or a capitalised one at the start.
            If Not (Me.txtKadastrNumber.Text = String.Empty) Then
                If Not (temp = String.Empty) Then
                    temp = temp & " к/н "
                Else
                    temp = "К/н "
                End If
                temp = temp & Me.txtKadastrNumber.Text
            End If
            ' Area and address are added only when they contain more than spaces.
            If Not (Me.txtSquareObject.Text = String.Empty) Then
                If Not (Me.txtSquareObject.Text.Trim.Length = 0) Then
                    If Not (temp = String.Empty) Then
                        temp = temp & ", пл. " & Me.txtSquareObject.Text & " кв. м."
                    Else
                        temp = temp & "Пл. " & Me.txtSquareObject.Text & " кв. м."
                    End If
                End If
            End If
            ' Example: purpose "Квартира", number N, area 45, address A gives "Квартира к/н N, пл.
            ' 45 кв. м., находящаяся по адресу: A".
            If Not (Me.txtAddress.Text = String.Empty) Then
                If Not (Me.txtAddress.Text.Trim.Length = 0) Then
                    If Not (temp = String.Empty) Then
                        temp = temp & ", " & name & Me.txtAddress.Text
                    Else
                        ' With no text before it, ProperCase capitalises every word of the
                        ' participle phrase, e.g. "Находящееся По Адресу: " followed by the
                        ' address.
                        temp = temp & StrConv(name, VbStrConv.ProperCase) & Me.txtAddress.Text
                    End If
                End If
            End If

            ' Overwrites the box completely, so if main_first_view is still True, manual edits
            ' made without a digit or letter key are replaced on the next watched change.
            Me.txtNameNewObject.Text = temp

        End If
    End Sub
End Class
End Namespace
