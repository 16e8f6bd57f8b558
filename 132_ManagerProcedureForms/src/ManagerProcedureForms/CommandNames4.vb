' String command identifiers shared by the items toolbar actions and ItemsController, whose Select
' Case matches incoming command names against these constants.
Namespace ManagerProcedureForms
    Public NotInheritable Class CommandNames4
        Public Const NewItemsMenuCommand As String = "NewItemsMenu"
        Public Const NewItemCommand As String = "NewItem"
        Public Const NewGroupCommand As String = "NewGroup"
        Public Const RefreshCommand As String = "Refresh"
        Public Const ExpandMassaGroupsCommand As String = "ExpandMassaGroups"
    End Class
End Namespace
