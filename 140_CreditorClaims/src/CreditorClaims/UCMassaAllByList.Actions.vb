' Actions for the compact list view. The Add dropdown offers only new object and new debt, and
' deletion uses the by-list delete action in both the toolbar and the popup.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class ItemsActionsCompactView
    Inherits EstateController

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions() As Action()
        Get
            ' No NewGroupAction child here, unlike the grouped controller.
            Dim newItemsAdd = New ActionToolbar(ActionNames.NewItemsAction, "Добавить", String.Empty, ActionTypes.Menu, New Action() {ActionDefinitions.NewObjectAction, ActionDefinitions.NewDebtAction}) With {
                    .IsAdd = True, .IsVisibleText = True}
            ' DeleteItemByListToolbar stands in for both delete actions of the grouped controller.
            Return New Action() {newItemsAdd, ActionDefinitions.DebtorDebtSummaryToolbar, ActionDefinitions.SummaryTableToolbar, ActionDefinitions.CloneItemToolbar, ActionDefinitions.DeleteItemByListToolbar, ActionDefinitions.ExposureToolbar, ActionDefinitions.ImportMenuToolbar}

        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            Return New Action() {ActionDefinitions.ShowItemPropsAction, ActionDefinitions.ShowGroupPropsAction, ActionDefinitions.CloneItemToolbar, ActionDefinitions.DeleteItemByListToolbar, ActionDefinitions.ImportMenuToolbar}

        End Get
    End Property
End Class
End Namespace
