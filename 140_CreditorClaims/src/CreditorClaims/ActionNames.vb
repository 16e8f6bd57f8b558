' String identifiers for the estate item actions, kept as constants so that controllers build
' toolbar entries from one shared name per action. Only the "Add" menu id is used directly in the
' shown controllers. The other ready-made actions come from ActionDefinitions.
Namespace CreditorClaims
''' <summary>
''' NotInheritable and holding only Const members, so callers read the names without creating an
''' instance.
''' </summary>
Public NotInheritable Class ActionNames
    ''' <summary>
    ''' Used as the id of the "Add" dropdown in both item controllers.
    ''' </summary>
    Public Const NewItemsAction As String = "NewItems"
    Public Const NewObjectAction As String = "NewObject"
    Public Const NewDebtAction As String = "NewDebt"

    Public Const NewGroupAction As String = "NewGroup"
    Public Const ChangeGroupAction As String = "ChangeGroup"
    Public Const ShowItemPropsAction As String = "ShowItemProps"
    Public Const ShowGroupPropsAction As String = "ShowGroupProps"
    Public Const SummaryTableAction As String = "SummaryTable"
    Public Const DeleteCustomItemAction As String = "DeleteCustomItem"
    Public Const DeleteCustomGroupAction As String = "DeleteCustomGroup"
    Public Const DeleteItemAction As String = "DeleteItem"
    Public Const DeleteItemByListAction As String = "DeleteItemByList"
    Public Const DeleteMenuAction As String = "DeleteMenu"
    Public Const CloneItemAction As String = "CloneItem"
    Public Const SplitMassaAction As String = "SplitMassa"
    Public Const OtherMenuAction As String = "OtherMenu"
    Public Const ShowDebtorDebtSummaryAction As String = "ShowDebtorDebtSummary"
    Public Const ExposureAction As String = "Exposure"

End Class
End Namespace
