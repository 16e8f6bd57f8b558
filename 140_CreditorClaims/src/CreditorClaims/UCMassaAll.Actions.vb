' Supplies the toolbar and context-menu actions for the grouped items view. The toolbar opens with
' an "Add" dropdown, followed by shared actions from ActionDefinitions.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class ItemsActionsView
    Inherits EstateController

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions() As Action()
        Get 
            ' The Add entry is a Menu-type action whose three children include NewGroupAction. The
            ' compact controller leaves that child out.
            Dim newItemsAdd As New ActionToolbar(ActionNames.NewItemsAction, "Добавить", String.Empty, ActionTypes.Menu, New Action() {ActionDefinitions.NewObjectAction, ActionDefinitions.NewDebtAction, ActionDefinitions.NewGroupAction}) With {
                    .IsAdd = True, .IsVisibleText = True}
            Return New Action() {newItemsAdd, ActionDefinitions.DebtorDebtSummaryToolbar, ActionDefinitions.SummaryTableToolbar, ActionDefinitions.CloneItemToolbar, ActionDefinitions.DeleteMenuToolbar, ActionDefinitions.DeleteItemToolbar, ActionDefinitions.ExposureToolbar, ActionDefinitions.ImportMenuToolbar}
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            ' The popup reuses the toolbar definitions for cloning, the delete menu and import, so
            ' both places show the same actions.
            Return New Action() {ActionDefinitions.ShowItemPropsAction, ActionDefinitions.ShowGroupPropsAction, ActionDefinitions.CloneItemToolbar, ActionDefinitions.DeleteMenuToolbar, ActionDefinitions.ImportMenuToolbar}
        End Get
    End Property
End Class
End Namespace
