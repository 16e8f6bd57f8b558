' Builds the grid's table of items for the current procedure (AMAState.ManProcId), loaded by the
' active filter and adjusted for display. DS_MassaItems runs the item query and, unless a filter
' parameter targets the inventory number, merges debtor debts into the same dataset.
' BuildItemTable takes that table and, when the view has a default group column, adds placeholder
' rows or row-count suffixes per group. It then normalises prices through ApplyRowRules and, when
' the view has default columns, fills the text columns with formatted numbers. DataSource calls
' BuildItemTable, so every read of it runs the queries again.
Imports System.Text.RegularExpressions
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Public Class ItemListPresenter
    Inherits GridViewState

    Private dsItemList_ As ItemListDS

#Region " Конструкторы "

    Sub New(view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        MyBase.CurrentFilter = Me.CurrentFilter
    End Sub

#End Region

#Region " Перегруженные св-ва "

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            Return BuildItemTable()
        End Get
    End Property

#End Region

    Public ReadOnly Property DS_MassaItems() As ItemListDS
        Get
            CheckFirstLoading()
            ' The " WHERE " prefix is passed so FilterWhere can be handed straight to the queries;
            ' FilterParams is then scanned for the inventory number parameter.
            Dim filter = New CombinedFilterParams(Me.CurrentFilter.First, " WHERE ")
            dsItemList_ = OBVEVO.Data.BO.ItemListBO.GetByFilter( _
            Me.AMAState.ManProcId, _
            filter.FilterWhere, _
            filter.FilterParams)

            Dim isDeptorRequiredApplaing As Boolean = True
            Dim regInvenetory As New Regex("finventory_number")

            For Each item As IDbDataParameter In filter.FilterParams
                ' The pattern has no anchors, so it matches any parameter name that contains
                ' finventory_number; one match is enough to skip the debtor debts.
                If regInvenetory.Match(item.ParameterName).Success Then
                    isDeptorRequiredApplaing = False
                End If
            Next

            If isDeptorRequiredApplaing Then
                Dim DeptorItems = ItemListBO.GetDeptorDebtsByFilter( _
              Me.AMAState.ManProcId, _
              filter.FilterWhere, _
             filter.FilterParams)
                ' With preserveChanges True, existing row values win over the incoming ones, and
                ' MissingSchemaAction.Error throws if the debt rows carry a column the item schema
                ' lacks.
                dsItemList_.Merge(DeptorItems, True, MissingSchemaAction.Error)
            End If
            Return dsItemList_
        End Get
    End Property

    Public Function BuildItemTable() As DataTable
        Dim dsCartoon As ItemListDS.ItemListDataTable = DS_MassaItems.ItemList
        If CType(Me.View, ExtGridControl).DefaultGroupColumn IsNot Nothing Then

            For Each dsGroup As ItemGroupDS.ItemGroupRow In ItemGroupBO.GetList(Me.AMAState.ManProcId).ItemGroup

                If Not (dsGroup.showall) Then
                    Dim idgroup As Guid = dsGroup.group_id

                    ' Only groups with showall False are handled; a group with no rows gets a
                    ' placeholder row, and a group with rows gets its count appended to g_name.
                    If System.Linq.Enumerable.LongCount(System.Linq.Enumerable.ToList(dsCartoon), Function(item As ItemListDS.ItemListRow) item.group_id = idgroup) = 0 Then
                        AddNewRow(dsCartoon, dsGroup)
                    Else
                        addNewRowWithSum(dsCartoon, dsGroup)
                    End If

                End If
            Next

        End If

        ' Runs after the group rows are added, so placeholder rows also pass through
        ' ApplyRowRules.
        For Each row As ItemListDS.ItemListRow In dsCartoon.Rows
            ApplyRowRules(row)
        Next
        If CType(Me.View, ExtGridControl).DefaultColumns IsNot Nothing Then
            For Each row As ItemListDS.ItemListRow In dsCartoon.Rows
                If row.Isprice_estimationNull = False Then
                    ' The "n" format uses the current culture, with group separators and two
                    ' decimals, e.g. 1234.5 becomes "1,234.50" under en-US.
                    row._price_estimation = row.price_estimation.ToString("n")
                End If
                If row.Isprice_balanceNull = False Then
                    row._price_balance = row.price_balance.ToString("n")
                End If
                If row.Isprice_permanentNull = False Then
                    row._price_permanent = row.price_permanent.ToString("n")
                End If
                If row.Isprice_soldNull = False Then
                    row._price_sold = row.price_sold.ToString("n")
                End If

                If row.IsquantityNull = False Then
                    row._quantity = row.quantity.ToString("n")
                End If
            Next


        End If
        Return dsCartoon
    End Function

    ''' <summary>
    ''' Order matters: item_sum is copied into the prices before the zero checks, so a zero item_sum
    ''' in the Resources or LandPlot group ends up as null prices, which leaves the grid cells
    ''' empty.
    ''' </summary>
    Public Sub ApplyRowRules(dsRow As ItemListDS.ItemListRow)

        If dsRow.Isitem_sumNull = False Then
            If dsRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Resources) OrElse dsRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.LandPlot) Then
                dsRow.price_estimation = dsRow.item_sum
                dsRow.price_balance = dsRow.item_sum
                dsRow.price_permanent = dsRow.item_sum
            End If
        End If


        ' A pledged item held by the mortgagee shows owned_by_price as its sold price, replacing
        ' any stored price_sold.
        If dsRow.item_deposit AndAlso dsRow.owned_by_mortgagee AndAlso dsRow.Isowned_by_priceNull = False Then
            dsRow.price_sold = dsRow.owned_by_price
        End If


        If dsRow.item_sold AndAlso dsRow.Isprice_soldNull = False Then
            dsRow.price_sold = dsRow.price_sold

        End If

        If dsRow.Isprice_balanceNull = False AndAlso dsRow.price_balance = 0 Then
            dsRow.Setprice_balanceNull()
        End If


        ' Zero is kept as a real value only for the Others group; in every other group a zero
        ' permanent price becomes null.
        If dsRow.Isprice_permanentNull = False AndAlso dsRow.price_permanent = 0 Then
            If dsRow.group_id.Equals(DBCommon.GetGuid(DBCommon.SystemItemGroups.Others)) = False Then
                dsRow.Setprice_permanentNull()
            End If
        End If

        If dsRow.Isprice_estimationNull = False AndAlso dsRow.price_estimation = 0 Then
            dsRow.Setprice_estimationNull()
        End If

        If dsRow.Isprice_soldNull = False AndAlso dsRow.price_sold = 0 Then
            dsRow.Setprice_soldNull()
        End If
    End Sub

    ''' <summary>
    ''' The new row has item_id Guid.Empty and the text "Добавить объект", so an empty group still
    ''' shows one row in the grouped grid.
    ''' </summary>
    Private Sub AddNewRow(categoryId As ItemListDS.ItemListDataTable, groupRow As ItemGroupDS.ItemGroupRow)
        Dim item As ItemListDS.ItemListRow


        item = categoryId.NewItemListRow()


        item.item_id = Guid.Empty
        item.manproc_id = Me.AMAState.ManProcId
        item.group_id = groupRow.group_id
        item.name = "Добавить объект"
        item.g_name = groupRow.name
        item.g_iscustom = groupRow.iscustom
        categoryId.Rows.Add(item)
    End Sub

    Private Sub addNewRowWithSum(categoryId As ItemListDS.ItemListDataTable, groupRow As ItemGroupDS.ItemGroupRow)
        Dim idgroup As Guid = groupRow.group_id
        ' This is a count of rows, not a money sum: a group "Tools" with 3 rows turns each row's
        ' g_name into "Tools – 3".
        Dim lgsum = System.Linq.Enumerable.LongCount(System.Linq.Enumerable.ToList(categoryId), Function(item As ItemListDS.ItemListRow) item.group_id = idgroup)
        Dim groupRows As IList(Of ItemListDS.ItemListRow) = System.Linq.Enumerable.ToList(System.Linq.Enumerable.Where(System.Linq.Enumerable.ToList(categoryId), Function(item As ItemListDS.ItemListRow) item.group_id = idgroup))
        If groupRows.Count > 0 Then
            For Each row As ItemListDS.ItemListRow In groupRows
                row.g_name &= " – " & lgsum
            Next
        End If
    End Sub

    Public Overrides Sub ClearDataSource()
        ' Only drops the cached dataset; the next DS_MassaItems read queries it again.
        dsItemList_ = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "item_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return FO.ItemListFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            Return OBVEVO.Data.FO.ItemListFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As BO.AMAFilterTypes
        Get
            Return BO.AMAFilterTypes.Items
        End Get
    End Property

End Class
End Namespace
