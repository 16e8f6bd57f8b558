Imports System.Xml
Imports GARTARO.Domain
Imports OBVEVO.Data.ItemListDSTableAdapters
Imports OBVEVO.Data.ItemsForBiddingDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The items of the procedures' estate (конкурсная масса) and of a citizen's property
    ''' (ItemList; is_personal): groups, numbers, the sale and the exposure on the data mart.
    ''' </summary>
    Public NotInheritable Class ItemListBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal condition As String, ByVal ParamArray values As Object()) As ItemListDS
            Return ReadOn(Nothing, Nothing, condition, values)
        End Function

        Private Shared Function ReadOn(ByVal connection As IDbConnection, ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As ItemListDS
            Dim result As New ItemListDS()
            Call New ItemListTableAdapter() With {.Connection = connection, .Transaction = transaction}.FillWhere2(result.ItemList, condition, values)
            Return result
        End Function

        Private Const OfEstate As String = "ItemList.manproc_id = @p0 AND ItemList.is_personal IS NOT TRUE"

        ''' <summary>A new item row of the data set (not yet added): new id, available, neither excluded nor sold.</summary>
        Public Shared Function NewItemListRow(ByVal ds As ItemListDS) As ItemListDS.ItemListRow
            Dim row As ItemListDS.ItemListRow = ds.ItemList.NewItemListRow()
            row.item_id = Guid.NewGuid()
            row.is_available = True
            row.item_exclude = False
            row.item_sold = False
            row.is_personal = False
            row.has_pinned_file = False
            ' The petition import appends to a new item's comment.
            row.comment = String.Empty
            Return row
        End Function

        Public Shared Function Create(ByVal ds As ItemListDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Return SaveNew(New ItemListTableAdapter() With {.Transaction = transaction}, ds.ItemList, "item_id")
        End Function

        Public Shared Sub Update(ByVal ds As ItemListDS)
            Call New ItemListTableAdapter().Update(ds.ItemList)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As ItemListDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New ItemListTableAdapter() With {.Transaction = transaction}.Update(ds.ItemList)
        End Sub

        Public Shared Sub Delete(ByVal itemId As Guid)
            Call New ItemListTableAdapter().DeleteById(itemId)
        End Sub

        Public Shared Function GetById(ByVal itemId As Guid) As ItemListDS
            Return Read("ItemList.item_id = @p0", itemId)
        End Function

        ''' <summary>The items of a group of a procedure.</summary>
        Public Shared Function GetByGroup(ByVal manProcId As Guid, ByVal groupId As Guid) As ItemListDS
            Return Read("ItemList.manproc_id = @p0 AND ItemList.group_id = @p1", manProcId, groupId)
        End Function

        Public Shared Function GetItemLisByManprocIdAndGroupId(ByVal manProcId As Guid, ByVal groupId As Guid) As ItemListDS
            Return GetByGroup(manProcId, groupId)
        End Function

        ''' <summary>The items of a group in all procedures.</summary>
        Public Shared Function GetAllByGroup(ByVal groupId As Guid) As ItemListDS
            Return Read("ItemList.group_id = @p0", groupId)
        End Function

        ''' <summary>The items of a procedure's estate.</summary>
        Public Shared Function GetList(ByVal manProcId As Guid) As ItemListDS
            Return Read(OfEstate, manProcId)
        End Function

        Public Shared Function GetItemList(ByVal manProcId As Guid) As ItemListDS
            Return GetList(manProcId)
        End Function

        ''' <summary>The items of a citizen's property.</summary>
        Public Shared Function GetByManprocIdAndisPersonal(ByVal manProcId As Guid) As ItemListDS
            Return Read("ItemList.manproc_id = @p0 AND ItemList.is_personal = TRUE", manProcId)
        End Function

        Public Shared Function GetItemListForIG(ByVal manProcId As Guid) As ItemListDS
            Return GetByManprocIdAndisPersonal(manProcId)
        End Function

        ''' <summary>All items of a procedure: the estate and a citizen's property.</summary>
        Public Shared Function GetListForKMAndIG(ByVal manProcId As Guid) As ItemListDS
            Return Read("ItemList.manproc_id = @p0", manProcId)
        End Function

        Public Shared Function GetKMItemListCount(ByVal manProcId As Guid) As Integer
            Return New ItemListTableAdapter().CountWhere("manproc_id = @p0 AND is_personal IS NOT TRUE", manProcId)
        End Function

        ''' <summary>The receivables (the group DeptorsDebt) of a procedure.</summary>
        Public Shared Function GetDeptorDebtsList(ByVal manProcId As Guid) As ItemListDS
            Return GetByGroup(manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt))
        End Function

        ''' <summary>The money of a debtor's bank account (the cash items tied to it).</summary>
        Public Shared Function GetCashAssetsByAccountId(ByVal manProcId As Guid, ByVal deptorAccountId As Guid) As ItemListDS
            Return Read("ItemList.manproc_id = @p0 AND ItemList.bank = @p1", manProcId, deptorAccountId)
        End Function

        ''' <summary>The items of a procedure's estate that the user's filter finds (all without one).</summary>
        Public Shared Function GetByFilter(ByVal manProcId As Guid, Optional ByVal filterWhere As String = Nothing, Optional ByVal filterParams As IList = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ItemListDS
            Dim result As New ItemListDS()
            FillFiltered(New ItemListTableAdapter() With {.Connection = connection}, result.ItemList, ItemListTableAdapter.SelectText, filterWhere, filterParams, OfEstate, manProcId)
            ItemListTableAdapter.SetGroupNames(result.ItemList)
            Return result
        End Function

        ''' <summary>The receivables of a procedure that the user's filter finds.</summary>
        Public Shared Function GetDeptorDebtsByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As ItemListDS
            Dim result As New ItemListDS()
            FillFiltered(New ItemListTableAdapter(), result.ItemList, ItemListTableAdapter.SelectText, filterWhere, filterParams, "ItemList.manproc_id = @p0 AND ItemList.group_id = @p1",
                         manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt))
            ItemListTableAdapter.SetGroupNames(result.ItemList)
            Return result
        End Function

        ''' <summary>The items pledged for a claim (ItemListCreditorClaim).</summary>
        Public Shared Function GetByClaimId(ByVal claimId As Guid) As ItemListDS
            Return Read("ItemList.item_id IN (SELECT LC.item_id FROM ItemListCreditorClaim AS LC WHERE LC.claim_id = @p0)", claimId)
        End Function

        ''' <summary>The items of a procedure pledged for some claim.</summary>
        Public Shared Function GetMortgageItemByManProcId(ByVal manProcId As Guid) As ItemListDS
            Return Read("ItemList.manproc_id = @p0 AND ItemList.item_id IN (SELECT LC.item_id FROM ItemListCreditorClaim AS LC)", manProcId)
        End Function

        ''' <summary>Per pledged item of the procedure, the name of the creditor it is pledged to.</summary>
        Public Shared Function GetItemsClaimList(ByVal manProcId As Guid) As Dictionary(Of Guid, String)
            Dim table As New DataTable()
            Call New BOQuery().Fill(table, "SELECT LC.item_id, COALESCE(CR.name, '') AS pawnholder FROM ItemListCreditorClaim AS LC INNER JOIN CreditorClaim AS CC ON CC.claim_id = LC.claim_id" &
                " LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id WHERE CC.manproc_id = @p0 OR CR.manproc_id = @p0", manProcId)
            Dim result As New Dictionary(Of Guid, String)
            For Each row As DataRow In table.Rows
                result(DirectCast(row("item_id"), Guid)) = CStr(row("pawnholder"))
            Next
            Return result
        End Function

        ''' <summary>The greatest item number of the procedure (0 for none).</summary>
        Public Shared Function GetLastNumber(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Integer
            Dim number As Object = New ItemListTableAdapter() With {.Transaction = transaction}.MaxNumber(manProcId)
            Return If(number Is Nothing, 0, Convert.ToInt32(number))
        End Function

        ''' <summary>The item with the greatest number of the procedure (no row for none).</summary>
        Public Shared Function GetLastItemNumber(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ItemListDS
            Return ReadOn(Nothing, transaction, "ItemList.manproc_id = @p0 AND ItemList.item_number = (SELECT MAX(L.item_number) FROM ItemList AS L WHERE L.manproc_id = @p0)", manProcId)
        End Function

        ''' <summary>The balance value of a procedure's estate.</summary>
        Public Shared Function GetBalancePrice(ByVal manProcId As Guid) As Decimal
            Return GetList(manProcId).ItemList.Where(Function(r) Not r.Isprice_balanceNull()).Sum(Function(r) r.price_balance)
        End Function

        ''' <summary>Moves an item (read into the data set) to another group with a mark of the group's kind.</summary>
        Public Shared Sub ChangeGroup(ByVal ds As ItemListDS, ByVal itemId As Guid, ByVal groupId As Guid, ByVal tag As DBCommon.AssetsTag)
            Dim row As ItemListDS.ItemListRow = ds.ItemList.FirstOrDefault(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.item_id = itemId)
            If row Is Nothing Then
                ds.ItemList.Merge(GetById(itemId).ItemList)
                row = ds.ItemList.FirstOrDefault(Function(r) r.item_id = itemId)
                If row Is Nothing Then Return
            End If
            row.group_id = groupId
            row.tag = tag
        End Sub

        Public Shared Sub UpdateHasPinnedFile(ByVal itemId As Guid, ByVal hasPinnedFile As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New ItemListTableAdapter() With {.Transaction = transaction}.UpdateColumn(itemId, "has_pinned_file", hasPinnedFile)
        End Sub

        Public Shared Sub UpdateHasPinnedFileAllToFalse()
            Call New BOQuery().Run("UPDATE ItemList SET has_pinned_file = @p0", False)
        End Sub

        ''' <summary>Marks items as exposed on the data mart for bidding, or not.</summary>
        Public Shared Sub UpdateAtDMForBiddingByItemId(ByVal itemIds As IEnumerable(Of Guid), ByVal atDataMart As Boolean)
            Dim adapter As New ItemListTableAdapter()
            For Each id As Guid In itemIds
                adapter.UpdateColumn(id, "at_dm_for_bidding", atDataMart)
            Next
        End Sub

        ''' <summary>Per item of the procedure's estate, whether it is exposed on the data mart.</summary>
        Public Shared Function GetDMItemsForBiddingIdsAndStatus(ByVal manProcId As Guid) As Dictionary(Of Guid, Boolean)
            Return GetList(manProcId).ItemList.ToDictionary(Function(r) r.item_id, Function(r) Not r.Isat_dm_for_biddingNull() AndAlso r.at_dm_for_bidding)
        End Function

        ''' <summary>The items of the estate still on offer (neither excluded nor sold) for the data mart's exposure.</summary>
        Public Shared Function GetDatamartItemsForBidding(ByVal manProcId As Guid) As ItemsForBiddingDS
            Dim result As New ItemsForBiddingDS()
            Call New ItemsForBiddingTableAdapter().FillForBidding(result.ItemsForBidding, manProcId)
            Return result
        End Function

        ''' <summary>To whom the procedure's items are offered.</summary>
        Public Shared Function GetRecepientsInfoByManprocId(ByVal manProcId As Guid) As ItemsForBiddingDS.ItemsRecepientsDataTable
            Dim result As New ItemsForBiddingDS()
            Call New ItemsForBiddingTableAdapter().FillRecepients(result.ItemsRecepients, manProcId)
            Return result.ItemsRecepients
        End Function

        Public Shared Sub UpdateRecepientsInfo(ByVal table As ItemsForBiddingDS.ItemsRecepientsDataTable)
            Dim adapter As New ItemsForBiddingTableAdapter()
            For Each row As ItemsForBiddingDS.ItemsRecepientsRow In table.Where(Function(r) r.RowState = DataRowState.Modified OrElse r.RowState = DataRowState.Added)
                adapter.UpdateRecepients(row)
            Next
            table.AcceptChanges()
        End Sub

        ''' <summary>The stage of bidding an item's state stands for.</summary>
        Public Shared Function GetBiddingStageByItemState(ByVal excluded As Boolean, ByVal sold As Boolean, ByVal available As Boolean, ByVal atBalance As Boolean, ByVal writtenOff As Boolean) As Integer
            If sold Then Return BiddingItemStages.Sold
            If excluded OrElse writtenOff Then Return BiddingItemStages.Exit
            If Not available Then Return BiddingItemStages.Miss
            Return BiddingItemStages.Inventory
        End Function

        ''' <summary>The category of bidding the items of a group (or of its parent system group) fall in.</summary>
        Public Shared Function GetBiddingCategoryByGroup(ByVal group As ItemGroupDS.ItemGroupRow) As Integer
            Dim ids As Guid() = {group.group_id, If(group.Isparent_group_idNull(), Guid.Empty, group.parent_group_id)}
            Dim isIn As Func(Of DBCommon.SystemItemGroups(), Boolean) = Function(groups) groups.Any(Function(g) ids.Contains(DBCommon.GetGuid(g)))
            If isIn({DBCommon.SystemItemGroups.Buildings, DBCommon.SystemItemGroups.Constructions, DBCommon.SystemItemGroups.LandPlot, DBCommon.SystemItemGroups.InsulatedSpace,
                     DBCommon.SystemItemGroups.IncomplConstr, DBCommon.SystemItemGroups.RealEstate}) Then Return BiddingItemCategories.Immovable
            If isIn({DBCommon.SystemItemGroups.Transport, DBCommon.SystemItemGroups.Movable}) Then Return BiddingItemCategories.Movable
            If isIn({DBCommon.SystemItemGroups.Equipment, DBCommon.SystemItemGroups.OS}) Then Return BiddingItemCategories.Equipment
            If isIn({DBCommon.SystemItemGroups.LongInvestments, DBCommon.SystemItemGroups.ShortInvestments, DBCommon.SystemItemGroups.Stock, DBCommon.SystemItemGroups.OtherSecurities}) Then Return BiddingItemCategories.Securities
            If isIn({DBCommon.SystemItemGroups.DeptorsDebt}) Then Return BiddingItemCategories.DebtorDebts
            Return BiddingItemCategories.Other
        End Function

        ''' <summary>The EFRSB property classes the items of a group were last given (JSON list; "[]" for none).</summary>
        Public Shared Function GetFedresursClassJsonByGroup(ByVal group As ItemGroupDS.ItemGroupRow) As String
            Dim json As Object = New BOQuery().Value("SELECT fedresurs_class_json FROM ItemList WHERE group_id = @p0 AND fedresurs_class_json IS NOT NULL ORDER BY item_number DESC", group.group_id)
            Return If(json Is Nothing, "[]", CStr(json))
        End Function

        ''' <summary>
        ''' The node of an item in the XML of a document's estate table (name, number, prices,
        ''' quantity); the permanent and available (not excluded, not sold) sums and quantities
        ''' are handed back.
        ''' </summary>
        Public Shared Function PrepareItemListNode(ByVal row As ItemListDS.ItemListRow, ByVal doc As XmlDocument, ByRef sum As Double, ByRef sumAvailable As Double,
                                                   ByRef quantity As Double, ByRef quantityAvailable As Double) As XmlNode
            Dim node As XmlNode = doc.CreateElement("item")
            Dim add As Action(Of String, Object) = Sub(name, value)
                                                       Dim child As XmlNode = doc.CreateElement(name)
                                                       child.InnerText = If(value Is Nothing OrElse TypeOf value Is DBNull, String.Empty, Convert.ToString(value))
                                                       node.AppendChild(child)
                                                   End Sub
            add("name", row("name"))
            add("inventory_number", row("inventory_number"))
            add("item_number", row("item_number"))
            add("price_balance", row("price_balance"))
            add("price_permanent", row("price_permanent"))
            add("quantity", row("quantity"))
            sum = If(row.Isprice_permanentNull(), 0, CDbl(row.price_permanent))
            quantity = If(row.IsquantityNull(), 0, row.quantity)
            Dim available As Boolean = Not (Not row.Isitem_excludeNull() AndAlso row.item_exclude) AndAlso Not (Not row.Isitem_soldNull() AndAlso row.item_sold)
            sumAvailable = If(available, sum, 0)
            quantityAvailable = If(available, quantity, 0)
            Return node
        End Function

    End Class

End Namespace
