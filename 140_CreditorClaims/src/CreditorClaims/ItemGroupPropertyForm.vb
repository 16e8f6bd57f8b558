' A dialog for editing an item group's name, asset kind and parent group. The constructor fills
' the kind combo with two AssetTypeItem entries and loads the candidate parent groups through
' BO.ItemGroupBO.GetAllParentGroup. LoadItemGroup can then copy an existing row into the controls.
' Changing the kind rebuilds a row filter over the loaded groups, so the parent combo lists only
' top-level, non-custom groups of that kind. Every edit revalidates and toggles OK, and callers
' read the result through GroupName, ParentGroup and Kind.
Imports OBVEVO.Analytics, OBVEVO.Data, OBVEVO.Data.DBCommon, OBVEVO.Common.Validation, OBVEVO.Common


Namespace CreditorClaims
Public Class ItemGroupPropertyForm
    Inherits System.Windows.Forms.Form

    Dim m_ItemGroups As ItemGroupDS

    Dim m_SelectedType As AssetTypeItem
    ''' <summary>
    ''' -1 means no group_type condition is added to the parent filter; LoadItemGroup replaces it
    ''' with the loaded row's type.
    ''' </summary>
    Dim m_GroupType As Integer = -1

    Public Sub New(ByVal id As Guid)
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        'Добавьте код инициализации после вызова InitializeComponent
        FillAssetTypes()
        m_ItemGroups = BO.ItemGroupBO.GetAllParentGroup(id)
        ComboBoxAssetGroup.DisplayMember = "name"
        ComboBoxAssetGroup.ValueMember = "group_id"

        GoogleAnalytics.Instance.SendScreen(Me.Text)

    End Sub

    Private Function ValidateForm() As Boolean
        Dim validate As New ValidationContext(tipValidation)
 
        validate.ValidateRequired(txtGroupName, -1, False)
        pvAssetGroup.ControlValidate(validate.ValidateListControlSelection(ComboBoxAssetGroup))
        pvTypeAsset.ControlValidate(validate.ValidateListControlSelection(ComboBoxTypeAssert))
        Return validate.Validated
    End Function

    Public Sub LoadItemGroup(ByVal row As OBVEVO.Data.ItemGroupDS.ItemGroupRow)
        Dim item As AssetTypeItem
        txtGroupName.Text = row.name
        ' Set before the kind is selected, because selecting a kind runs RefreshParentGroups,
        ' which reads this value into the filter.
        m_GroupType = row.group_type
        Me.Text = String.Format("Свойства группы — {0}", row.name)
        For Each item In ComboBoxTypeAssert.Items
            If CType(item.Value, Integer) = row.kind Then
                ComboBoxTypeAssert.SelectedItem = item
                Exit For
            End If
        Next
        ' This must come after the kind loop: selecting a kind refilters the parent combo and
        ' clears its selection, so setting the parent any earlier would be lost.
        ComboBoxAssetGroup.SelectedValue = row.parent_group_id
    End Sub

    Private Sub FillAssetTypes()
        ComboBoxTypeAssert.Items.Add(New AssetTypeItem(AssetsType.Estate))
        ComboBoxTypeAssert.Items.Add(New AssetTypeItem(AssetsType.Stock))
    End Sub

    Private Sub RefreshParentGroups()
        Dim sb As New System.Text.StringBuilder
        ' Skips the rebuild when the same item is still selected, so the chosen parent is not
        ' cleared again.
        If m_SelectedType Is ComboBoxTypeAssert.SelectedItem Then Exit Sub
        m_SelectedType = CType(ComboBoxTypeAssert.SelectedItem, AssetTypeItem)
        sb.Append(String.Format("NOT {0} and parent_group_id Is Null and iscustom = 0 and ", "group_id = '00000001-0000-0000-0000-000000000000'"))
        sb.AppendFormat("kind = {0} ", CType(m_SelectedType.Value, Integer))
        sb.AppendFormat("AND not group_id = '{0}' ", DBCommon.GetGuid(SystemItemGroups.Others))
        If m_GroupType >= 0 Then sb.AppendFormat("AND group_type = {0}", m_GroupType)

        ' The view is bound on the first kind selection, sorted by report_order_by and then
        ' group_id; later calls change only its RowFilter.
        If ComboBoxAssetGroup.DataSource Is Nothing Then
            m_ItemGroups.ItemGroup.DefaultView.Sort = "report_order_by, group_id ASC"
            ComboBoxAssetGroup.DataSource = m_ItemGroups.ItemGroup.DefaultView
        End If
        CType(ComboBoxAssetGroup.DataSource, DataView).RowFilter = sb.ToString()
        ComboBoxAssetGroup.Update()
        ' Clears the selection after refiltering, so a parent that belongs to the previous kind
        ' cannot stay selected.
        ComboBoxAssetGroup.SelectedIndex = -1
    End Sub

    Public ReadOnly Property GroupName() As String
        Get
            GroupName = txtGroupName.Text
        End Get
    End Property

    Public ReadOnly Property ParentGroup() As ItemGroupDS.ItemGroupRow
        Get
            ' This fails when no parent is selected; ValidateForm requires a selection before OK
            ' is enabled.
            ParentGroup = CType(CType(ComboBoxAssetGroup.SelectedItem, DataRowView).Row, ItemGroupDS.ItemGroupRow)
        End Get
    End Property

    Public ReadOnly Property Kind() As DBCommon.AssetsType
        Get
            Kind = CType(ComboBoxTypeAssert.SelectedItem, AssetTypeItem).Value
        End Get
    End Property

    Private Sub ComboBoxTypeAssert_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTypeAssert.SelectedIndexChanged
        RefreshParentGroups()
        ' The parent combo stays disabled until a kind is chosen, because its list depends on the
        ' kind filter.
        ComboBoxAssetGroup.Enabled = ComboBoxTypeAssert.SelectedIndex >= 0
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub Control_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGroupName.TextChanged, ComboBoxAssetGroup.SelectedIndexChanged
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub ItemGroupPropertyForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tabMain.Visible = True
        btnOk.Enabled = ValidateForm()
        btnOk.Select()
        If WinVersion.GetWindowsVersion = 9 Then
            pvTypeAsset.Visible = True
            pvAssetGroup.Visible = True
        End If
    End Sub

End Class

Public Class AssetTypeItem

    Private _value As AssetsType
    Private Const NonCurrentAssetsText As String = "Внеоборотные активы"
    Private Const CurrentAssetsText As String = "Оборотные активы"


    Public Sub New(ByVal value As AssetsType)
        _value = value
    End Sub

    Public ReadOnly Property Value() As AssetsType
        Get
            Value = _value
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Estate shows the non-current assets label; any other value, including Stock, shows the
        ' current assets label.
        If _value = AssetsType.Estate Then
            ToString = NonCurrentAssetsText
        Else
            ToString = CurrentAssetsText
        End If
    End Function

End Class
End Namespace
