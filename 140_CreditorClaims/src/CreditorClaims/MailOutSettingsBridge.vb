' Exposes the mail-out request settings instruction URL to the packet request core through its
' settings bridge interface.
Imports GARTARO.PacketRequest.Core.Interfaces
Imports Interop.Instruction

Namespace CreditorClaims
    Public Class MailOutSettingsBridge
        Implements IRequestSettingsBridge

        Public Function GetMailOutResponseIntructionUrl() As String Implements IRequestSettingsBridge.GetMailOutResponseIntructionUrl
            ' Looked up through the instruction URL helper on each call, not stored in this class.
            Return InstructionUrlHelper.GetUrl(InstructionUrlIds.MailOutRequestSettings)
        End Function
    End Class

End Namespace
