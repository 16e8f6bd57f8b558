' Passes its IView straight to the AdapterDataView base and adds nothing else.
Imports OBVEVO.UIBase
Imports OBVEVO.BL.PacketRequest

Namespace CreditorClaims
    Public Class InfoTextView
        Inherits AdapterDataView

        Public Sub New(view As IView)
            MyBase.New(view)
        End Sub
    End Class
End Namespace
