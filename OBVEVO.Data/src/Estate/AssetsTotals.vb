Imports OBVEVO.Common
Imports OBVEVO.Data.BO

''' <summary>
''' The totals of the estate (конкурсная масса) for one node of its table: a group of items with
''' its subgroups, a sum of groups (the current and the non-current assets, the grand total), the
''' deposits, or a single item or debt. Each value is kept apart for what the estate includes and
''' what it excludes: the number of objects, their units (quantity), the residual (balance) value,
''' the market (estimated) value, the sale price and the market value taking the sale price of
''' what was sold.
''' </summary>
Public Class AssetsTotals

    Public ReadOnly Property grpId As Guid
    Public ReadOnly Property grpName As String
    Public ReadOnly Property AssetsType As DBCommon.AssetsType
    Public ReadOnly Property CurrentAssetsTag As DBCommon.AssetsTag
    Public ReadOnly Property SubGroup As New List(Of AssetsTotals)

    Public Property UnitInc As Double
    Public Property UnitExc As Double
    Public Property ItogCountInc As Integer
    Public Property ItogCountExc As Integer
    Public Property ItogBalancedInc As Double
    Public Property ItogBalancedExc As Double
    Public Property ItogEstimatedInc As Double
    Public Property ItogEstimatedExc As Double
    Public Property ItogSoldInc As Double
    Public Property ItogSoldExc As Double
    Public Property ItogoMarketPlaceInc As Double
    Public Property ItogoMarketPlaceExc As Double

    Public ReadOnly Property ItogUnitInc As Double
        Get
            Return UnitInc
        End Get
    End Property

    Public ReadOnly Property ItogUnitExc As Double
        Get
            Return UnitExc
        End Get
    End Property

    Public Sub New(ByVal groupId As Guid, ByVal name As String, ByVal type As DBCommon.AssetsType, ByVal tag As DBCommon.AssetsTag)
        grpId = groupId
        grpName = name
        AssetsType = type
        CurrentAssetsTag = tag
    End Sub

    ''' <summary>The totals of one item (an ItemList row) or one debt (a DeptorsDebt row), named after it.</summary>
    Public Sub New(ByVal row As DataRow)
        Me.New(Guid.Empty, String.Empty, DBCommon.AssetsType.Estate, DBCommon.AssetsTag.None)
        If IsDebt(row) Then
            grpId = CType(row("ID"), Guid)
            grpName = Text(row, "DebitorName")
        Else
            grpId = CType(row("item_id"), Guid)
            grpName = Text(row, "name")
        End If
        Add(row)
    End Sub

    Private Shared Function IsDebt(ByVal row As DataRow) As Boolean
        Return row.Table.Columns.Contains("DebitorName")
    End Function

    Private Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
        Return If(row.IsNull(column), String.Empty, Convert.ToString(row(column)))
    End Function

    Private Shared Function Number(ByVal row As DataRow, ByVal column As String) As Double
        Return If(Not row.Table.Columns.Contains(column) OrElse row.IsNull(column), 0.0, Convert.ToDouble(row(column)))
    End Function

    Private Shared Function Flag(ByVal row As DataRow, ByVal column As String) As Boolean
        Return row.Table.Columns.Contains(column) AndAlso Not row.IsNull(column) AndAlso Convert.ToBoolean(row(column))
    End Function

    ''' <summary>
    ''' Adds an item or a debt: an item counts its quantity as units, its residual (balance) value
    ''' and its market (estimated) value; a debt counts as one unit with what is still owed on it as
    ''' its residual value and its valuation as its market value. Excluded ones (item_exclude, a
    ''' debt not included) go to the excluded totals.
    ''' </summary>
    Private Sub Add(ByVal row As DataRow)
        Dim units, balanced, estimated As Double
        Dim excluded As Boolean
        If IsDebt(row) Then
            units = 1.0
            balanced = DeptorDebtsBO.GetCurrentSumm(CType(row, DeptorsDebtDS.DeptorsDebtRow))
            estimated = Number(row, "DebtValue")
            excluded = Flag(row, "not_included") OrElse Flag(row, "item_exclude")
        Else
            units = Number(row, "quantity")
            balanced = Number(row, "price_balance")
            estimated = Number(row, "price_estimation")
            excluded = Flag(row, "item_exclude")
        End If
        Dim sold As Double = If(Flag(row, "item_sold"), Number(row, "price_sold"), 0.0)
        Dim market As Double = If(Flag(row, "item_sold"), sold, estimated)
        If excluded Then
            ItogCountExc += 1 : UnitExc += units : ItogBalancedExc += balanced : ItogEstimatedExc += estimated : ItogSoldExc += sold : ItogoMarketPlaceExc += market
        Else
            ItogCountInc += 1 : UnitInc += units : ItogBalancedInc += balanced : ItogEstimatedInc += estimated : ItogSoldInc += sold : ItogoMarketPlaceInc += market
        End If
    End Sub

    ''' <summary>Adds a node below this one and its totals to this one's.</summary>
    Public Sub AddSubGroup(ByVal child As AssetsTotals)
        SubGroup.Add(child)
        ItogCountInc += child.ItogCountInc : ItogCountExc += child.ItogCountExc
        UnitInc += child.UnitInc : UnitExc += child.UnitExc
        ItogBalancedInc += child.ItogBalancedInc : ItogBalancedExc += child.ItogBalancedExc
        ItogEstimatedInc += child.ItogEstimatedInc : ItogEstimatedExc += child.ItogEstimatedExc
        ItogSoldInc += child.ItogSoldInc : ItogSoldExc += child.ItogSoldExc
        ItogoMarketPlaceInc += child.ItogoMarketPlaceInc : ItogoMarketPlaceExc += child.ItogoMarketPlaceExc
    End Sub

    ''' <summary>Totals the items of this group and of the groups below it that carry no mark (tag None).</summary>
    Public Sub CalculateAssets(ByVal items As ItemListDS)
        CalculateAssets(items, New HashSet(Of Guid)({grpId}))
    End Sub

    Private Sub CalculateAssets(ByVal items As ItemListDS, ByVal groups As HashSet(Of Guid))
        For Each item As ItemListDS.ItemListRow In items.ItemList
            If item.RowState = DataRowState.Deleted OrElse Not groups.Contains(item.group_id) Then Continue For
            If Not item.IstagNull() AndAlso item.tag <> DBCommon.AssetsTag.None Then Continue For
            Add(item)
        Next
    End Sub

    ''' <summary>Totals the debts (the group of the debtor's debts).</summary>
    Public Sub CalculateAssets(ByVal debts As DeptorsDebtDS)
        For Each debt As DeptorsDebtDS.DeptorsDebtRow In debts.DeptorsDebt
            If debt.RowState <> DataRowState.Deleted Then Add(debt)
        Next
    End Sub

    ''' <summary>
    ''' Builds the nodes of the groups below a group (their items and those of the groups below
    ''' them totalled), level by level, and puts them under it; its own totals already hold theirs.
    ''' </summary>
    Public Shared Sub CalculateSubGroupKm(ByVal items As ItemListDS, ByVal groups As ItemGroupDS, ByVal parent As AssetsTotals)
        For Each group As ItemGroupDS.ItemGroupRow In groups.ItemGroup.Where(Function(g) Not g.Isparent_group_idNull() AndAlso g.parent_group_id = parent.grpId).
                                                                      OrderBy(Function(g) If(g.Isreport_order_byNull(), 0, g.report_order_by)).ThenBy(Function(g) g.name)
            Dim child As New AssetsTotals(group.group_id, group.name, parent.AssetsType, DBCommon.AssetsTag.None)
            child.CalculateAssets(items, Subtree(groups, group.group_id))
            CalculateSubGroupKm(items, groups, child)
            parent.SubGroup.Add(child)
        Next
    End Sub

    Private Shared Function Subtree(ByVal groups As ItemGroupDS, ByVal groupId As Guid) As HashSet(Of Guid)
        Dim result As New HashSet(Of Guid)({groupId})
        Dim added As Boolean = True
        While added
            added = False
            For Each group As ItemGroupDS.ItemGroupRow In groups.ItemGroup
                If Not group.Isparent_group_idNull() AndAlso result.Contains(group.parent_group_id) AndAlso result.Add(group.group_id) Then added = True
            Next
        End While
        Return result
    End Function

    ''' <summary>
    ''' The nodes of the procedure's top groups of its estate (the citizen's property groups left
    ''' out), ordered by kind and report order: each totals its items and those of the groups below
    ''' it, the debtor's debts group its debts included in the estate. With subGroups each gets the
    ''' nodes of its groups below. The debts group counts no units; the VAT group is left out unless
    ''' the settings keep VAT (AVAT).
    ''' </summary>
    Public Shared Function CalculateGroupKm(ByVal manProcId As Guid, ByVal items As ItemListDS, Optional ByVal subGroups As Boolean = False) As IList
        Dim result As New List(Of AssetsTotals)
        Dim groups As ItemGroupDS = ItemGroupBO.GetList(manProcId)
        Dim debtsGroup As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt)
        Dim vatGroup As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.NDS)
        For Each group As ItemGroupDS.ItemGroupRow In groups.ItemGroup.Where(Function(g) g.Isparent_group_idNull()).
                                                                      OrderBy(Function(g) If(g.IskindNull(), 0, g.kind)).ThenBy(Function(g) If(g.Isreport_order_byNull(), 0, g.report_order_by))
            If group.group_id = vatGroup AndAlso Not Settings.Instance.AVAT Then Continue For
            Dim node As New AssetsTotals(group.group_id, group.name, CType(If(group.IskindNull(), 0, group.kind), DBCommon.AssetsType), DBCommon.AssetsTag.None)
            If group.group_id = debtsGroup Then
                node.CalculateAssets(DeptorDebtsBO.GetDeptors(manProcId, False))
            Else
                node.CalculateAssets(items, Subtree(groups, group.group_id))
            End If
            If subGroups Then CalculateSubGroupKm(items, groups, node)
            If group.group_id = debtsGroup Then
                node.UnitInc = 0
                node.UnitExc = 0
            End If
            result.Add(node)
        Next
        Return result
    End Function

    Private Shared Function Sum(ByVal groups As IList, ByVal name As String, ByVal type As DBCommon.AssetsType) As AssetsTotals
        Dim result As New AssetsTotals(Guid.Empty, name, type, DBCommon.AssetsTag.None)
        For Each group As AssetsTotals In groups
            If group.AssetsType = type Then result.AddSubGroup(group)
        Next
        Return result
    End Function

    ''' <summary>The non-current assets: the groups of kind Estate.</summary>
    Public Shared Function ExtrafloatingAssets(ByVal groups As IList) As AssetsTotals
        Return Sum(groups, "Внеоборотные активы", DBCommon.AssetsType.Estate)
    End Function

    ''' <summary>The current assets: the groups of kind Stock.</summary>
    Public Shared Function FloatingAssets(ByVal groups As IList) As AssetsTotals
        Return Sum(groups, "Оборотные активы", DBCommon.AssetsType.Stock)
    End Function

    ''' <summary>The items given as deposits (item_deposit), apart from the estate's total.</summary>
    Public Shared Function CreateDepositTotals(ByVal items As ItemListDS) As AssetsTotals
        Dim result As New AssetsTotals(Guid.Empty, "Задатки", DBCommon.AssetsType.Summary, DBCommon.AssetsTag.Deposit)
        For Each item As ItemListDS.ItemListRow In items.ItemList
            If item.RowState <> DataRowState.Deleted AndAlso Flag(item, "item_deposit") Then result.Add(item)
        Next
        Return result
    End Function

End Class
