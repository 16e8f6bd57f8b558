Namespace CreditorClaims
Partial Class ItemEditForm
    Inherits System.Windows.Forms.Form

    Public WithEvents cbItemSold As System.Windows.Forms.CheckBox
End Class
End Namespace
