Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Analytics
Imports GALRIRIX.KmImport

Namespace CreditorClaims
''' <summary> Форма выбора параметров импорта КМ </summary>

Public Class ImportAssetsForm
#Region "Формы импорта. Константы."
    Private Const FORMNAME_23 As String = "Инвентаризационная опись основных средств [ОКУД 0317001]" 'форма №23
    Private Const FORMNAME_31 As String = "Инвентаризационная опись ТМЦ [ОКУД 0317004]" 'форма №31
    Private Const FORMNAME_24 As String = "Акт инвентаризации расчетов с дебиторами и кредиторами [ОКУД 0317015]" 'форма №24
#End Region

#Region "Fields"
    Private _assetGroupCount As Integer
    Private _assetGroupList As New ArrayList
    Private _itemGroupDS As ItemGroupDS        ' для группы объектов конкурсной массы
    Private _formType As typeKM = typeKM.None
#End Region
    ''' <param name="createdGroupId">Guid последнего созданного (импортированного) дела</param>
    Public Sub New(ByVal createdGroupId As Guid)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Adding items selects nothing, so no selection event fires before _itemGroupDS is loaded
        ' below.
        InitializeForm()
        ' задаем фильтрацию для групп объектов КМ
        ' этот список статичен, его вполне можно загружать и тут, хотя правильнее было бы делать это в одном из потоков
        _itemGroupDS = BO.ItemGroupBO.GetGroupTree(createdGroupId)
        ' Add any initialization after the InitializeComponent() call.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub InitializeForm()
        ComboBoxDocumentType.Items.AddRange(New String() {FORMNAME_23, FORMNAME_31, FORMNAME_24})
    End Sub

    Private Sub FormImportAssets_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        btnOK.Enabled = ValForm()
    End Sub

    Public Sub RefreshAssetGroups()
        ' Returns early when the form type has not changed, so choosing the same form again keeps
        ' the user's group choice. _formType starts as None, so the first call with no form
        ' chosen changes nothing.
        If _formType = TypeKmForImport Then Return
        _formType = TypeKmForImport

        Dim parentGroup As DBCommon.SystemItemGroups
        Select Case _formType
            Case typeKM.OS 'форма №23
                parentGroup = DBCommon.SystemItemGroups.OS
            Case typeKM.Material 'форма №31
                parentGroup = DBCommon.SystemItemGroups.Resources
            Case typeKM.DebtorDepts 'форма №24
                parentGroup = DBCommon.SystemItemGroups.DeptorsDebt
            Case Else 'при любом другом значении enum TypeKM
                ComboBoxAssetGroup.Enabled = False
                ComboBoxAssetGroup.SelectedItem = -1
                Exit Sub
        End Select

        ' The data source is bound only once. Later calls change only the filter and sort of the
        ' same DefaultView.
        If ComboBoxAssetGroup.DataSource Is Nothing Then
            ComboBoxAssetGroup.DisplayMember = "name"
            ComboBoxAssetGroup.ValueMember = "group_id"
            ComboBoxAssetGroup.DataSource = _itemGroupDS.ItemGroup.DefaultView
        End If
        ' Keeps the system parent group and its direct children only. Deeper descendants are
        ' filtered out.
        CType(ComboBoxAssetGroup.DataSource, DataView).RowFilter = _
            String.Format("group_id = '{0}' OR parent_group_id = '{0}'", DBCommon.GetGuid(parentGroup))
        CType(ComboBoxAssetGroup.DataSource, DataView).Sort = "report_order_by"

        ComboBoxAssetGroup.Enabled = True
        ' A single match is picked for the user. Otherwise nothing is selected, and validation
        ' fails until a group is chosen.
        If ComboBoxAssetGroup.Items.Count = 1 Then
            ComboBoxAssetGroup.SelectedIndex = 0
        Else
            ComboBoxAssetGroup.SelectedIndex = -1
        End If
    End Sub

    Private Function ValForm() As Boolean
        Dim validContext As New Validation.ValidationContext(tipValidation)

        'проверка пользователь выбрал форму инвентаризации или нет
        validContext.ValidateListControlSelection(ComboBoxDocumentType)

        'проверка пользователь выбрал группу объектов КМ или нет
        validContext.ValidateListControlSelection(ComboBoxAssetGroup)

        ' The path box is read-only and is set only from the file dialog.
        validContext.ValidateRequired(TextBoxPath, -1, False)

        Return validContext.Validated

    End Function

    Private Sub FormImportAssets_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles TextBoxPath.TextChanged, ComboBoxAssetGroup.SelectedIndexChanged
        btnOK.Enabled = ValForm()
    End Sub

    Private Sub ComboBoxDocumentType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        ComboBoxDocumentType.SelectedIndexChanged
        ' The group list is refreshed before validation, so ValForm sees the group list for the
        ' new form type.
        RefreshAssetGroups()
        btnOK.Enabled = ValForm()
    End Sub

    Private Sub ButtonSelectPath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSelectPath.Click

        Dim openFile As New OpenFileDialog
        openFile.Filter = "Документы Excel (*.xls)|*.xls"
        ' This checks the file only when it is picked. The file can disappear before OK, so
        ' ButtonOK_Click checks again.
        openFile.CheckFileExists = True
        openFile.DefaultExt = "xls"
        openFile.Title = "Выбор документа инвентаризационной описи"
        openFile.FileName = ""
        If openFile.ShowDialog(Me) = DialogResult.OK Then
            TextBoxPath.Text = openFile.FileName
        End If
        openFile.Dispose()
    End Sub

    Public ReadOnly Property TypeKmForImport() As typeKM
        Get
            ' With no form chosen this yields None, which makes RefreshAssetGroups disable
            ' the group box.
            If ComboBoxDocumentType.SelectedIndex < 0 Then Return typeKM.None
            ' Matching is done by display text, so each constant serves as both the list label and
            ' the key for its type.
            Select Case CStr(ComboBoxDocumentType.SelectedItem)
                Case FORMNAME_23
                    Return typeKM.OS
                Case FORMNAME_24
                    Return typeKM.DebtorDepts
                Case FORMNAME_31
                    Return typeKM.Material
                Case Else
                    Return typeKM.None
            End Select
        End Get
    End Property

    Public ReadOnly Property SelectItemAssistantGroup() As ItemGroupDS.ItemGroupRow
        Get
            ' тут мы возвращаем выбранную групппу объектов КМ
            If Not ComboBoxAssetGroup.Enabled Then Return Nothing

            Return CType(CType(ComboBoxAssetGroup.SelectedItem, DataRowView).Row, ItemGroupDS.ItemGroupRow)
        End Get
    End Property

    Public ReadOnly Property SelectFileName() As String
        Get
            Return TextBoxPath.Text
        End Get
    End Property

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'ПРОВЕРКА что выбранный файл существует
        If Not System.IO.File.Exists(TextBoxPath.Text) Then
            Alert.Warning(Me, String.Format("Файл не найден: " & vbCrLf & " {0}", SelectFileName))
            TextBoxPath.Select()
            ' btnOK has DialogResult OK, which would close the dialog. Resetting it to None keeps
            ' the dialog open.
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

End Class
End Namespace
