Option Strict On

Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Data

' The tables the document master (MasterDialogs) writes into its props as of a report date or for
' the creditors chosen in it: rows of an HTML table in the form of GetItemListWriteOff, amounts in
' thousands when the settings ask for it.
Partial Public MustInherit Class BaseGenerator

    Private Shared Function AmountFormat(ByRef divider As Integer) As String
        divider = If(Settings.Instance.AIsUnitThousand, 1000, 1)
        Return If(Settings.Instance.AIsUnitThousand, "{0:0.000}", "{0:0.00}")
    End Function

    Private Shared Sub AppendRow(ByVal result As StringBuilder, ByVal number As Integer, ByVal name As String, ByVal textFormat As String, ByVal ParamArray amounts As Double())
        result.Append("<tr align=""center""><td>" & number & "</td><td align=""left"">" & name & "</td>")
        For Each amount As Double In amounts
            result.Append("<td align=""right"">" & String.Format(textFormat, amount) & "</td>")
        Next
        result.Append("</tr>")
    End Sub

    Private Shared Sub AppendTotal(ByVal result As StringBuilder, ByVal textFormat As String, ByVal total As Double)
        result.Append("<tr align=""center""><td align=""left"" colspan=""2""><b>Итого:</b></td><td align=""right""><b>" & String.Format(textFormat, total) & "</b></td></tr>")
    End Sub

    ''' <summary>The estate on a date: the items taken in and neither sold nor written off by then, at their inventory value.</summary>
    Public Function GetItemListTable(ByVal bydate As Date) As String
        Dim result As New StringBuilder, divider As Integer, total As Double = 0, number As Integer = 1
        Dim textFormat As String = AmountFormat(divider)
        For Each item As ItemListDS.ItemListRow In ItemListCache.ItemList
            If item.item_sold AndAlso Not item.Isdate_soldNull() AndAlso item.date_sold.Date <= bydate.Date Then Continue For
            If item.is_write_off AndAlso Not item.Iswrite_off_dateNull() AndAlso item.write_off_date.Date <= bydate.Date Then Continue For
            Dim price As Double = If(item.Isprice_permanentNull(), 0, CDbl(item.price_permanent)) / divider
            AppendRow(result, number, item.name, textFormat, price)
            total += price
            number += 1
        Next
        AppendTotal(result, textFormat, total)
        Return result.ToString()
    End Function

    ''' <summary>The items of the estate sold by a date, at their sale price.</summary>
    Public Function GetItemListSold(ByVal bydate As Date) As String
        Dim result As New StringBuilder, divider As Integer, total As Double = 0, number As Integer = 1
        Dim textFormat As String = AmountFormat(divider)
        For Each item As ItemListDS.ItemListRow In ItemListCache.ItemList
            If Not item.item_sold OrElse item.Isdate_soldNull() OrElse item.date_sold.Date > bydate.Date Then Continue For
            Dim price As Double = If(item.Isprice_soldNull(), 0, CDbl(item.price_sold)) / divider
            AppendRow(result, number, item.name, textFormat, price)
            total += price
            number += 1
        Next
        AppendTotal(result, textFormat, total)
        Return result.ToString()
    End Function

    ''' <summary>The registry of claims by queue on a date: claimed, paid, the share paid and the rest.</summary>
    Public Function GetQueueTable(ByVal bydate As Date) As String
        Dim result As New StringBuilder, divider As Integer, number As Integer = 1
        Dim textFormat As String = AmountFormat(divider)
        Dim args As New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID) With {.RegistryOff = Settings.Instance.ARegistryOff}
        args.InitAdvancedQueue(Settings.Instance.AdvancedQueue1, Settings.Instance.AdvancedQueue2, Settings.Instance.AdvancedQueue3, Settings.Instance.AdvancedQueue4)
        For Each queue As QueueItem In RegistryFacade.GetQueueTable(args, bydate, divider = 1000, DeptorID)
            AppendRow(result, number, queue.Name, textFormat, queue.Sum, queue.Cancel, queue.Percent, queue.Rest)
            number += 1
        Next
        Return result.ToString()
    End Function

    ''' <summary>The demands of the chosen creditors (GetCreditorDemand), one row each, with their total.</summary>
    Public Function GetCreditorDemandsTable(ByVal contactIds As Guid()) As String
        Dim result As New StringBuilder, divider As Integer, total As Double = 0, number As Integer = 1
        Dim textFormat As String = AmountFormat(divider)
        For Each contactId As Guid In contactIds
            Dim contacts As ContactDS = Data.BO.ContactBO.GetById(contactId, Nothing, Nothing)
            If contacts.Contact.Count = 0 Then Continue For
            Dim demand As Double = GetCreditorDemand(contactId) / divider
            AppendRow(result, number, Data.BO.ContactBO.GetFullName(contacts.Contact(0)), textFormat, demand)
            total += demand
            number += 1
        Next
        AppendTotal(result, textFormat, total)
        Return result.ToString()
    End Function

End Class
