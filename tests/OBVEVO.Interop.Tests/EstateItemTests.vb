Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' An estate item as the Excel estate import fills it (MassaObject over an item-list row).
''' </summary>
Public Class EstateItemTests

    <Fact>
    Public Sub ASaleDateMarksTheItemSold()
        Dim ds As New ItemListDS()
        Dim row = ds.ItemList.NewItemListRow()
        Dim item As New MassaObject(row, Guid.NewGuid())

        item.SoldDate = New Date(2020, 3, 1)

        Assert.Equal(New Date(2020, 3, 1), row.date_sold)
        Assert.True(row.item_sold)
        Assert.True(row.Isis_write_offNull() OrElse Not row.is_write_off)
    End Sub
End Class
