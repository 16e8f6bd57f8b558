' Posts a demand message for one procedure and one creditor statement, replacing the base poster's
' registry-based posting with an interop call that uses only the values given to the constructor.
Namespace Accounting
Public Class DemandMessageSender
    Inherits Approvals.EfrsbMessagePoster
    Private _owner As IWin32Window
    Private _manProcId As Guid
    Private _creditorStatement As GARTARO.CreditorRegistry.Models.CreditorStatementInfo

    Sub New(ByVal manProcId As Guid, ByVal creditorStatement As GARTARO.CreditorRegistry.Models.CreditorStatementInfo, Optional ByVal owner As IWin32Window = Nothing)
        Me._manProcId = manProcId
        _creditorStatement = creditorStatement
        _owner = owner
    End Sub


    Overrides Sub DoPostDemandMessage()
        OBVEVO.Interop.Elrolor.PostDemandMessage(_manProcId, _creditorStatement, _owner)
    End Sub
End Class
End Namespace
