Namespace CreditorClaims
Partial Class FormManagerProps
    Inherits System.Windows.Forms.Form

    Friend WithEvents rbManager As System.Windows.Forms.RadioButton
    Friend WithEvents rbCustomer As System.Windows.Forms.RadioButton
    Friend WithEvents tBoxRussianPostPass As Windows.Forms.TextBox
    Friend WithEvents tBoxRussianPostLogin As Windows.Forms.TextBox
    Friend WithEvents tBoxRussianPostToken As Windows.Forms.TextBox
    Friend WithEvents linkOpenInsurance As Windows.Forms.LinkLabel
End Class
End Namespace
