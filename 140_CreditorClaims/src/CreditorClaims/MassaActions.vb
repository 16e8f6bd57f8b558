Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' Defines shared, checked-type toolbar actions, each pairing a command id string with a caption
''' and an icon. A dispatcher must compare against these exact id strings.
''' </summary>
Public Class MassaActions

    Public Class MassaActionList
        Public Shared MassaAllByGroupAction As New Action("MassaAllSectionByGroup", "Всё по группам", "dept.gif", ActionTypes.Checked)
        Public Shared MassaAllByListAction As New Action("MassaAllSectionByList", "Всё одним списком", "dept.gif", ActionTypes.Checked)
        Public Shared MassaDeptorsPropertyAction As New Action("MassaDeptorsPropertySection", "Имущество должника, находящееся у третьих лиц", "third.gif", ActionTypes.Checked)
        Public Shared PersonalItemListAction As New Action("PersonalItemList", "Имущество гражданина", "dept.gif", ActionTypes.Checked)
        ''' <summary>
        ''' The two auction entries have distinct ids, "Auction2" and "Auction".
        ''' </summary>
        Public Shared AuctionAction As New Action("Auction2", "Торги", "dept.gif", ActionTypes.Checked)
        Public Shared OldAuctionAction As New Action("Auction", "Торги (старый вариант)", "dept.gif", ActionTypes.Checked)
    End Class

End Class
End Namespace
