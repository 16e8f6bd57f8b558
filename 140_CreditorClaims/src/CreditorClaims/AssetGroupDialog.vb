' A dialog for choosing an asset type, then an asset group of that kind, then an asset tag for
' that group. The constructor loads the item groups for the given asset ID, leaves out four system
' groups, and builds them into a tree. Choosing a type filters and sorts the group view by kind.
' Choosing a group refills the tag list. After each change the OK button follows the validation
' result of the type and group selections, and callers read the outcome through SelectGroupId and
' AssestTag.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Public Class AssetGroupDialog

    Public Sub New(ByVal assetID As Guid)
        InitializeComponent()

        ComboBoxAssetGroup.ValueMember = "group_id"
        ComboBoxAssetGroup.DisplayMember = "name"
        ' Extra condition appended to the group query. Its named placeholders are bound below to
        ' the system group GUIDs, so those groups are left out of the list.
        Dim strAdd As String = " AND NOT group_id IN (@ShowAll,@DeptorDept,@CashAssets,@NDS)"
        Dim aParams As New ArrayList
        aParams.Add(DbParamFactory.Create("@ShowAll", DBCommon.GetGuid(DBCommon.SystemItemGroups.ShowAll)))
        aParams.Add(DbParamFactory.Create("@DeptorDept", DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt)))
        aParams.Add(DbParamFactory.Create("@CashAssets", DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)))
        aParams.Add(DbParamFactory.Create("@NDS", DBCommon.GetGuid(DBCommon.SystemItemGroups.NDS)))

        ' Groups are loaded once here. updateComboGroup later only changes the filter and sort of
        ' this data set's default view.
        mdsGroup = ItemGroupBO.GetGroupByFilter(assetID, strAdd, aParams)
        ItemGroupBO.MakeGroupTree(mdsGroup)
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private mdsGroup As ItemGroupDS
    ''' <summary>
    ''' Last kind applied to the group filter. The starting value of -1 makes the first type
    ''' selection always apply a filter.
    ''' </summary>
    Private mkind As Integer = -1
    ''' <summary>
    ''' Проверяет наличие ошибок
    ''' </summary>
    Private Function Verify() As Boolean
        ' Problems in either combo box are shown through tipValidation, and Validated reports
        ' whether both checks passed.
        Dim oValidationContext As New ValidationContext(tipValidation)
        oValidationContext.ValidateListControlSelection(ComboBoxAssetGroup)
        oValidationContext.ValidateListControlSelection(ComboBoxTypeAssert)

        Return oValidationContext.Validated
    End Function

    Private Sub AssetGroupDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        fnItemType()
        btnOk.Enabled = Verify()
        btnOk.Select()
    End Sub

    Private Sub fnItemType()
        ComboBoxTypeAssert.Items.Add(New AssetTypeItem(DBCommon.AssetsType.Estate))
        ComboBoxTypeAssert.Items.Add(New AssetTypeItem(DBCommon.AssetsType.Stock))
    End Sub

    Private Sub fnTypeAssert(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTypeAssert.SelectedIndexChanged
        Call updateComboGroup()
        ComboBoxAssetGroup.Enabled = ComboBoxTypeAssert.SelectedIndex >= 0
        btnOk.Enabled = Verify()
    End Sub

    Private Sub fnCBAssetAction(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxAssetGroup.SelectedIndexChanged
        updateComboAssets()
        btnOk.Enabled = Verify()
    End Sub

    Private Sub updateComboGroup()
        ' With no type selected, the group list and mkind stay as they are.
        If ComboBoxTypeAssert.SelectedIndex < 0 Then
            Return
        End If
        Dim flitGroup As AssetTypeItem = CType(ComboBoxTypeAssert.SelectedItem, AssetTypeItem)
        ' Reselecting the kind already applied keeps the current filter and group selection.
        If mkind = CInt(flitGroup.Value) Then
            Return
        End If

        mkind = CInt(flitGroup.Value)
        ComboBoxTypeAssert.BeginUpdate()
        ' The DataView is bound on first use only, and later calls reuse it. For example,
        ' switching from Estate to Stock replaces the previous RowFilter with "kind = " and the
        ' Stock value.
        If ComboBoxAssetGroup.DataSource Is Nothing Then
            ComboBoxAssetGroup.DataSource = mdsGroup.ItemGroup.DefaultView
        End If
        CType(ComboBoxAssetGroup.DataSource, DataView).RowFilter = String.Format("kind = {0} ", mkind)
        CType(ComboBoxAssetGroup.DataSource, DataView).Sort = "report_order_by"
        ' Clearing the group makes the user choose again for the new kind. Through
        ' SelectedIndexChanged, this also disables the tag list.
        ComboBoxAssetGroup.SelectedIndex = -1
        ComboBoxTypeAssert.EndUpdate()
    End Sub

    'Обновим список активов согласно группе
    Private Sub updateComboAssets()

        ' Without a group the tag list is disabled, but its old items are not cleared.
        If ComboBoxAssetGroup.SelectedIndex < 0 Then
            cmbAssestTag.Enabled = False

            Return
        End If

        cmbAssestTag.BeginUpdate()
        cmbAssestTag.Enabled = True
        cmbAssestTag.Items.Clear()
        Dim row As ItemGroupDS.ItemGroupRow = CType(CType(ComboBoxAssetGroup.SelectedItem, DataRowView).Row, ItemGroupDS.ItemGroupRow)

        Dim rowsByFilter() As AssetsTagItem = AssetsTagItem.CreateForItemGroup(row)
        ' A group with no tags leaves the list empty and disabled, so AssestTag then yields None.
        If rowsByFilter.Length > 0 Then
            cmbAssestTag.Items.AddRange(rowsByFilter)
        Else
            cmbAssestTag.SelectedIndex = -1
            cmbAssestTag.Enabled = False
        End If
        cmbAssestTag.EndUpdate()
    End Sub
    Public ReadOnly Property SelectGroupId() As Guid
        Get
            Dim obj As Object = ComboBoxAssetGroup.SelectedValue
            ' No selected group returns Nothing, which for a Guid is Guid.Empty.
            If obj Is Nothing Then
                Return Nothing
            Else
                Return CType(obj, Guid)
            End If
        End Get
    End Property
    Public ReadOnly Property AssestTag() As DBCommon.AssetsTag
        Get
            Dim typeAssets As DBCommon.AssetsTag

            ' No tag chosen maps to AssetsTag.None.
            If cmbAssestTag.SelectedIndex < 0 Then
                typeAssets = DBCommon.AssetsTag.None
            Else
                typeAssets = CType(cmbAssestTag.SelectedItem, AssetsTagItem).Value

            End If

            Return typeAssets
        End Get
    End Property
End Class
End Namespace
