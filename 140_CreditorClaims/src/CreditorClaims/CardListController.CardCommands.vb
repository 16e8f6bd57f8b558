' Declares the shared menu actions for the card list, each with a command name, a Russian caption
' and an icon file. The command name is the string that the controller's EnabledCommand and
' DoCommand switch on.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class CardListController

    Public Class CardCommands
        Public Shared CardPropertiesAction As New Action("CardProperties", "Свойства карты", "edit.gif")
        Public Shared DeleteCardAction As New Action("DeleteCard", "Удалить карту", "del.gif")
        Public Shared BlockCardAction As New Action("BlockCard", "Заблокировать карту", "block.gif")
        Public Shared DeleteCardsAction As New Action("DeleteCards", "Удалить карты", "del.gif")
        Public Shared BlockCardsAction As New Action("BlockCards", "Заблокировать карты", "block.gif")
        Public Shared ResizeAction As New Action("Resize", "")

    End Class

End Class
End Namespace
