' Holds command id strings used by the controller.
Namespace CreditorClaims
    Public NotInheritable Class CommandIds
        Public Const FillFromOld As String = "FillFromOld"
    End Class
End Namespace
