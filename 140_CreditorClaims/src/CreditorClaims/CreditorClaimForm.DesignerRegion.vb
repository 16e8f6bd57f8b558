Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region
End Class
End Namespace
