' A dialog that collects the settings for a bulk import of balances from 1C: a date, the kind of
' item to import, a target asset group and, for fixed assets only, a 1C group. The chosen import
' kind drives FillAssetGroup, which narrows the group tree loaded in the constructor to one system
' group and its direct children. Every change to an input re-runs ValidateOk to enable or disable
' the OK button. The caller sets EndCalculatedРеriod for the date limit, fills the 1C groups
' through Fill1cGroup, then reads the choices back through the Select functions.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data.DBCommon
Imports GARTARO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GALRIRIX.Common.Utility

Namespace OBVEVO.Interop
''' <summary>
'''     окно выбора периода при массовом импорте остатков из 1С.
''' </summary>
Public Class FormMassaImport1C
    Inherits Form
    Private AssetGroupRow As ItemGroupDS.ItemGroupRow
    Private myEndCalculatedРеriod As Date
    Private myErrorPeriod As String
    Private myGroupTree As ItemGroupDS
    ''' <summary>
    ''' Starts at 0 and remembers the last kind FillAssetGroup handled, so the group filter is
    ''' rebuilt only when the selected kind actually changes.
    ''' </summary>
    Private myKmForImport As GALRIRIX.KmImport.typeKM = 0

    Sub New(ByVal ManProcID As Guid)
        Me.New(Date.Now, ManProcID)
    End Sub

    Sub New(ByVal DeffaultDate As Date, ByVal ManProcID As Guid)
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' The group tree is loaded once per form; FillAssetGroup later only filters this same
        ' table.
        myGroupTree = ItemGroupBO.GetGroupTree(ManProcID)
        txtDate.Text = DeffaultDate.ToShortDateString()
    End Sub

#Region " обработка события выбора объекта "

    Private Function ValidateOk() As Boolean
        Dim val As New ValidationContext(tipValidation)
        ' The upper-limit check runs only when a date is present, so an empty field reports just
        ' the missing value.
        If val.ValidateRequired(txtDate, -1, False) Then
            val.ValidateDateMax(txtDate, myEndCalculatedРеriod, myErrorPeriod)
        End If
        val.ValidateListControlSelection(ComboBoxAssetGroup)
        val.ValidateListControlSelection(ComboBoxKmImport)
        val.ValidateListControlSelection(ComboBox1cGroup)
        Return val.Validated
    End Function

    Private Sub ComboBoxKmImport_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxKmImport.SelectedIndexChanged
        FillAssetGroup()
        ' Relies on FillAssetGroup having just updated myKmForImport, so this must stay after that
        ' call.
        ComboBox1cGroup.Enabled = myKmForImport = GALRIRIX.KmImport.typeKM.OS
        btnOk.Enabled = ValidateOk()
    End Sub

    Private Sub EventChangeAssetGroup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxAssetGroup.SelectedIndexChanged, txtDate.TextChanged, ComboBox1cGroup.SelectedIndexChanged
        btnOk.Enabled = ValidateOk()
    End Sub
#End Region

    ''' <summary>
    ''' Items must implement GALRIRIX.KmImport.IEnumItem, or SelectItem1cGroup fails on the cast.
    ''' </summary>
    Public Sub Fill1cGroup(ByVal groups As IList)
        ComboBox1cGroup.Items.Clear()
        For Each gr As Object In groups
            ComboBox1cGroup.Items.Add(gr)
        Next
    End Sub


    Public Sub FillAssetGroup()
        ' The cache is updated before the Select, so a kind with no mapped group, such as
        ' DebtorDepts or None, is cached too and leaves the asset combo disabled until the kind
        ' changes. For example, switching from Материалы to Основные средства changes Material to
        ' OS and filters on the OS group.
        If myKmForImport <> TypeKmForImport() Then
            myKmForImport = TypeKmForImport()
            Dim igId As SystemItemGroups
            Select Case myKmForImport
                Case GALRIRIX.KmImport.typeKM.OS
                    igId = SystemItemGroups.OS
                Case GALRIRIX.KmImport.typeKM.Material
                    igId = SystemItemGroups.Resources
                Case GALRIRIX.KmImport.typeKM.Money
                    igId = SystemItemGroups.CashAssets
                Case GALRIRIX.KmImport.typeKM.WorkInProcess
                    igId = SystemItemGroups.Others
                Case GALRIRIX.KmImport.typeKM.NDS
                    igId = SystemItemGroups.NDS
                Case Else
                    ComboBoxAssetGroup.Enabled = False
                    Exit Sub
            End Select

            ' The combo is bound only on the first mapped kind; later calls just change the filter
            ' and sort of the same DefaultView.
            If ComboBoxAssetGroup.DataSource Is Nothing Then
                ComboBoxAssetGroup.DisplayMember = "name"
                ComboBoxAssetGroup.ValueMember = "group_id"
                ComboBoxAssetGroup.DataSource = myGroupTree.ItemGroup.DefaultView
            End If

            ' Keeps the system group row itself plus rows whose parent is that group, so only one
            ' level below it is listed.
            DirectCast(ComboBoxAssetGroup.DataSource, DataView).RowFilter = String.Format("group_id = '{0}' OR parent_group_id = '{0}'", GetGuid(igId))
            DirectCast(ComboBoxAssetGroup.DataSource, DataView).Sort = "report_order_by"

            ComboBoxAssetGroup.Enabled = True
            ' A single match is picked automatically; otherwise the selection is cleared so the
            ' user must choose.
            If ComboBoxAssetGroup.Items.Count = 1 Then
                ComboBoxAssetGroup.SelectedIndex = 0
            Else
                ComboBoxAssetGroup.SelectedIndex = -1
            End If
        End If

    End Sub


    ''' <summary>
    ''' Clearing the selection when a combo is disabled keeps a stale choice from being validated or
    ''' returned.
    ''' </summary>
    Private Sub EventCheckEnable(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxAssetGroup.EnabledChanged, ComboBox1cGroup.EnabledChanged
        If Not DirectCast(sender, Control).Enabled Then
            DirectCast(sender, ListControl).SelectedIndex = -1
        End If
    End Sub

    Public Property EndCalculatedРеriod() As Date
        Get
            Return myEndCalculatedРеriod
        End Get
        Set(ByVal Value As Date)
            myEndCalculatedРеriod = Value
            ' This message is what ValidateDateMax shows when the date is past the limit. The
            ' result of ValidateOk is not assigned to btnOk here.
            myErrorPeriod = String.Format("Бухгалтерские итоги рассчитаны до {0}. На указанную дату бухгалтерские итоги не рассчитаны!", myEndCalculatedРеriod.ToShortDateString)
            ValidateOk()
        End Set
    End Property

    Public Function TypeKmForImport() As GALRIRIX.KmImport.typeKM
        ' Items are matched by their exact display text; any other text maps to None.
        If ComboBoxKmImport.SelectedIndex < 0 Then Return GALRIRIX.KmImport.typeKM.None
        Select Case CType(ComboBoxKmImport.SelectedItem, String)
            Case "Основные средства"
                Return GALRIRIX.KmImport.typeKM.OS
            Case "Незавершенное строительство"
                Return GALRIRIX.KmImport.typeKM.WorkInProcess
            Case "Материалы"
                Return GALRIRIX.KmImport.typeKM.Material
            Case "Денежные средства"
                Return GALRIRIX.KmImport.typeKM.Money
            Case "Дебиторская задолженность"
                Return GALRIRIX.KmImport.typeKM.DebtorDepts
            Case "НДС (Налог на добавленную стоимость)"
                Return GALRIRIX.KmImport.typeKM.NDS
            Case Else
                Return GALRIRIX.KmImport.typeKM.None
        End Select
    End Function
    Public Function SelectItem1cGroup() As GALRIRIX.KmImport.IEnumItem
        Return CType(ComboBox1cGroup.SelectedItem, GALRIRIX.KmImport.IEnumItem)
    End Function
    Public Function SelectItemAssistantGroup() As ItemGroupDS.ItemGroupRow
        ' A disabled asset combo, as for kinds without a mapped group, yields Nothing.
        If Not ComboBoxAssetGroup.Enabled Then Return Nothing
        Return CType(DirectCast(ComboBoxAssetGroup.SelectedItem, DataRowView).Row, ItemGroupDS.ItemGroupRow)
    End Function
    Public Function SelectDate() As Date
        ' Accepts day.month.year with a four- or two-digit year, e.g. "5.3.2021" or "05.03.21";
        ' any other text makes ParseExact throw a FormatException.
        Return Date.ParseExact(txtDate.Text, New String() {"d.M.yyyy", "d.M.yy"}, System.Threading.Thread.CurrentThread.CurrentCulture, Globalization.DateTimeStyles.None)
    End Function
End Class
End Namespace
