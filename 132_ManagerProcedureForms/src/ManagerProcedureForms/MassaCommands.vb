' Checked-type toolbar actions for switching the estate screens between sections: grouped or flat
' listing, property held by third parties, a citizen's property, and two auction variants.
Namespace ManagerProcedureForms
    Public Class MassaCommands

        Public Class MassaActions
            ''' <summary>
            ''' These command names are literals outside CommandNames4; ItemsController.DoCommand
            ''' has no Case for them, so there they go to the base controller.
            ''' </summary>
            Public Shared MassaGroupsAction As New OBVEVO.UIBase.Action("MassaAllSectionByGroup", "Всё по группам", "dept.gif", OBVEVO.UIBase.ActionTypes.Checked)
            Public Shared MassaListAction As New OBVEVO.UIBase.Action("MassaAllSectionByList", "Всё одним списком", "dept.gif", OBVEVO.UIBase.ActionTypes.Checked)
            Public Shared DeptorPropertyAction As New OBVEVO.UIBase.Action("MassaDeptorsPropertySection", "Имущество должника, находящееся у третьих лиц", "third.gif", OBVEVO.UIBase.ActionTypes.Checked)
            Public Shared PersonalItemsAction As New OBVEVO.UIBase.Action("PersonalItemList", "Имущество гражданина", "dept.gif", OBVEVO.UIBase.ActionTypes.Checked)
            Public Shared AuctionAction As New OBVEVO.UIBase.Action("Auction2", "Торги", "dept.gif", OBVEVO.UIBase.ActionTypes.Checked)
            Public Shared LegacyAuctionAction As New OBVEVO.UIBase.Action("Auction", "Торги (старый вариант)", "dept.gif", OBVEVO.UIBase.ActionTypes.Checked)
        End Class
    End Class
End Namespace
