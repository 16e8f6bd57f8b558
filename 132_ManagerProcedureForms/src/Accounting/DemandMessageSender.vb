Namespace Accounting
Public Class DemandMessageSender
    Inherits Approvals.EfrsbMessagePoster
    Private bridgeTSpouseFolder As IWin32Window
    Private msgSonDocument As Guid
    Private getBankCardNums As GARTARO.CreditorRegistry.Models.CreditorStatementInfo

    ''' <summary>
    ''' The owner window is optional and may stay Nothing.
    ''' </summary>
    Sub New(ByVal sonDoc As Guid, ByVal _bankCardNums As GARTARO.CreditorRegistry.Models.CreditorStatementInfo, Optional ByVal owner As IWin32Window = Nothing)
        Me.msgSonDocument = sonDoc
        getBankCardNums = _bankCardNums
        bridgeTSpouseFolder = owner
    End Sub


    ''' <summary>
    ''' Replaces the base check on BridgeCreditorRegistryDS: posts this one statement for the given
    ''' document, with no emptiness test.
    ''' </summary>
    Overrides Sub DoPostDemandMessage()
        OBVEVO.Interop.Elrolor.PostDemandMessage(msgSonDocument, getBankCardNums, bridgeTSpouseFolder)
    End Sub
End Class
End Namespace
