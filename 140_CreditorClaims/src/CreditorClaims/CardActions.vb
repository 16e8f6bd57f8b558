' Holds the string names of card commands, among them blocking, resizing, creating and deleting
' cards and printing a transfer certificate, so callers share one name per command.
Namespace CreditorClaims
Public NotInheritable Class CardActions
	Public Const CardPropertiesCommand As String = "CardProperties"
	Public Const BlockCardCommand As String = "BlockCard"
	Public Const BlockCardsCommand As String = "BlockCards"
	Public Const ResizeCommand As String = "Resize"
	Public Const NewCardCommand As String = "NewCard"
	Public Const DeleteCardCommand As String = "DeleteCard"
	Public Const DeleteCardsCommand As String = "DeleteCards"
	Public Const PrintTransferCertificateCommand As String = "PrintTransferCertificate"
End Class
End Namespace
