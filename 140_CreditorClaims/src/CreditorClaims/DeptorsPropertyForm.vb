' Edits one debtor property record. The constructor either loads an existing row by id or builds a
' new numbered row for the procedure, then fills the group list and copies the row into the text
' boxes. Each text change revalidates the fields and enables or disables the OK and return
' buttons. OK writes the boxes back into the row and creates or updates it. Return saves the row,
' copies it as a new item list entry in the chosen group, and deletes the original record. In
' enterprise mode, both actions first check the current user's update permission for the
' procedure's project group.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common.Util
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS


Namespace CreditorClaims

    Public Class DeptorsPropertyForm

        Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            GoogleAnalytics.Instance.SendScreen(Me.Text)
        End Sub

        Dim m_CDProcedure As MainForm2
        ''' <summary>
        ''' Guid.Empty marks a new record. SaveProps uses it to choose Create or Update, btnOk_Click
        ''' uses it to decide on the statistic, and btnReturn_Click deletes by it.
        ''' </summary>
        Dim m_Id As Guid
        Dim m_manprocId As Guid = Guid.Empty
        Private m_DS As DeptorsPropertyDS
        Private m_Row As DeptorsPropertyDS.DeptorsPropertyRow

        ''' <summary>
        ''' Runs parallel to cmbGroups.Items, so combo index i maps to mGroupIds(i). Index 0 is the
        ''' blank entry mapped to Guid.Empty.
        ''' </summary>
        Private mGroupIds As New List(Of Guid)
        ''' <summary>
        ''' Assigned only in enterprise mode and otherwise stays Nothing. It is read only behind the
        ''' same g_IsEnterprise checks.
        ''' </summary>
        Private ReadOnly projectGroup As GARTARO.Domain.ProjectGroup

        Public Sub New(ByVal manprocID As Guid, ByVal id As Guid, ByVal a_cdProcedure As MainForm2)
            Me.New()
            m_CDProcedure = a_cdProcedure
            m_Id = id
            m_manprocId = manprocID

            ' An existing record is expected to come back as row 0 of the loaded dataset.
            If id <> Guid.Empty Then
                m_DS = DeptorsPropertyBO.GetByID(id)
                m_Row = m_DS.DeptorsProperty(0)
            Else
                ' A new record is numbered one past the procedure's current last number. For
                ' example, a last number of 7 gives 8.
                Dim num As Long = DeptorsPropertyBO.GetLastNumber(manprocID) + 1
                m_DS = New DeptorsPropertyDS
                m_Row = DeptorsPropertyBO.NewDeptorsPropertyRow(m_DS)
                m_Row.PropNumber = num
                With m_DS.DeptorsProperty()
                    ' The procedure id is set on the row before the row is added to the table.
                    SetDbValue(m_Row, "manproc_id", FormatGuid(manprocID), DBTypeEnum.Guid)
                    .AddDeptorsPropertyRow(m_Row)
                End With
            End If

            'Заполняем список групп
            Dim ds As ItemGroupDS = ItemGroupBO.GetList(manprocID)
            Dim lastInd As Integer = ds.ItemGroup.Count - 1
            ' The blank first entry means "no group". Both lists are appended together so their
            ' indices stay aligned.
            cmbGroups.Items.Add("")
            mGroupIds.Add(Guid.Empty)
            Dim i As Integer
            For i = 0 To lastInd
                With ds.ItemGroup()(i)
                    ' Groups flagged showall and the standard system group are left out of the
                    ' list.
                    If Not .showall And .group_id <> GetGuid(DBCommon.SystemItemGroups.cgStandard) Then
                        cmbGroups.Items.Add(.name)
                        mGroupIds.Add(.group_id)
                    End If
                End With
            Next


            'Если редактируем строку, то доступ к возвращению имущества
            If m_Id <> Guid.Empty Then
                ' Returning deletes the record by m_Id, so these controls are enabled only for an
                ' existing record.
                lblReturn.Enabled = True
                cmbGroups.Enabled = True
                btnReturn.Enabled = True
            End If

            ' Selecting index 0 raises SelectedIndexChanged. That handler disables btnReturn until
            ' a real group is chosen.
            cmbGroups.SelectedIndex = 0

            ' Filling the text boxes raises TextChanged, so CheckValues sets the initial button
            ' states.
            ShowProps()

            If Common.g_IsEnterprise Then
                projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manprocID)
            End If
        End Sub

        Private Sub ShowProps()
            With m_DS.DeptorsProperty()

                txtNumber.Text = StringDBValue(m_Row, "PropNumber", DBTypeEnum.Integer)
                txtName.Text = StringDBValue(m_Row, "PropName", DBTypeEnum.String)
                txtPriceBalance.Text = StringDBValue(m_Row, "PropPriceBalance", DBTypeEnum.Currency)
                txtPricePermanent.Text = StringDBValue(m_Row, "PropPricePermanent", DBTypeEnum.Currency)
                txtPriceEstimation.Text = StringDBValue(m_Row, "PropPriceEstimation", DBTypeEnum.Currency)

                txtOwner.Text = StringDBValue(m_Row, "PropOwner", DBTypeEnum.String)
                txtNote.Text = StringDBValue(m_Row, "PropNote", DBTypeEnum.String)

            End With
            ' An empty name gives the title the "new record" suffix. Otherwise the name is
            ' appended after a dash.
            If txtName.Text.Trim = String.Empty Then Text += " — новая запись" Else Text += " — " + txtName.Text
        End Sub

        Private Sub CheckValues(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged _
                                                    , txtNumber.TextChanged _
                                                    , txtPricePermanent.TextChanged _
                                                    , txtPriceBalance.TextChanged _
                                                    , txtPriceEstimation.TextChanged _
                                                    , txtOwner.TextChanged _
                                                    , txtNote.TextChanged
            ' OK needs every field to validate. Return also needs a group other than the blank
            ' one.
            btnOk.Enabled = ControlsValidate()
            btnReturn.Enabled = CBool(IIf(cmbGroups.SelectedIndex > 0 AndAlso btnOk.Enabled, True, False))

            ' A box that has focus is left alone, so the user can clear it while typing. The
            ' LostFocus handlers refill it with a formatted zero once focus leaves. Setting Text
            ' here raises TextChanged again, and that second pass stops because the box is no
            ' longer empty.
            If Not txtPriceBalance.Focused Then
                If txtPriceBalance.Text.Trim = "" Then txtPriceBalance.Text = FormatCurrency(0D)
            End If

            If Not txtPricePermanent.Focused Then
                If txtPricePermanent.Text.Trim = "" Then txtPricePermanent.Text = FormatCurrency(0D)
            End If

            If Not txtPriceEstimation.Focused Then
                If txtPriceEstimation.Text.Trim = "" Then txtPriceEstimation.Text = FormatCurrency(0D)
            End If
        End Sub

        Private Function ControlsValidate() As Boolean
            Dim vContext As New ValidationContext(tolValidation)

            ' Number, name and owner are required. The note has no check.
            vContext.ValidateRequired(txtNumber, -1, False)
            vContext.ValidateRequired(txtName, -1, False)
            vContext.ValidateRequired(txtOwner, -1, False)

            ' The number must also parse as an integer within Integer range.
            vContext.ValidateInteger(txtNumber, Integer.MinValue, Integer.MaxValue)

            ' Each price is both required and checked as a currency value.
            vContext.ValidateRequired(txtPricePermanent, -1, False)
            vContext.ValidateCurrency(txtPricePermanent, Double.MinValue, Double.MaxValue)
            vContext.ValidateRequired(txtPriceBalance, -1, False)
            vContext.ValidateCurrency(txtPriceBalance, Double.MinValue, Double.MaxValue)
            vContext.ValidateRequired(txtPriceEstimation, -1, False)
            vContext.ValidateCurrency(txtPriceEstimation, Double.MinValue, Double.MaxValue)

            Return vContext.Validated
        End Function

        ''' <summary>
        ''' Copies the boxes into row 0 and persists it. Prices are written as Double even though
        ''' ShowProps formats them as currency.
        ''' </summary>
        Private Sub SaveProps()
            m_Row = m_DS.DeptorsProperty(0)
            With m_DS.DeptorsProperty()
                SetDbValue(m_Row, "PropNumber", txtNumber.Text, DBTypeEnum.Integer)
                SetDbValue(m_Row, "PropName", txtName.Text, DBTypeEnum.String)
                SetDbValue(m_Row, "PropOwner", txtOwner.Text, DBTypeEnum.String)
                SetDbValue(m_Row, "PropNote", txtNote.Text, DBTypeEnum.String)
                SetDbValue(m_Row, "PropPriceBalance", txtPriceBalance.Text, DBTypeEnum.Double)
                SetDbValue(m_Row, "PropPricePermanent", txtPricePermanent.Text, DBTypeEnum.Double)
                SetDbValue(m_Row, "PropPriceEstimation", txtPriceEstimation.Text, DBTypeEnum.Double)
            End With
            ' A record opened by id is updated. A new one is created.
            If m_Id <> Guid.Empty Then DeptorsPropertyBO.Update(m_DS) Else DeptorsPropertyBO.Create(m_DS)
        End Sub

        Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
            Try
                ' If permission is denied, the method returns before saving, and DialogResult None
                ' keeps the dialog from closing.
                If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(
                        WorkspaceState.CurrentUser, projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Me.DialogResult = DialogResult.None
                    Return
                End If

                SaveProps()
                ' The creation statistic is sent only for new records, after a successful save.
                If m_Id = Guid.Empty Then CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.CreatePersonalItem, Nothing)
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                ' Any failure in saving shows an error and keeps the dialog open.
                Me.DialogResult = DialogResult.None
            End Try
        End Sub

        Private Sub cmbGroups_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGroups.SelectedIndexChanged
            ' Mirrors the return-button rule in CheckValues for when only the group selection
            ' changes.
            btnReturn.Enabled = If(cmbGroups.SelectedIndex > 0 AndAlso ControlsValidate(), True, False)
        End Sub

        'Сохраняем информацию о возвращении имущества
        Private Sub btnReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReturn.Click

            Try
                ' The permission check sits in its own Try so that a denial or error stops before
                ' the confirmation prompt.
                If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(
                        WorkspaceState.CurrentUser, projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Me.DialogResult = DialogResult.None
                    Return
                End If

            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Me.DialogResult = DialogResult.None
                Return
            End Try

            Try
                Dim dsT As New ItemListDS()
                Dim rowT As ItemListDS.ItemListRow
                ' Stays 1 when the procedure has no items yet.
                Dim lItemNumber As Integer = 1

                ' Answering No leaves everything unchanged.
                If Common.Alert.YesNo(Me, "Объект будет удалён из данного раздела и перемещён в выбранную группу конкурсной массы." + vbCrLf + vbCrLf + "Продолжить?") Then
                    'Сохраняем существующую строку таблицы DeptorsProperty
                    SaveProps()
                    'Смотрим с какого номера начнём приписывание
                    Dim dsLast As ItemListDS = ItemListBO.GetLastItemNumber(m_manprocId, Nothing)
                    ' The new item takes the next number after the last one. For example, a last
                    ' item_number of 12 gives 13.
                    If dsLast.ItemList.Count > 0 Then lItemNumber = CInt(dsLast.ItemList(0).item_number + 1)

                    rowT = ItemListBO.NewItemListRow(dsT)

                    'Устанавливаем значения строки таблицы в новые
                    With rowT
                        .manproc_id = m_manprocId
                        ' The combo index picks the group id from the parallel list.
                        .group_id = mGroupIds(cmbGroups.SelectedIndex)
                        .item_number = CShort(lItemNumber)

                        ' Null source fields are skipped, so those columns keep whatever
                        ' NewItemListRow gave them.
                        If m_Row.IsPropNameNull = False Then .name = m_Row.PropName
                        If m_Row.IsPropPriceBalanceNull = False Then .price_balance = m_Row.PropPriceBalance
                        If m_Row.IsPropPriceEstimationNull = False Then .price_estimation = m_Row.PropPriceEstimation
                        If m_Row.IsPropPricePermanentNull = False Then .price_permanent = m_Row.PropPricePermanent
                        ' The moved item starts unsold, not excluded, not deposited, with zero
                        ' sums.
                        .price_sold = 0
                        .item_exclude = False
                        .item_deposit = False
                        .item_sold = False
                        .item_sum = 0
                        .tag = 0
                    End With

                    'Заносим новую строку в таблицу ItemList
                    dsT.ItemList.AddItemListRow(rowT)
                    ' The item is created before the property is deleted. If Create throws, the
                    ' property record stays in place.
                    ItemListBO.Create(dsT, Nothing)

                    'Удаляем старую строку DeptorsProperty
                    DeptorsPropertyBO.Delete(m_Id)
                End If
            Catch ex As Exception
                ' SaveProps may already have run when an error reaches here, so the edited
                ' property data can be saved even though the move failed.
                Alert.ShowErrorBox(ex)
                Me.DialogResult = DialogResult.None
            End Try
        End Sub

        Private Sub txtPriceBalance_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriceBalance.Click
            ' Selecting the whole amount on click lets typing replace it.
            txtPriceBalance.SelectAll()
        End Sub

        Private Sub txtPriceBalance_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriceBalance.LostFocus
            ' Refills an empty box once focus leaves, which CheckValues skips while the box is
            ' focused.
            If txtPriceBalance.Text.Trim = "" Then txtPriceBalance.Text = FormatCurrency(0D)
        End Sub

        Private Sub txtPricePermanent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPricePermanent.Click
            txtPricePermanent.SelectAll()
        End Sub

        Private Sub txtPricePermanent_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPricePermanent.LostFocus
            If txtPricePermanent.Text.Trim = "" Then txtPricePermanent.Text = FormatCurrency(0D)
        End Sub

        Private Sub txtPriceEstimation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriceEstimation.Click
            txtPriceEstimation.SelectAll()
        End Sub

        Private Sub txtPriceEstimation_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriceEstimation.LostFocus
            If txtPriceEstimation.Text.Trim = "" Then txtPriceEstimation.Text = FormatCurrency(0D)
        End Sub


    End Class

End Namespace
